Namespace My

    Partial Friend NotInheritable Class MySettings

        ' Mono's settings store saves a setting that holds its default as blank, and reads an empty
        ' one back as white space: such a setting is given its default again.
        Private Sub MySettings_SettingsLoaded(sender As Object, e As System.Configuration.SettingsLoadedEventArgs) Handles Me.SettingsLoaded
            For Each setting As System.Configuration.SettingsProperty In Properties
                If String.IsNullOrWhiteSpace(CStr(Me(setting.Name))) Then Me(setting.Name) = setting.DefaultValue
            Next
        End Sub

    End Class

End Namespace
