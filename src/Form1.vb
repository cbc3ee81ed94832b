Imports System.IO
Imports System.ComponentModel
Imports System.Globalization
Imports System.Threading
Imports System.Security.Principal
Imports System.Net
Imports System.Text.RegularExpressions
Imports Microsoft.Win32

''' <summary>
''' Main window: it lists the .csv files of the watched folder in DataGridView1, which is bound to
''' the first table of StatusGrid, and sends them through CheckWorker and then WriteWorker. The
''' progress handlers of both workers update each file's row. It also restores and saves settings,
''' manages the autostart registry value and the tray icon, and checks for and installs updates.
''' </summary>
Public Class Form1
    Public WithEvents FileList As New List(Of String)

    ''' <summary>
    ''' Bound in Form1_Load to the first table of WriteDataSet, with adding rows by the user turned
    ''' off.
    ''' </summary>
    Public mGrid As New DataGridView

    ''' <summary>
    ''' Folder under the common application data folder; the downloaded update installer is saved
    ''' here and deleted at the next start.
    ''' </summary>
    Private HomeDir = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\galriNor"

    ''' <summary>
    ''' 16 by 16 error icon built in Form1_Load and used as the default image of the grid's image
    ''' column, so a row with no status yet shows it.
    ''' </summary>
    Private ErrorBitmap As Bitmap

    Public monList As New List(Of String)

    ''' <summary>
    ''' Null or empty strings and strings no longer than max come back unchanged. "abcdef" with max
    ''' 3 and appendEllipsis gives "abc...", so the result can be three characters longer than max.
    ''' </summary>
    Public Function Truncate(s As String, max As Integer, appendEllipsis As Boolean) As String
        Dim result As String = s

        If Not String.IsNullOrEmpty(s) _
           AndAlso s.Length > max Then
            result = s.Substring(0, max)

            If appendEllipsis Then result &= "..."
        End If

        Return result
    End Function

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click

        ' getFolder returns False only when applying the chosen folder throws; cancelling the
        ' dialog returns True, so no warning is shown.
        If getFolder() = False Then

            MessageBox.Show("Operation failed." & vbNewLine & "Please retry with required permission(s).", "Unable to select folder", MessageBoxButtons.OK, MessageBoxIcon.Warning)

        End If

    End Sub

    Private Function getFolder() As Boolean


        If FolderBrowserDialog1.ShowDialog() = DialogResult.OK Then

            Try

                My.Settings.MonPath = FolderBrowserDialog1.SelectedPath
                FileSystemWatcher1.Path = FolderBrowserDialog1.SelectedPath
                ' Shows only the first two and the last path segments: "C:\Users\Me\Docs" splits
                ' into C:, Users, Me, Docs and gives "C:\Users\ .... \Docs", while "D:\Data" stays
                ' "D:\Data".
                Dim pthX() As String = FolderBrowserDialog1.SelectedPath.Split(Path.DirectorySeparatorChar)
                LinkLabel1.Text = pthX(0) & "\" & pthX(1) & If(pthX(1) = pthX.Last, "", "\ .... \" & pthX.Last)

                ' The rows are filled by ParallelFileList_Ready when the list raises ListReady
                ' with the folder's files.
                Dim flst As New ParallelFileList(FolderBrowserDialog1.SelectedPath)

                ' Removing before adding keeps a single subscription of this handler on the list
                ' object.
                RemoveHandler flst.ListReady, AddressOf ParallelFileList_Ready
                AddHandler flst.ListReady, AddressOf ParallelFileList_Ready

            Catch ex As Exception

                Return False

            End Try

        End If

        Return True

    End Function

    ''' <summary>
    ''' Rebuilds the status table from the folder listing, then hands every path in Files to
    ''' CheckWorker as one batch.
    ''' </summary>
    Public Sub ParallelFileList_Ready(sender As Object, Files As Object)

        ' Cleared first so a new folder's listing replaces the old rows instead of adding to them.
        StatusGrid.Tables(0).Clear()

        For Each filePath As String In Files

            ' The test is case-sensitive, so only names ending in lower-case ".csv" get a row.
            If filePath.EndsWith(".csv") Then

                Dim pRow As DataRow = StatusGrid.Tables(0).NewRow
                ' Table columns 0 to 2 hold the name, the modification time and the status. In
                ' DataGridView1 they appear as columns 1 to 3, after the image column inserted at
                ' index 0, and the progress handlers find a row by comparing grid column 1 with a
                ' file name.
                pRow(0) = filePath.Split(Path.DirectorySeparatorChar).Last
                pRow(1) = FileDateTime(filePath)
                pRow(2) = "Checking CSV file .... "
                StatusGrid.Tables(0).Rows.Add(pRow)

            End If

        Next

        For Each dCol As DataGridViewColumn In DataGridView1.Columns

            dCol.SortMode = DataGridViewColumnSortMode.NotSortable

        Next

        Try

            ' RunWorkerAsync throws while CheckWorker is already busy, which sends these files to
            ' the catch below.
            Dim check As New CheckIfNationwide
            check.SourceFile = Files.ToArray
            CheckWorker.RunWorkerAsync(check)

        Catch ex As Exception

            ' A check still running: Timer1 checks the files once it is done.
            Timer1.Start()
            TMString.AddRange(Files)

        End Try
    End Sub

    Private Sub Form1_Disposed(sender As Object, e As System.EventArgs) Handles Me.Disposed

        ' Disposing the tray icon removes it from the notification area together with the form.
        NotifyIcon1.Dispose()

    End Sub

    Private Sub Form1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        ' F1 opens the help page in the browser, F9 starts a manual update check and F6 shows the
        ' Validation dialog.
        Select Case e.KeyCode

            Case Keys.F1

                Process.Start("http://vendor.example/NationwideConverter.aspx")

            Case Keys.F9

                Try

                    If My.Computer.Network.IsAvailable = True Then

                        ' Throws if an update check is still running, which ends in the "Manual
                        ' Update Error." text.
                        UpdateCheck.RunWorkerAsync()
                        Label3.Text = "Checking for updates .... "

                    Else

                        Label3.Text = "F9 Updates error. Not connected. "

                    End If

                Catch ex As Exception

                    Label3.Text = "Manual Update Error. "

                End Try

            Case Keys.F6

                With Validation
                    .StartPosition = FormStartPosition.CenterParent
                    .ShowDialog(Me)
                End With

        End Select

    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Threads of this application domain then get a Windows principal for the logged-on user
        ' as Thread.CurrentPrincipal.
        AppDomain.CurrentDomain.SetPrincipalPolicy(PrincipalPolicy.WindowsPrincipal)

        ' Upgrades user settings from previous Application Version
        If (New Version(My.Settings.SettingsVersion) < My.Application.Info.Version) Then

            Try

                ' Copies the settings of the previous version. Storing the current version
                ' afterwards stops this from running on every start, and errors are swallowed so
                ' that start-up continues.
                My.Settings.Upgrade()
                My.Settings.SettingsVersion = My.Application.Info.Version.ToString
                My.Settings.Save()

            Catch ex As Exception

            End Try

        End If

        Label5.Text = "Version: " & My.Application.Info.Version.ToString

        ' Falls back to the Documents folder when no folder is stored or the stored one is gone,
        ' so the path display and the watcher get a real folder.
        If String.IsNullOrEmpty(My.Settings.MonPath) OrElse Not Directory.Exists(My.Settings.MonPath) Then

            My.Settings.MonPath = My.Computer.FileSystem.SpecialDirectories.MyDocuments

        End If

        ' Only "211" selects RadioButton2; any other stored value, empty included, selects
        ' RadioButton1. Checking either button runs RadioButton_CheckedChanged, which writes the
        ' version back to settings.
        If My.Settings.OFXVersion = "211" Then

            RadioButton2.Checked = True

        Else

            RadioButton1.Checked = True

        End If

        ' An empty setting shows "9999", but it is stored only when TextBox2 loses focus.
        If My.Settings.CCDigits = String.Empty Then

            TextBox2.Text = "9999"

        Else

            TextBox2.Text = My.Settings.CCDigits

        End If

        ' While CBStart is True both checkbox handlers do nothing, so restoring the boxes from
        ' settings does not rewrite the registry or the settings.
        CBStart = True

        If Not String.IsNullOrEmpty(My.Settings.AutoNotify.Trim) Then

            RemoveHandler CheckBox1.CheckedChanged, AddressOf CheckBox1_CheckedChanged
            CheckBox2.CheckState = CheckState.Checked
            AddHandler CheckBox1.CheckedChanged, AddressOf CheckBox1_CheckedChanged

        End If

        If Not String.IsNullOrEmpty(My.Settings.AutoRun.Trim) Then

            RemoveHandler CheckBox2.CheckedChanged, AddressOf CheckBox2_CheckedChanged
            CheckBox1.CheckState = CheckState.Checked
            AddHandler CheckBox2.CheckedChanged, AddressOf CheckBox2_CheckedChanged

        End If

        CBStart = False

        ' Removes an installer left behind by an earlier update.
        If File.Exists(HomeDir & "\NationwideUpdate.exe") = True Then

            File.Delete(HomeDir & "\NationwideUpdate.exe")

        End If

        ' ckUpdate holds the OLE Automation date of the last successful download, and "0" means
        ' none yet. With a stored 45000 and today at 45016 the difference is 16, which is more
        ' than 15, so a check runs.
        If My.Settings.ckUpdate = "0" OrElse Date.Today.ToOADate - CInt(My.Settings.ckUpdate) > 15 Then ' every 15 days

            If My.Computer.Network.IsAvailable Then

                Label3.Text = "Checking for updates .... "

                Try

                    UpdateCheck.RunWorkerAsync()

                Catch ex As Exception

                    Label3.Text = "Startup Updates. Other error."
                End Try

            Else

                Label3.Text = "Startup Updates error. Not connected. "

            End If

        End If

        ' Get Program associated with file extension .ofx as default
        Dim strApp As String = GetAssociatedProgram("ofx")

        ' GetAssociatedProgram returns "" on any failure, which leaves the checkbox text
        ' unchanged.
        If Not strApp = "" Then

            Dim PrgNameRaw() As String = strApp.Split(Path.DirectorySeparatorChar)
            Dim PrgName As String = PrgNameRaw.Last

            ' Known executable names map to a display name; the lookup is case-sensitive. Any
            ' other program shows its file name, so a command ending in "\app.exe" gives "Auto
            ' Notify app.exe".
            Dim dict = New Dictionary(Of String, String)
            dict.Add("QW.EXE", "Quicken")
            dict.Add("AceMoneyImporter.exe", "Ace Money")
            dict.Add("QBW32PremierProfessional.exe", "Quickbooks")
            dict.Add("mnyimprt.exe", "Microsoft Money")
            dict.Add("SBA.exe", "Office Accounting")
            CheckBox2.Text = "Auto Notify " & If(dict.ContainsKey(PrgName), dict(PrgName), strApp.Split(Path.DirectorySeparatorChar).Last)

        End If

        ' Start Up process ... Get File List
        Dim nCheck As New NationwideIP()
        nCheck.stRegs = False
        ' DataGridViewBGW_ProgressChanged receives the result, and only there do the folder
        ' listing and the watcher start.
        Me.DataGridViewBGW.RunWorkerAsync(nCheck)

        ' Load from WriteDataSet table data
        With mGrid
            .DataSource = WriteDataSet.Tables(0)
            .AllowUserToAddRows = False
        End With
        ' Inserted at index 0 before the table is bound, so the bound columns follow it as columns
        ' 1 to 3.
        Dim cel As New System.Windows.Forms.DataGridViewImageColumn
        With cel

            ' Create and support bitmap image
            Dim newWidth As Integer = 16
            Dim newHeight As Integer = 16
            ' The error icon is drawn on a canvas the size of the Information icon and then copied
            ' at 16 by 16 for the grid cells.
            Dim bmp As New Bitmap(SystemIcons.Information.ToBitmap.Height, SystemIcons.Information.ToBitmap.Width)
            Dim gr As Graphics = Graphics.FromImage(bmp)
            gr.InterpolationMode = Drawing.Drawing2D.InterpolationMode.HighQualityBicubic
            gr.DrawImage(SystemIcons.Error.ToBitmap, 0, 0)
            ErrorBitmap = New Bitmap(bmp, newWidth, newHeight)
            .Image = ErrorBitmap

        End With
        DataGridView1.Columns.Insert(0, cel)

        ' Load from statusGrid table data
        DataGridView1.DataSource = StatusGrid.Tables(0)
        ' Column 2 is the file time.
        DataGridView1.Columns(2).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells

        With DataGridView1

            .DataSource = StatusGrid.Tables(0)
            .Columns(0).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells

        End With

        ' "/min" is the argument that Associate_File writes into the Run value, so an automatic
        ' start at logon goes straight to the tray.
        If Environment.GetCommandLineArgs.Contains("/min") Then

            NotifyIcon1.Visible = True
            ' Hidden once shown: a form hidden in its own Load is shown all the same.
            BeginInvoke(New MethodInvoker(AddressOf Hide))

        End If

    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click

        ' The tray icon is the only way back: NotifyIcon1_Click shows the form again and hides the
        ' icon.
        NotifyIcon1.Visible = True
        Hide()

    End Sub

    Private Sub NotifyIcon1_Click(sender As Object, e As EventArgs) Handles NotifyIcon1.Click

        NotifyIcon1.Visible = False
        Show()

    End Sub

    ''' <summary>
    ''' Returns "T," followed by the OLE Automation date, or "F,NotQuite". US order is tried first,
    ''' so "03/04/2024" is read as March 4. "25/12/2023" fails as US (month 25) and succeeds as UK,
    ''' giving "T,45285". The number is formatted after the original culture is restored, so its
    ''' decimal separator follows that culture.
    ''' </summary>
    Public Function GIsDate(anyString As String) As String

        Dim IsdateX As String
        Dim dfLocale As String = CultureInfo.CurrentCulture.IetfLanguageTag
        Dim dfukLocale As New CultureInfo("en-GB")
        Dim dfusLocale As New CultureInfo("en-US")
        Dim testDate As Double = 0.0
        ' An empty string is rejected without parsing.
        If anyString.Length > 0 Then

            Try

                Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US", False)
                testDate = DateTime.Parse(anyString, dfusLocale).ToOADate
                Thread.CurrentThread.CurrentCulture = New CultureInfo(dfLocale, False)
                IsdateX = "T," & testDate.ToString

            Catch ex As Exception

                ' The culture is restored on every path so a failed parse never leaves the thread
                ' in en-US or en-GB.
                Thread.CurrentThread.CurrentCulture = New CultureInfo(dfLocale, False)
                Try

                    Thread.CurrentThread.CurrentCulture = New CultureInfo("en-GB", False)
                    testDate = DateTime.Parse(anyString, dfukLocale).ToOADate
                    Thread.CurrentThread.CurrentCulture = New CultureInfo(dfLocale, False)
                    IsdateX = "T," & testDate.ToString

                Catch

                    Thread.CurrentThread.CurrentCulture = New CultureInfo(dfLocale, False)
                    IsdateX = "F,NotQuite"

                End Try

            End Try

        Else

            IsdateX = "F,NotQuite"

        End If

        Return IsdateX

    End Function

    ''' <summary>
    ''' Takes the first character of the UI culture's decimal separator, for example "." for en-US
    ''' and "," for de-DE.
    ''' </summary>
    Public Function GetDecimalSeparatorFromLocale() As Char
        Return CultureInfo.CurrentUICulture.NumberFormat.NumberDecimalSeparator.ToCharArray()(0)
    End Function

    ''' <summary>
    ''' The function name doubles as the variable that holds the pattern; text is not changed
    ''' despite ByRef. Every character outside the class is removed, so "Café 1" becomes "Caf 1".
    ''' </summary>
    Public Function RegExpReplace(ByRef text As String) As String

        'The regex matches all characters outside the allowed set
        RegExpReplace = "[^A-Za-z 0-9 \.,\?'""!@#\$%\^&\*\(\)-_=\+;:<>\/\\\|\}\{\[\]`~]*"

        'Create an object of Class RegEx with Argument
        Dim regexObj As New Regex(RegExpReplace)

        'Strip all special characters where matches occur
        Return regexObj.Replace(text, "")

    End Function

    ''' <summary>
    ''' Keeps the ASCII digits 0 to 9 and the characters in AllowedChar, but NeverAllow is checked
    ''' first and wins. With the defaults, the comma is in both lists and is dropped, so "$1,234.50"
    ''' gives "1234.50" and "-12" stays "-12". Both lists are compared case-insensitively. Empty
    ''' input returns Nothing, because tmpStr starts as Nothing.
    ''' </summary>
    Public Function StripOutCharType(ByVal CheckStr As String, Optional ByVal KillNumbers As Boolean = False, Optional ByVal AllowedChar As String = ",,.,-", Optional ByVal NeverAllow As String = "$,£") As String

        ' PURPOSE: Return a string from which you have removed other the allowed characters

        Dim I As Long
        Dim tmpChr As String
        Dim tmpStr As String = Nothing
        Dim tmpCode As Long

        For I = 1 To Len(CheckStr)
            tmpChr = Mid(CheckStr, I, 1)
            tmpCode = Asc(tmpChr)

            If Not InStr(1, NeverAllow, tmpChr, CompareMethod.Text) > 0 Then

                If InStr(1, AllowedChar, tmpChr, CompareMethod.Text) > 0 Then
                    tmpStr = tmpStr & tmpChr
                ElseIf (tmpCode >= 48 And tmpCode <= 57) Then
                    tmpStr = tmpStr & tmpChr
                End If

            End If

        Next I

        StripOutCharType = tmpStr

    End Function

    ''' <summary>
    ''' Grid row indexes that reWrite works on; reWrite reads only the first entry.
    ''' </summary>
    Private GIndex As New List(Of Integer)

    Private Sub DataGridView1_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellClick

        GIndex.Clear()
        GIndex.Add(e.RowIndex)

    End Sub

    Private Sub DataGridView1_CellMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DataGridView1.CellMouseClick

        ' A right click selects just the clicked row, so the menu's rewrite acts on that row.
        Dim senderGrid = DirectCast(sender, DataGridView)

        ' The column header (row -1) has no menu.
        If e.Button = MouseButtons.Right AndAlso e.RowIndex >= 0 Then

            senderGrid.ClearSelection()
            senderGrid.Rows(e.RowIndex).Selected = True

            GIndex.Clear()
            GIndex.Add(e.RowIndex)

            ' Display menu
            DGridMenu.Show(Cursor.Position.X, Cursor.Position.Y)

        End If

    End Sub

    Private Sub DataGridView1_CellMouseDoubleClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DataGridView1.CellMouseDoubleClick

        ' The column header (row -1) has no file.
        If e.RowIndex < 0 Then Exit Sub

        ' A double click on a file row rewrites that file's OFX.
        GIndex.Clear()
        GIndex.Add(e.RowIndex)

        ' ReWrite File
        reWrite()

    End Sub

    Private Sub DataGridView1_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellValueChanged

        ' Column 0 is set back to size by all cells whenever one of its images changes.
        If e.ColumnIndex = 0 Then

            DataGridView1.Columns(0).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells

        End If

    End Sub

    ''' <summary>
    ''' Reads the default value of HKEY_CLASSES_ROOT\.ext to get the ProgID, then that ProgID's
    ''' shell\open\command, and splits the command on double quotes. "\"C:\App\app.exe\" \"%1\""
    ''' gives an empty first part, so part 1, "C:\App\app.exe", is returned. An unquoted
    ''' "C:\App\app.exe %1" returns "C:\App\app.exe " with "%1" removed. A missing key or value ends
    ''' in the catch and returns "".
    ''' </summary>
    Function GetAssociatedProgram(ByVal FileExtension As String) As String

        Dim FileExtensionSubkey As RegistryKey = Registry.ClassesRoot
        Dim SubKey As RegistryKey = Registry.ClassesRoot

        Try

            ' "ofx" becomes ".ofx"; an empty extension makes Substring throw and returns "".
            If FileExtension.Substring(0, 1) <> "." Then
                FileExtension = "." & FileExtension
            End If

            FileExtensionSubkey = FileExtensionSubkey.OpenSubKey(FileExtension.Trim)
            Dim sProgID As String = FileExtensionSubkey.GetValue("")

            SubKey = SubKey.OpenSubKey(sProgID & "\shell\open\command")
            Dim sString() As String = Split(SubKey.GetValue(Nothing), Chr(34))

            If sString(0).Trim.Length > 0 Then

                Return sString(0).Replace("%1", "")

            Else

                Return sString(1).Replace("%1", "")

            End If

        Catch e As Exception

            Return ""

        End Try

    End Function

    ''' <summary>
    ''' Writes the program path plus " /min" as a value under the current user's Run key, which
    ''' Windows starts at logon. The value name must match the one DeAssociate_File deletes. Returns
    ''' False if the key cannot be opened or written.
    ''' </summary>
    Public Function Associate_File() As Boolean

        Try

            Dim ProgramPathName As String

            ProgramPathName = My.Application.Info.DirectoryPath & "\" & My.Application.Info.AssemblyName & ".exe" & " /min"
            Dim MyKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Run", True)
            MyKey.SetValue("NOFXConveter", ProgramPathName)
            Return True

        Catch ex As Exception

            Return False

        End Try

    End Function

    Public Function DeAssociate_File() As Boolean

        Try

            Dim MyKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Run", True)
            ' With throwOnMissingValue set to False, an absent value still returns True.
            MyKey.DeleteValue("NOFXConveter", False)
            Return True

        Catch ex As Exception

            Return False

        End Try

    End Function

    ''' <summary>
    ''' An empty handler stops the grid from showing its default error dialog for data errors.
    ''' </summary>
    Private Sub DataGridView1_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles DataGridView1.DataError

    End Sub

    Private Sub CheckWorker_DoWork(sender As Object, e As DoWorkEventArgs) Handles CheckWorker.DoWork

        Dim worker As BackgroundWorker = DirectCast(sender, BackgroundWorker)
        Dim check As CheckIfNationwide = DirectCast(e.Argument, CheckIfNationwide)
        ' Runs on the worker thread. IsNationwide reports a CheckNWState per file, and e.Result
        ' becomes the statements given to WriteWorker in CheckWorker_RunWorkerCompleted.
        check.IsNationwide(worker, e)

    End Sub

    Private Sub CheckWorker_ProgressChanged(sender As Object, e As ProgressChangedEventArgs) Handles CheckWorker.ProgressChanged

        ' aResult(0) is a file path; only its file name is compared with grid column 1. Each
        ' branch updates only the first matching row and then exits.
        Dim state As CheckIfNationwide.CheckNWState = DirectCast(e.UserState, CheckIfNationwide.CheckNWState)

        Dim cell As System.Windows.Forms.DataGridViewImageCell = Nothing

        Select Case state.iResult

            ' "OK" marks the file as accepted and waiting for the OFX write, "ER" as not the
            ' expected statement format, and "ER1" as locked by another process. Any other code
            ' shows the iResult text itself as the status, on a red row.
            Case "OK"

                For row = 0 To DataGridView1.RowCount - 1

                    If DataGridView1(1, row).Value = state.aResult(0).ToString.Split(Path.DirectorySeparatorChar).Last Then

                        ' Update this row cel(0)
                        cell = DataGridView1(0, row)
                        cell.Value = My.Resources.NOFXConverter16
                        DataGridView1(3, row).Value = "Updating. Please wait ..."
                        DataGridView1.InvalidateRow(row)
                        DataGridView1.InvalidateCell(cell)
                        Exit Sub

                    End If

                Next

            Case "ER"

                For row = 0 To DataGridView1.RowCount - 1

                    If DataGridView1(1, row).Value = state.aResult(0).ToString.Split(Path.DirectorySeparatorChar).Last Then

                        ' Update this row cel(0)
                        cell = DataGridView1(0, row)
                        cell.Value = My.Resources.NOFXConverter16X
                        DataGridView1(3, row).Value = "Not a Natiowide BS file."
                        DataGridView1.InvalidateRow(row)
                        DataGridView1.InvalidateCell(cell)
                        Exit Sub

                    End If

                Next

            Case "ER1"

                For row = 0 To DataGridView1.RowCount - 1

                    If DataGridView1(1, row).Value = state.aResult(0).ToString.Split(Path.DirectorySeparatorChar).Last Then

                        ' Update this row cel(0)
                        cell = DataGridView1(0, row)
                        cell.Value = My.Resources.NOFXConverter16X
                        DataGridView1.Rows(row).DefaultCellStyle.BackColor = Color.Orange
                        DataGridView1.Rows(row).DefaultCellStyle.SelectionBackColor = Color.DarkOrange
                        DataGridView1(3, row).Value = "File Access error. The file is being used by another process."
                        DataGridView1.InvalidateRow(row)
                        DataGridView1.InvalidateCell(cell)
                        Exit Sub

                    End If

                Next

            Case Else

                For row = 0 To DataGridView1.RowCount - 1

                    If DataGridView1(1, row).Value = state.aResult(0).ToString.Split(Path.DirectorySeparatorChar).Last Then

                        ' Update this row cel(0)
                        cell = DataGridView1(0, row)
                        cell.Value = My.Resources.NOFXConverter16X
                        DataGridView1.Rows(row).DefaultCellStyle.BackColor = Color.Red
                        DataGridView1.Rows(row).DefaultCellStyle.SelectionBackColor = Color.DarkRed
                        DataGridView1(3, row).Value = state.iResult
                        DataGridView1.InvalidateRow(row)
                        DataGridView1.InvalidateCell(cell)
                        Exit Sub

                    End If

                Next

        End Select

    End Sub

    ''' <summary>
    ''' Repaints every row so the icons set during the check appear, then hands the check's result
    ''' to the writer.
    ''' </summary>
    Private Sub CheckWorker_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles CheckWorker.RunWorkerCompleted

        For Each segrow As DataGridViewRow In DataGridView1.Rows

            DataGridView1.InvalidateCell(segrow.Cells(0))
            DataGridView1.InvalidateRow(segrow.Index)

        Next

        DataGridView1.Refresh()
        Dim write As New WriteOFX_File
        write.Statements = e.Result
        ' A write still running takes these files when it is done.
        If WriteWorker.IsBusy Then WriteQueue.Enqueue(write) Else WriteWorker.RunWorkerAsync(write)

    End Sub

    ''' <summary>
    ''' Writes waiting for WriteWorker, in order of arrival; filled in
    ''' CheckWorker_RunWorkerCompleted and drained one at a time in WriteWorker_RunWorkerCompleted.
    ''' </summary>
    Private WriteQueue As New Queue(Of WriteOFX_File)

    Private Sub WriteWorker_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles WriteWorker.RunWorkerCompleted

        ' IsBusy is already False when RunWorkerCompleted runs, so the next queued write can start
        ' here.
        If WriteQueue.Count > 0 Then WriteWorker.RunWorkerAsync(WriteQueue.Dequeue)

    End Sub

    Private Sub WriteWorker_DoWork(sender As Object, e As DoWorkEventArgs) Handles WriteWorker.DoWork

        Dim worker As BackgroundWorker = DirectCast(sender, BackgroundWorker)
        Dim write As WriteOFX_File = DirectCast(e.Argument, WriteOFX_File)
        write.WriteNBS(worker, e)

    End Sub

    Private Sub WriteWorker_ProgressChanged(sender As Object, e As ProgressChangedEventArgs) Handles WriteWorker.ProgressChanged

        Dim state As WriteOFX_File.WriteState = DirectCast(e.UserState, WriteOFX_File.WriteState)

        ' gResult is "CODE,file name". For example "DO,Jan.csv" gives the code "DO" and the name
        ' "Jan.csv", which is matched against grid column 1.
        Select Case state.gResult.Split(",").First

            Case "UP"

                For row = 0 To DataGridView1.RowCount - 1

                    If DataGridView1(1, row).Value = state.gResult.Split(",").Last Then

                        ' Update this row cel(0)
                        DataGridView1(3, row).Value = "Writing OFX file ...."
                        Dim cell As DataGridViewImageCell = DataGridView1(0, row)
                        cell.Value = My.Resources.NOFXConverter16
                        DataGridView1.InvalidateCell(0, row)
                        Exit Sub

                    End If

                Next

            Case "DO"

                For row = 0 To DataGridView1.RowCount - 1

                    If DataGridView1(1, row).Value = state.gResult.Split(",").Last Then

                        DataGridView1.Rows(row).DefaultCellStyle.BackColor = Color.LightGreen
                        DataGridView1.Rows(row).DefaultCellStyle.SelectionBackColor = Color.DarkGreen
                        DataGridView1(3, row).Value = "OFX written on " & Today() & " at " & TimeOfDay
                        Dim cell As DataGridViewImageCell = DataGridView1(0, row)
                        cell.Value = My.Resources.NOFXConverter16
                        DataGridView1.InvalidateCell(0, row)
                        Exit Sub

                    End If

                Next

            Case "EX"

                ' OFX file already exists. No update

                For row = 0 To DataGridView1.RowCount - 1

                    If DataGridView1(1, row).Value = state.gResult.Split(",").Last Then

                        DataGridView1.Rows(row).DefaultCellStyle.BackColor = Color.LightGreen
                        DataGridView1.Rows(row).DefaultCellStyle.SelectionBackColor = Color.DarkGreen
                        ' The time comes from the existing OFX file: "Jan.csv" is looked up as
                        ' "MonPath\OFX Files\JAN.OFX".
                        DataGridView1(3, row).Value = "OFX file written on " & System.IO.File.GetLastWriteTime(My.Settings.MonPath & "\OFX Files\" & state.gResult.Split(",").Last.ToUpper.Replace(".CSV", ".OFX")) & "."
                        Dim cell As DataGridViewImageCell = DataGridView1(0, row)
                        cell.Value = My.Resources.NOFXConverter16
                        DataGridView1.InvalidateCell(0, row)
                        Exit Sub

                    End If

                Next

        End Select

    End Sub

    ''' <summary>
    ''' True from field initialisation through the restore in Form1_Load, where it is set to False.
    ''' </summary>
    Private CBStart As Boolean = True

    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged

        If CBStart = False Then

            Dim ck As CheckBox = DirectCast(sender, CheckBox)

            If ck.CheckState = CheckState.Checked Then

                ' AutoRun is "TRUE" or empty; Form1_Load treats any non-empty value as on.
                My.Settings.AutoRun = "TRUE"

                Associate_File()

                ' The label reports the outcome of this second call.
                Label3.Text = If(Associate_File() = True, "AutoStart Set.", "Error setting AutoStart. You may require administrative rights.")

            Else

                My.Settings.AutoRun = String.Empty

                DeAssociate_File()

                Label3.Text = If(DeAssociate_File() = True, "AutoStart removed.", "Error setting AutoStart. You may require administrative rights.")

            End If

        End If

    End Sub

    Private Sub CheckBox2_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox2.CheckedChanged

        If CBStart = False Then

            If CheckBox2.CheckState = CheckState.Checked Then

                Try

                    ' Stores the path of the program associated with .ofx. With no association it
                    ' stores "", so the box comes back unchecked at the next start.
                    My.Settings.AutoNotify = GetAssociatedProgram("ofx")

                Catch ex As Exception

                End Try

            Else

                Try

                    My.Settings.AutoNotify = String.Empty

                Catch

                End Try

            End If

        End If

    End Sub

    Private Sub TextBox2_Leave(sender As Object, e As EventArgs) Handles TextBox2.Leave

        ' An empty box keeps the previous setting and only shows the ErrorProvider message.
        If Not TextBox2.Text = "" Then

            My.Settings.CCDigits = TextBox2.Text

        Else

            ErrorProvider1.SetError(TextBox2, "Enter the last 4 digits to identify creditcard account.")

        End If

    End Sub

    Private Sub RadioButton_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton2.CheckedChanged, RadioButton1.CheckedChanged

        ' Both radio buttons share this handler. The one that turns unchecked is skipped by the
        ' Checked test, and the setting is chosen by the button's text.
        Dim myRadioButton As RadioButton = TryCast(sender, RadioButton)

        If myRadioButton.Checked Then

            Select Case myRadioButton.Text

                Case "OFX Ver 102"

                    My.Settings.OFXVersion = "102"

                Case "OFX Ver 211"

                    My.Settings.OFXVersion = "211"

            End Select

        End If

    End Sub

    ''' <summary>
    ''' Paths waiting for CheckWorker while it is busy; Timer1_Tick sends them all as one check.
    ''' </summary>
    Public WithEvents TMString As New List(Of String)

    Private Sub FileSystemWatcher1_Created(sender As Object, e As FileSystemEventArgs) Handles FileSystemWatcher1.Created

        Try

            ' A row is added for the new file before it is checked; if reading its time fails, the
            ' error is shown in Label3.
            Dim pRow As DataRow = StatusGrid.Tables(0).NewRow
            pRow(0) = e.FullPath.Split(Path.DirectorySeparatorChar).Last
            pRow(1) = FileDateTime(e.FullPath)
            pRow(2) = "Checking CSV file .... "
            StatusGrid.Tables(0).Rows.Add(pRow)
            DataGridView1.Refresh()

        Catch ex As Exception

            Label3.Text = "ERR:" & Err.Number & ". " & Err.Description

        End Try

        GC.WaitForPendingFinalizers()
        Dim ChkList As New List(Of String) From {e.FullPath}
        Dim ChkF As New CheckIfNationwide
        ChkF.SourceFile = ChkList.ToArray

        Try

            Threading.Thread.Sleep(1000)
            ' A busy CheckWorker makes this throw, and the path then waits in TMString for Timer1.
            CheckWorker.RunWorkerAsync(ChkF)

        Catch ex As Exception

            Threading.Thread.Sleep(1000)
            Timer1.Start()
            TMString.Add(e.FullPath)

        End Try

    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick

        ' A check still running: the next tick tries again.
        If CheckWorker.IsBusy Then Exit Sub

        Dim ChkF As New CheckIfNationwide
        ' Every waiting path goes in one check. The timer is stopped and the list cleared only
        ' after the worker has started.
        ChkF.SourceFile = TMString.ToArray
        CheckWorker.RunWorkerAsync(ChkF)
        Timer1.Stop()
        TMString.Clear()

    End Sub

    ''' <summary>
    ''' Rewrites the file of the row in GIndex(0). The existing OFX is deleted first because the
    ''' writer reports "EX" and leaves a file alone when its OFX already exists. "Jan.csv" maps to
    ''' "MonPath\OFX Files\JAN.OFX". Returns True whether or not the check could start.
    ''' </summary>
    Function reWrite() As Boolean

        Dim wlist As New List(Of String) _
            From {My.Settings.MonPath & Path.DirectorySeparatorChar & Me.DataGridView1(1, GIndex(0)).Value.ToString}

        Dim pth As String = My.Settings.MonPath & "\OFX Files\" & Me.DataGridView1(1, GIndex(0)).Value.ToString.ToUpper.Replace(".CSV", ".OFX")
        If File.Exists(pth) Then File.Delete(pth)

        GC.WaitForPendingFinalizers()
        Dim cfi As New CheckIfNationwide
        cfi.SourceFile = wlist.ToArray

        Try

            Me.CheckWorker.RunWorkerAsync(cfi)

        Catch ex As Exception

            ' A check still running: Timer1 checks the file once it is done.
            Timer1.Start()
            TMString.AddRange(wlist)

        End Try

        Return True

    End Function

    Private Sub ToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem1.Click

        ' Re Write OFX file
        reWrite()

    End Sub

    Private Sub LinkLabel1_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked

        ' Starting a folder path opens it in the shell's file window.
        Process.Start(My.Settings.MonPath)

    End Sub

    Private Sub DataGridViewBGW_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles DataGridViewBGW.DoWork

        Dim worker As BackgroundWorker = DirectCast(sender, BackgroundWorker)
        Dim works As NationwideIP = DirectCast(e.Argument, NationwideIP)
        ' StartVal reports a ValState through ReportProgress, and the form reacts to it in
        ' DataGridViewBGW_ProgressChanged.
        works.StartVal(worker, e)

    End Sub

    ''' <summary>
    ''' Last status text that Timer2_Tick and Label3_TextChanged must not clear.
    ''' </summary>
    Public StatLabel As String = String.Empty
    Private Sub DataGridViewBGW_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles DataGridViewBGW.ProgressChanged

        Dim state As NationwideIP.ValState = DirectCast(e.UserState, NationwideIP.ValState)

        ' "True" starts full operation: the folder display, the watcher and the listing. "False"
        ' shows Validation with Button2 hidden and Button3 shown.
        If state.ValResult = CStr(True) Then

            LinkLabel2.Visible = False
            Label3.Text = "Licensed Version"

            Dim pthX() As String = My.Settings.MonPath.Split(Path.DirectorySeparatorChar)
            LinkLabel1.Text = pthX(0) & "\" & pthX(1) & If(pthX(1) = pthX.Last, "", "\ .... \" & pthX.Last)

            FileSystemWatcher1.Path = My.Settings.MonPath

            Dim flst As New ParallelFileList(My.Settings.MonPath)
            AddHandler flst.ListReady, AddressOf ParallelFileList_Ready

        ElseIf state.ValResult = CStr(False) Then

            StatLabel = "Your trial period has ended."
            Label3.Text = StatLabel

            With Validation

                .Button2.Visible = False
                .Button3.Visible = True
                .StartPosition = FormStartPosition.CenterParent
                .ShowDialog(Me)

            End With

        ElseIf state.ValResult = Nothing Then

            ' RegResult is counted against 30: 12 gives "18 Days remaining", 30 gives 0 and still
            ' runs, and 31 ends the trial.
            If 30 - state.RegResult < 0 Then

                StatLabel = "Your trial period has ended."
                Label3.Text = StatLabel

                With Validation

                    .Button2.Visible = False
                    .Button3.Visible = True
                    .StartPosition = FormStartPosition.CenterParent
                    .ShowDialog(Me)

                End With

            Else

                StatLabel = "Trial Version. " & CStr(30 - state.RegResult) & " Days remaining."
                Label3.Text = StatLabel

                Dim pthX() As String = My.Settings.MonPath.Split(Path.DirectorySeparatorChar)
                LinkLabel1.Text = pthX(0) & "\" & pthX(1) & If(pthX(1) = pthX.Last, "", "\ .... \" & pthX.Last)

                FileSystemWatcher1.Path = My.Settings.MonPath
                Dim flst As New ParallelFileList(My.Settings.MonPath)
                AddHandler flst.ListReady, AddressOf ParallelFileList_Ready

            End If

        End If

    End Sub

    Private Sub LinkLabel2_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel2.LinkClicked

        ' Opens a payment page in the browser, then shows Validation modally.
        Process.Start("https://www.paypal.com/cgi-bin/webscr?cmd=_s-xclick&hosted_button_id=YOUR_BUTTON_ID")

        With Validation
            .StartPosition = FormStartPosition.CenterParent
            .ShowDialog(Me)
        End With

    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click

        GC.WaitForPendingFinalizers()
        ' Closing raises FormClosing, which saves the settings.
        Close()

    End Sub

    ''' <summary>
    ''' Puts the text of the versions list in e.Result. On any failure e.Result stays Nothing, and
    ''' RunWorkerCompleted then falls into its catch with the error message.
    ''' </summary>
    Private Sub UpdateCheck_DoWork(sender As BackgroundWorker, e As DoWorkEventArgs) Handles UpdateCheck.DoWork

        If My.Computer.Network.IsAvailable = True Then

            Try

                Dim Client As New Net.WebClient
                ' Closed when read: Mono keeps the connection of an open response, two at most.
                Using Read As New StreamReader(Client.OpenRead("http://vendor.example/Downloads/Versions.txt"))
                    e.Result = Read.ReadToEnd
                End Using

            Catch ex As Exception

                ' The message reaches Label3 through UpdateCheck_ProgressChanged.
                sender.ReportProgress(0, "Unable to connect. Skipping updates' check.")

            End Try

        Else

            sender.ReportProgress(0, "Not connected. Skipping updates' check.")

        End If

    End Sub

    Private Sub UpdateCheck_ProgressChanged(sender As Object, e As ProgressChangedEventArgs) Handles UpdateCheck.ProgressChanged

        Label3.Text = e.UserState.ToString

    End Sub

    Private Sub UpdateCheck_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles UpdateCheck.RunWorkerCompleted

        Try

            Dim versions As New Dictionary(Of String, String)

            For Each line In e.Result.Split(vbNewLine)

                If Not String.IsNullOrEmpty(line.Trim) Then

                    Dim fields = line.Split(",")
                    versions.Add(fields(0).Trim, fields(1).Trim)

                End If

            Next

            If versions.ContainsKey(My.Application.Info.ProductName) AndAlso New Version(versions(My.Application.Info.ProductName)) > My.Application.Info.Version Then

                ' New version available
                Label3.Text = String.Empty

                Dim dlgRes = MessageBox.Show("An update for Nationwide OFX Converter is available." & vbNewLine & "Would you like to download and install the update?", "Nationwide OFX Converter Update", MessageBoxButtons.YesNo, MessageBoxIcon.Information)

                If dlgRes = Windows.Forms.DialogResult.Yes Then

                    ' Download and install version update
                    CheckUpdates()

                End If

            Else

                ' Current version is up to date
                Label3.Text = "No Updates available."

            End If

        Catch ex As Exception

            Label3.Text = "Error updating. Connect to internet and F9 for manual update."

        End Try

    End Sub

    ''' <summary>
    ''' Starts an asynchronous download of the installer into HomeDir, sending the computer name in
    ''' the query. True means the download was started (or there was no network), not that it
    ''' finished.
    ''' </summary>
    Public Function CheckUpdates() As Boolean

        If My.Computer.Network.IsAvailable = True Then

            Try

                Dim client As New WebClient()
                Dim uri As New Uri("http://vendor.example/DownloadNOFXC.php?Upd=" & My.Computer.Name)
                client.DownloadFileAsync(uri, HomeDir & "\NationwideUpdate.exe")
                AddHandler client.DownloadProgressChanged, AddressOf DownloadProgressCallback
                AddHandler client.DownloadFileCompleted, AddressOf DownloadComplete

                Return True

            Catch ex As Exception

                Return False

            End Try

        Else

            Label3.Text = "Please connect to the internet to download updates."

            Return True

        End If

    End Function

    Public Sub DownloadProgressCallback(sender As Object, e As DownloadProgressChangedEventArgs)

        Label3.Text = "Downloading update: " & CStr(e.ProgressPercentage) & "% Completed."

    End Sub

    ''' <summary>
    ''' On success the date is stored, which restarts the 15-day count. The installer then runs
    ''' silently, for all users when the program's folder path contains "Program Files" and
    ''' otherwise for the current user. The form closes afterwards.
    ''' </summary>
    Public Sub DownloadComplete(sender As Object, e As ComponentModel.AsyncCompletedEventArgs)

        ' A failed or cut download is no installer.
        If e.Error IsNot Nothing OrElse e.Cancelled Then

            Label3.Text = "Error updating. Connect to internet and F9 for manual update."
            Exit Sub

        End If

        Label3.Text = String.Empty
        My.Settings.ckUpdate = Date.Today.ToOADate

        Dim dlgRes = MessageBox.Show("Ready to install update. Press  OK to continue with updating." & vbNewLine & "(The program will be closed and restarted after updating.)", "galriNor Update", MessageBoxButtons.OKCancel, MessageBoxIcon.Information)

        If dlgRes = Windows.Forms.DialogResult.OK Then

            Try

                Process.Start(HomeDir & "\NationwideUpdate.exe", If(My.Application.Info.DirectoryPath.Contains("Program Files") = True, "/s /allusers", "/s /currentuser"))
                My.Settings.ckUpdate = Date.Today.ToOADate
                Close()

            Catch ex As Exception

                ' Sets the error text to clear five seconds after it is shown.
                Timer2.Interval = 5000
                Label3.Text = "Error starting update. " & Err.Number & ": " & Err.Description

            End Try

        End If

    End Sub

    ''' <summary>
    ''' Clears Label3 on each tick unless StatLabel holds the trial-ended text, a trial-version text
    ''' or download progress.
    ''' </summary>
    Private Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick

        Select Case StatLabel

            Case "Your trial period has ended."

                Exit Sub

            Case Else

                If StatLabel.StartsWith("Trial Version.") OrElse StatLabel.StartsWith("Downloading update:") Then Exit Sub

        End Select

        Label3.Text = String.Empty

    End Sub

    ''' <summary>
    ''' Any other new status restarts Timer2, so the text is cleared one interval after the last
    ''' change. Stopping first resets a countdown already in progress.
    ''' </summary>
    Private Sub Label3_TextChanged(sender As System.Windows.Forms.Label, e As System.EventArgs) Handles Label3.TextChanged

        Select Case sender.Text

            Case "Your trial period has ended."

                Exit Sub

            Case Else

                If sender.Text.StartsWith("Trial Version.") OrElse sender.Text.StartsWith("Downloading update:") Then Exit Sub

        End Select

        ' Automatic Timer.Tick and clear
        If Timer2.Enabled = True Then Timer2.Stop()
        Timer2.Start()

    End Sub

    Private Sub DataGridView1_KeyDown(sender As Object, e As KeyEventArgs) Handles DataGridView1.KeyDown

        If e.KeyCode = Keys.F5 Then

            ' F5 Pressed to Re-Write selected Row
            Dim scnt As Integer = DataGridView1.SelectedCells.Count

            If scnt > 0 Then

                GIndex.Clear()

                For num = 0 To scnt - 1

                    GIndex.Add(DataGridView1.SelectedCells(num).RowIndex)

                Next

                reWrite()

            End If

        End If

    End Sub

    Private Sub Form1_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing

        Try

            ' Save errors are ignored so they never keep the form from closing.
            My.Settings.Save()

        Catch ex As Exception

        End Try

    End Sub

End Class
