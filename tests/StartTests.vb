Imports Nationwide_OFX_Converter
Imports Nationwide_OFX_Converter.My

Public Class StartTests

    ''' <summary>What the Validation dialog showed: its status, then whether Button2 and Button3 were visible.</summary>
    Private validationShown As String

    Private Sub CloseValidationWhenShown()
        Dim validation As Validation = MyProject.Forms.Validation
        AddHandler validation.Shown, Sub()
                                         validationShown = validation.Label1.Text & "|" & validation.Button2.Visible & "|" & validation.Button3.Visible
                                         validation.BeginInvoke(New Action(AddressOf validation.Close))
                                     End Sub
    End Sub

    <Fact>
    Public Sub FreshStartShowsTrialListsFolderAndConvertsNationwideFiles()
        Dim folder As String = NewFolder()
        File.WriteAllText(Path.Combine(folder, "current.csv"), CurrentAccountCsv)
        File.WriteAllText(Path.Combine(folder, "other.csv"), "Name,Amount" & vbCrLf & "Tea,1.00")
        FreshStart(folder)

        OnUiThread(Sub()
                       Dim main As Form1 = StartProgram()
                       Assert.True(WaitFor(Function() If(Status(main, "current.csv"), "").StartsWith("OFX written on ") AndAlso Status(main, "other.csv") = "Not a Natiowide BS file."),
                                   "current.csv: " & Status(main, "current.csv") & "; other.csv: " & Status(main, "other.csv"))
                       Assert.Equal("Trial Version. 30 Days remaining.", main.Label3.Text)
                       Assert.StartsWith("Version: 1.0.0.5", main.Label5.Text)
                       main.Close()
                   End Sub)
        Assert.True(File.Exists(Path.Combine(folder, "OFX Files", "CURRENT.OFX")))
    End Sub

    <Fact>
    Public Sub EndedTrialShowsValidationWithExitOnlyAndListsNothing()
        Dim folder As String = NewFolder()
        File.WriteAllText(Path.Combine(folder, "current.csv"), CurrentAccountCsv)
        FreshStart(folder)
        ' Trial data from an install 40 days ago, made as the program makes it.
        Directory.CreateDirectory(TrialData)
        File.WriteAllText(Path.Combine(TrialData, "NatData.sys"), NationwideSpace.InvIP_OFX.EncryptData(NationwideSpace.InvIP_OFX.EncryptData(CStr(CInt(Today.ToOADate) - 40)) & ",x"))

        OnUiThread(Sub()
                       Dim main As Form1 = StartProgram(listsFolder:=False)
                       CloseValidationWhenShown()
                       Assert.True(WaitFor(Function() validationShown IsNot Nothing AndAlso Not MyProject.Forms.Validation.Visible))
                       Assert.Equal("Your trial period has ended.|False|True", validationShown)
                       Assert.Equal("Your trial period has ended.", main.Label3.Text)
                       WaitFor(Function() main.DataGridView1.RowCount > 0, 3)
                       Assert.Equal(0, main.DataGridView1.RowCount)
                       main.Close()
                   End Sub)
        Assert.False(Directory.Exists(Path.Combine(folder, "OFX Files")))
    End Sub

    <Fact>
    Public Sub F6ShowsTheTrialStatusWithContinue()
        FreshStart(NewFolder())

        OnUiThread(Sub()
                       Dim main As Form1 = StartProgram()
                       CloseValidationWhenShown()
                       Raise(main, "OnKeyDown", New KeyEventArgs(Keys.F6))
                       Assert.Equal("Trial Version. 30 Days remaining.|True|False", validationShown)
                       main.Close()
                   End Sub)
    End Sub

End Class
