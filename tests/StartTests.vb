Imports Nationwide_OFX_Converter
Imports Nationwide_OFX_Converter.My

Public Class StartTests

    ''' <summary>What the Validation dialog showed: its status, then whether Button2 and Button3 were visible.</summary>
    Private validationShown As String

    ''' <summary>
    ''' Hooks the dialog's Shown event so validationShown stays Nothing until the dialog actually
    ''' appears, which is what the tests poll for. Closing goes through BeginInvoke so that it runs
    ''' after the Shown handlers have returned rather than inside them.
    ''' </summary>
    Private Sub CloseValidationWhenShown()
        Dim validation As Validation = MyProject.Forms.Validation
        AddHandler validation.Shown, Sub()
                                         validationShown = validation.Label1.Text & "|" & validation.Button2.Visible & "|" & validation.Button3.Visible
                                         validation.BeginInvoke(New Action(AddressOf validation.Close))
                                     End Sub
    End Sub

    ''' <summary>Trial data from an install 40 days ago, made as the program makes it.</summary>
    Private Sub EndedTrial()
        Directory.CreateDirectory(TrialData)
        ' EncryptData is applied twice: the inner call takes today's OADate day number less 40,
        ' and the outer call takes that result with ",x" appended. For example, an OADate day of
        ' 45000 is stored as 44960.
        File.WriteAllText(Path.Combine(TrialData, "NatData.sys"), NationwideSpace.InvIP_OFX.EncryptData(NationwideSpace.InvIP_OFX.EncryptData(CStr(CInt(Today.ToOADate) - 40)) & ",x"))
    End Sub

    <Fact>
    Public Sub FreshStartShowsTrialListsFolderAndConvertsNationwideFiles()
        Dim folder As String = NewFolder()
        File.WriteAllText(Path.Combine(folder, "current.csv"), CurrentAccountCsv)
        File.WriteAllText(Path.Combine(folder, "other.csv"), "Name,Amount" & vbCrLf & "Tea,1.00")
        FreshStart(folder)

        OnUiThread(Sub()
                       Dim main As Form1 = StartProgram()
                       ' Both files must reach their final status before the assertion passes, and
                       ' the failure message reports both statuses so you can see which one
                       ' stalled.
                       Assert.True(WaitFor(Function() If(Status(main, "current.csv"), "").StartsWith("OFX written on ") AndAlso Status(main, "other.csv") = "Not a Natiowide BS file."),
                                   "current.csv: " & Status(main, "current.csv") & "; other.csv: " & Status(main, "other.csv"))
                       Assert.Equal("Trial Version. 30 Days remaining.", main.Label3.Text)
                       Assert.StartsWith("Version: 1.0.0.5", main.Label5.Text)
                       main.Close()
                   End Sub)
        ' Checked after the form has closed: the converted file is written to an "OFX Files"
        ' subfolder with an upper-case name taken from current.csv.
        Assert.True(File.Exists(Path.Combine(folder, "OFX Files", "CURRENT.OFX")))
    End Sub

    <Fact>
    Public Sub EndedTrialShowsValidationWithExitOnlyAndListsNothing()
        Dim folder As String = NewFolder()
        File.WriteAllText(Path.Combine(folder, "current.csv"), CurrentAccountCsv)
        FreshStart(folder)
        EndedTrial()

        OnUiThread(Sub()
                       Dim main As Form1 = StartProgram(listsFolder:=False)
                       CloseValidationWhenShown()
                       Assert.True(WaitFor(Function() validationShown IsNot Nothing AndAlso Not MyProject.Forms.Validation.Visible))
                       ' "False|True" means Button2 is hidden and Button3 is visible, so the ended
                       ' trial offers only the one button.
                       Assert.Equal("Your trial period has ended.|False|True", validationShown)
                       Assert.Equal("Your trial period has ended.", main.Label3.Text)
                       ' The result is ignored on purpose. The wait gives any folder listing up to
                       ' 3 to appear, so the zero-row assertion that follows is not passing just
                       ' because it ran too early.
                       WaitFor(Function() main.DataGridView1.RowCount > 0, 3)
                       Assert.Equal(0, main.DataGridView1.RowCount)
                       main.Close()
                   End Sub)
        ' No conversion ran, because the output folder was never created.
        Assert.False(Directory.Exists(Path.Combine(folder, "OFX Files")))
    End Sub

    <Fact>
    Public Sub ExitOnTheEndedTrialDialogEndsTheProgramsMessageLoop()
        FreshStart(NewFolder())
        EndedTrial()
        Dim endedByExit As Boolean

        OnUiThread(Sub()
                       ' Setting the default instances to Nothing makes the next access build new
                       ' forms, so this run does not reuse forms left over from earlier tests.
                       MyProject.Forms.Form1 = Nothing
                       MyProject.Forms.Validation = Nothing
                       ' The main form run by a message loop, as My.Application runs it at start.
                       Dim program As New ApplicationContext(MyProject.Forms.Form1)
                       Dim validation As Validation = MyProject.Forms.Validation
                       ' Exit clicked with the mouse (xdotool), a message of the dialog's loop as a user's click is.
                       Dim click As New Timer With {.Interval = 100}
                       AddHandler click.Tick, Sub()
                                                  click.Stop()
                                                  ' Finds the centre of Button3 in screen coordinates,
                                                  ' using integer division of its size, so the real
                                                  ' mouse click lands on the button.
                                                  Dim at As Drawing.Point = validation.Button3.PointToScreen(New Drawing.Point(validation.Button3.Width \ 2, validation.Button3.Height \ 2))
                                                  Process.Start("xdotool", "mousemove " & at.X & " " & at.Y & " click 1")
                                              End Sub
                       AddHandler validation.Shown, Sub() click.Start()
                       ' The time limit ends the loop itself when Exit does not (Mono posts the quit to the context's main form, gone by then).
                       Dim limit As New Timer With {.Interval = 15000}
                       ' Stopping the timer here also sets Enabled to False, so afterwards the
                       ' flag tells whether the loop ended through the limit or through Exit.
                       AddHandler limit.Tick, Sub()
                                                  limit.Stop()
                                                  program.MainForm = Nothing
                                                  Windows.Forms.Application.ExitThread()
                                              End Sub
                       limit.Start()
                       Windows.Forms.Application.Run(program)
                       ' Enabled is still True only if Run returned before the limit ticked, that
                       ' is, if Exit ended the loop.
                       endedByExit = limit.Enabled
                       limit.Dispose()
                       click.Dispose()
                       ' The run took the UI thread's context away; the next tests need it.
                       Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext)
                   End Sub)
        Assert.True(endedByExit, "Exit on the Validation dialog did not end the program.")
    End Sub

    <Fact>
    Public Sub F6ShowsTheTrialStatusWithContinue()
        FreshStart(NewFolder())

        OnUiThread(Sub()
                       Dim main As Form1 = StartProgram()
                       CloseValidationWhenShown()
                       ' Feeds F6 to the form's key handling, as a key press would arrive.
                       Raise(main, "OnKeyDown", New KeyEventArgs(Keys.F6))
                       ' On a fresh trial the dialog shows the remaining days with the buttons the
                       ' other way round from the ended trial: Button2 visible and Button3 hidden.
                       Assert.Equal("Trial Version. 30 Days remaining.|True|False", validationShown)
                       main.Close()
                   End Sub)
    End Sub

End Class
