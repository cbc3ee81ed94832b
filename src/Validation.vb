''' <summary>
''' Shows the licence status that Form1 keeps in StatLabel. Button2 closes the dialog and the
''' user carries on; Button3 quits the program (the only way on once the trial has ended).
''' </summary>
Public Class Validation

    Private Sub Validation_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged

        If Visible Then Label1.Text = DirectCast(Owner, Form1).StatLabel

    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click

        Close()

    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click

        ' Quit from the program's own loop once Close has ended this dialog's: Mono's modal loop would take the quit for itself.
        Close()
        Owner.BeginInvoke(New MethodInvoker(AddressOf Application.Exit))

    End Sub

End Class
