Imports Nationwide_OFX_Converter
Imports Nationwide_OFX_Converter.My

''' <summary>
''' Each test starts Form1 through StartProgram on the shared UI thread. It drives the form by
''' clicks, raised key events and files written into the monitored folder, then reads the outcome
''' from the grid's status column and the OFX Files folder. Closing the form at the end lets the
''' next test make a new default instance.
''' </summary>
Public Class FormTests

    <Fact>
    Public Sub SelectedFolderIsListedConvertedAndRemembered()
        FreshStart(NewFolder())
        Dim selected As String = NewFolder()
        File.WriteAllText(Path.Combine(selected, "current.csv"), CurrentAccountCsv)

        OnUiThread(Sub()
                       Dim main As Form1 = StartProgram()
                       ' The path is set before the click so the dialog opens on it. Answer's
                       ' timer has to be armed first, because the dialog blocks the click until
                       ' someone presses OK.
                       main.FolderBrowserDialog1.SelectedPath = selected
                       Answer("Browse For Folder", "OK")
                       main.Button1.PerformClick()
                       ' A row's status begins with "OFX written on " once that file's OFX has
                       ' been written.
                       Assert.True(WaitFor(Function() If(Status(main, "current.csv"), "").StartsWith("OFX written on ")))
                       Assert.Equal(selected, Settings.MonPath)
                       ' The chosen folder is both stored as MonPath and handed to the watcher, so
                       ' later CSVs dropped there are picked up.
                       Assert.Equal(selected, main.FileSystemWatcher1.Path)
                       main.Close()
                   End Sub)
        ' Checked after Close, once the grid has already reported the write.
        Assert.True(File.Exists(Path.Combine(selected, "OFX Files", "CURRENT.OFX")))
    End Sub

    <Fact>
    Public Sub CsvDroppedIntoWatchedFolderGetsARowAndItsOfx()
        Dim folder As String = NewFolder()
        ' FreshStart makes this folder MonPath before the start, so it is the folder the watcher
        ' follows.
        FreshStart(folder)

        OnUiThread(Sub()
                       Dim main As Form1 = StartProgram()
                       File.WriteAllText(Path.Combine(folder, "dropped.csv"), CurrentAccountCsv)
                       ' The row's current status is the failure message, so a timeout shows how
                       ' far the file got.
                       Assert.True(WaitFor(Function() If(Status(main, "dropped.csv"), "").StartsWith("OFX written on ")), Status(main, "dropped.csv"))
                       main.Close()
                   End Sub)
        Assert.True(File.Exists(Path.Combine(folder, "OFX Files", "DROPPED.OFX")))
    End Sub

    <Fact>
    Public Sub CsvDroppedOrReWrittenWhileAWorkerIsBusyIsWrittenWhenItIsFree()
        Dim folder As String = NewFolder()
        ' Written before the start, so StartProgram's wait covers this file's first conversion.
        File.WriteAllText(Path.Combine(folder, "current.csv"), CurrentAccountCsv)
        FreshStart(folder)
        Dim ofx As Func(Of String, String) = Function(name) Path.Combine(folder, "OFX Files", name.ToUpper.Replace(".CSV", ".OFX"))

        OnUiThread(Sub()
                       Dim main As Form1 = StartProgram()
                       Using checkGate As New Threading.ManualResetEventSlim, writeGate As New Threading.ManualResetEventSlim
                           ' Each worker stays busy after its own work until its gate opens.
                           AddHandler main.CheckWorker.DoWork, Sub() checkGate.Wait()
                           ' Handlers run in the order they were added, so these run after the
                           ' form's own DoWork work. They are added only after the start's
                           ' conversion, so they delay only later work.
                           AddHandler main.WriteWorker.DoWork, Sub() writeGate.Wait()

                           ' While a check runs: a second file dropped, a row re-written, and a tick of Timer1 (4 s).
                           File.WriteAllText(Path.Combine(folder, "first.csv"), CurrentAccountCsv)
                           ' This text marks a row whose check is queued or running.
                           Assert.True(WaitFor(Function() Status(main, "first.csv") = "Updating. Please wait ..."))
                           File.WriteAllText(Path.Combine(folder, "second.csv"), CurrentAccountCsv)
                           ' Only a row is expected for the second file: CheckWorker is still
                           ' held, so its check must wait.
                           Assert.True(WaitFor(Function() Status(main, "second.csv") IsNot Nothing))
                           ' Double-clicking current.csv's row asks for a re-write while the check
                           ' worker is busy.
                           Raise(main.DataGridView1, "OnCellMouseDoubleClick", New DataGridViewCellMouseEventArgs(1, RowOf(main, "current.csv"), 5, 5, New MouseEventArgs(MouseButtons.Left, 2, 0, 0, 0)))
                           ' A condition that never holds makes WaitFor pump messages for five
                           ' seconds, longer than one Timer1 interval, so a tick falls while the
                           ' worker is still held.
                           WaitFor(Function() False, 5)
                           ' Releasing the check lets the first file's write begin; writeGate then
                           ' holds WriteWorker after that OFX is on disk.
                           checkGate.Set()

                           ' While the first file's write runs, the timer's check of the others ends.
                           Assert.True(WaitFor(Function() IsWrittenOfx(ofx("first.csv"))))
                           ' Second still showing "Updating" while CheckWorker is free means the
                           ' timer's check finished while WriteWorker was busy, so its write has
                           ' to wait.
                           Assert.True(WaitFor(Function() Status(main, "second.csv") = "Updating. Please wait ..." AndAlso Not main.CheckWorker.IsBusy))
                           ' A ManualResetEventSlim stays set, so every later write passes
                           ' straight through.
                           writeGate.Set()
                           Assert.True(WaitFor(Function() IsWrittenOfx(ofx("second.csv")) AndAlso IsWrittenOfx(ofx("current.csv"))))
                       End Using
                       main.Close()
                   End Sub)
    End Sub

    <Fact>
    Public Sub ReWriteFromTheRowsMenuWritesTheOfxAgain()
        Dim folder As String = NewFolder()
        File.WriteAllText(Path.Combine(folder, "current.csv"), CurrentAccountCsv)
        FreshStart(folder)
        Dim ofx As String = Path.Combine(folder, "OFX Files", "CURRENT.OFX")

        OnUiThread(Sub()
                       Dim main As Form1 = StartProgram()
                       Assert.True(WaitFor(Function() If(Status(main, "current.csv"), "").StartsWith("OFX written on ")))
                       ' "stale" lacks the 102 header, so only a fresh write can make IsWrittenOfx
                       ' true again.
                       File.WriteAllText(ofx, "stale")
                       Dim row As Integer = RowOf(main, "current.csv")
                       ' A right-click on the row selects it and opens DGridMenu, whose
                       ' ToolStripMenuItem1 starts the re-write.
                       Raise(main.DataGridView1, "OnCellMouseClick", New DataGridViewCellMouseEventArgs(1, row, 5, 5, New MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0)))
                       main.ToolStripMenuItem1.PerformClick()
                       ' The menu is closed so that it is not left open on the UI thread for later
                       ' tests.
                       main.DGridMenu.Close()
                       Assert.True(WaitFor(Function() IsWrittenOfx(ofx)))
                       main.Close()
                   End Sub)
    End Sub

    <Fact>
    Public Sub F5ReWritesTheSelectedRowsOfxAndNoOther()
        Dim folder As String = NewFolder()
        File.WriteAllText(Path.Combine(folder, "first.csv"), CurrentAccountCsv)
        File.WriteAllText(Path.Combine(folder, "second.csv"), CurrentAccountCsv)
        FreshStart(folder)
        Dim first As String = Path.Combine(folder, "OFX Files", "FIRST.OFX"), second As String = Path.Combine(folder, "OFX Files", "SECOND.OFX")

        OnUiThread(Sub()
                       Dim main As Form1 = StartProgram()
                       Assert.True(WaitFor(Function() IsWrittenOfx(first) AndAlso IsWrittenOfx(second)))

                       ' A row clicked, then F5 on the grid.
                       File.WriteAllText(first, "stale")
                       main.DataGridView1.CurrentCell = main.DataGridView1(1, RowOf(main, "first.csv"))
                       ' The selection is made as a mouse would make it: the current cell is set,
                       ' then the cell click is raised.
                       Raise(main.DataGridView1, "OnCellClick", New DataGridViewCellEventArgs(1, RowOf(main, "first.csv")))
                       Raise(main.DataGridView1, "OnKeyDown", New KeyEventArgs(Keys.F5))
                       Assert.True(WaitFor(Function() IsWrittenOfx(first)))

                       ' The selection moved to another row (as the arrow keys move it), then F5.
                       File.WriteAllText(first, "stale")
                       File.WriteAllText(second, "stale")
                       ' This time only CurrentCell moves, with no click, so F5 must follow the
                       ' current cell.
                       main.DataGridView1.CurrentCell = main.DataGridView1(1, RowOf(main, "second.csv"))
                       Raise(main.DataGridView1, "OnKeyDown", New KeyEventArgs(Keys.F5))
                       Assert.True(WaitFor(Function() IsWrittenOfx(second)))
                       ' The first file staying "stale" shows that F5 re-writes only the selected
                       ' row's OFX.
                       Assert.Equal("stale", File.ReadAllText(first))
                       main.Close()
                   End Sub)
    End Sub

    <Fact>
    Public Sub CreditCardBoxRemembersDigitsAndMarksAnEmptyBox()
        FreshStart(NewFolder())

        OnUiThread(Sub()
                       Dim main As Form1 = StartProgram()
                       main.TextBox2.Text = ""
                       ' Leaving the box is what validates it; an empty box gets this
                       ' ErrorProvider message.
                       Raise(main.TextBox2, "OnLeave", EventArgs.Empty)
                       Assert.Equal("Enter the last 4 digits to identify creditcard account.", main.ErrorProvider1.GetError(main.TextBox2))
                       main.TextBox2.Text = "4321"
                       Raise(main.TextBox2, "OnLeave", EventArgs.Empty)
                       ' Four digits are stored as CCDigits when the box is left.
                       Assert.Equal("4321", Settings.CCDigits)
                       main.Close()
                   End Sub)
    End Sub

    <Fact>
    Public Sub SettingsSavedAtExitAreReadBackByTheNextStart()
        Dim folder As String = NewFolder()
        FreshStart(folder)

        OnUiThread(Sub()
                       Dim main As Form1 = StartProgram()
                       Settings.CCDigits = "4321"
                       main.RadioButton2.Checked = True
                       main.Button2.PerformClick()
                       ' Button2 closes the form and saves the settings; IsDisposed shows the
                       ' close went through.
                       Assert.True(main.IsDisposed)

                       ' Settings as a new start reads them from the store.
                       Dim nextStart As New MySettings
                       Assert.Equal({folder, "4321", "211", "1.0.0.5", "", ""}, {nextStart.MonPath, nextStart.CCDigits, nextStart.OFXVersion, nextStart.SettingsVersion, nextStart.AutoNotify, nextStart.AutoRun})
                   End Sub)
    End Sub

    <Fact>
    Public Sub MinimizeHidesInTheTrayAndTheIconShowsTheWindowAgain()
        FreshStart(NewFolder())

        OnUiThread(Sub()
                       Dim main As Form1 = StartProgram()
                       ' NotifyIcon1 is not public, so it is read through reflection.
                       Dim trayIcon As NotifyIcon = DirectCast(GetType(Form1).GetProperty("NotifyIcon1", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(main), NotifyIcon)
                       main.Button3.PerformClick()
                       ' Minimising hides the window and shows the tray icon; a click on the icon
                       ' reverses both.
                       Assert.Equal({False, True}, {main.Visible, trayIcon.Visible})
                       Raise(trayIcon, "OnClick", EventArgs.Empty)
                       Assert.Equal({True, False}, {main.Visible, trayIcon.Visible})
                       main.Close()
                   End Sub)
    End Sub

End Class
