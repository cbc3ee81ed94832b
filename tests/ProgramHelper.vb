Imports Nationwide_OFX_Converter
Imports Nationwide_OFX_Converter.My

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Sets up a fresh start (own monitored folder, trial data, settings) and drives Form1 on one UI
''' thread, as the program does.
''' </summary>
Module ProgramHelper

    Public ReadOnly CurrentAccountCsv As String = String.Join(vbCrLf,
        """Account Name:"",""FlexAccount ****12345""",
        """Account Balance:"",""£1,234.56""",
        """Available Balance: "",""£1,234.56""",
        "",
        """Date"",""Transaction type"",""Description"",""Paid out"",""Paid in"",""Balance""",
        """01 Dec 2026"",""Visa purchase"",""TESCO STORES 1234"",""£12.34"","""",""£1,222.22""",
        """01 Dec 2026"",""Direct debit"",""COUNCIL TAX LONDON BOROUGH OF SOMEWHERE"",""£1,100.00"","""",""£122.22""",
        """02 Dec 2026"",""Transfer from"",""SAVINGS"","""",""£100.00"",""£222.22""",
        """03 Dec 2026"",""Bank credit"",""EMPLOYER LTD"","""",""£2,000.00"",""£2,222.22""",
        """03 Dec 2026"",""Non-UK cash wdl fee"",""PARIS"",""£1.50"","""",""£2,220.72""")

    ' One UI thread for every test, as the program has one: Mono's WinForms posts every
    ' BackgroundWorker report to the thread that first used WinForms.
    Private ReadOnly UiWork As New Concurrent.BlockingCollection(Of Action)
    Private ReadOnly UiThread As Threading.Thread = StartUiThread()

    Private Function StartUiThread() As Threading.Thread
        Dim ui As New Threading.Thread(Sub()
                                            Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext)
                                            For Each work As Action In UiWork.GetConsumingEnumerable()
                                                work()
                                            Next
                                        End Sub)
        ui.IsBackground = True
        ui.SetApartmentState(Threading.ApartmentState.STA)
        ui.Start()
        Return ui
    End Function

    Public Function NewFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "nofx-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    ''' <summary>Where NationwideIP keeps the trial data.</summary>
    Public ReadOnly TrialData As String = Path.Combine(Computer.FileSystem.SpecialDirectories.MyDocuments, "galriNor")

    ''' <summary>A first start on this machine: no trial data, settings at their defaults, no update check due.</summary>
    Public Sub FreshStart(ByVal folder As String)
        If Directory.Exists(TrialData) Then Directory.Delete(TrialData, True)
        ' No settings stored yet, as on a first start (Mono keeps them in <local app data>\<company>\<test assembly>*).
        Dim localData As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
        If Directory.Exists(localData) Then
            For Each stored As String In Directory.GetDirectories(localData).SelectMany(Function(company) Directory.GetDirectories(company, "NationwideOFXConverter.Tests*"))
                File.Delete(Path.Combine(stored, "user.config"))
            Next
        End If
        Settings.Reload()
        Settings.MonPath = folder
        Settings.ckUpdate = CStr(Today.ToOADate)
    End Sub

    ''' <summary>Runs the action on the UI thread and fails the test with its failure.</summary>
    Public Sub OnUiThread(ByVal action As Action)
        Dim failure As Exception = Nothing
        Using done As New Threading.ManualResetEventSlim
            UiWork.Add(Sub()
                           Try
                               action()
                           Catch ex As Exception
                               failure = ex
                           End Try
                           done.Set()
                       End Sub)
            done.Wait()
        End Using
        If failure IsNot Nothing Then Throw New Exception("On the UI thread: " & failure.ToString, failure)
    End Sub

    ''' <summary>Pumps the UI thread's messages until the condition holds, for 30 seconds at most.</summary>
    Public Function WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Integer = 30) As Boolean
        Dim deadline As Date = Now.AddSeconds(seconds)
        Do
            Application.DoEvents()
            If condition() Then Return True
            Threading.Thread.Sleep(20)
        Loop While Now < deadline
        Return False
    End Function

    ''' <summary>
    ''' Shows a new main form as the default instance, as My.Application does at start, and waits
    ''' until the start has listed and converted the monitored folder (so that no late report of
    ''' a closed form lists the next test's folder).
    ''' </summary>
    Public Function StartProgram(Optional ByVal listsFolder As Boolean = True) As Form1
        MyProject.Forms.Form1 = Nothing
        MyProject.Forms.Validation = Nothing
        Dim main As Form1 = MyProject.Forms.Form1
        Dim converted As Boolean = False
        AddHandler main.WriteWorker.RunWorkerCompleted, Sub() converted = True
        main.Show()
        If listsFolder Then Assert.True(WaitFor(Function() converted), "The start did not convert the folder.")
        Return main
    End Function

    ''' <summary>Raises a control's or component's event through its On... method, as a mouse or keyboard would.</summary>
    Public Sub Raise(ByVal target As Object, ByVal onMethod As String, ByVal e As EventArgs)
        target.GetType().GetMethod(onMethod, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(target, {e})
    End Sub

    ''' <summary>Clicks the button once a window with that title is open (a dialog or message box), as the user answers it.</summary>
    Public Sub Answer(ByVal title As String, ByVal button As String)
        Dim watch As New Timer With {.Interval = 100}
        AddHandler watch.Tick, Sub()
                                   For Each dialog As Form In Application.OpenForms.Cast(Of Form).ToArray
                                       If dialog.Text = title Then
                                           watch.Stop()
                                           dialog.Controls.OfType(Of Button).First(Function(b) b.Text = button).PerformClick()
                                       End If
                                   Next
                               End Sub
        watch.Start()
    End Sub

    ''' <summary>The grid's status text for a file name, or Nothing while it has no row.</summary>
    Public Function Status(ByVal main As Form1, ByVal fileName As String) As String
        For row = 0 To main.DataGridView1.RowCount - 1
            If CStr(main.DataGridView1(1, row).Value) = fileName Then Return CStr(main.DataGridView1(3, row).Value)
        Next
        Return Nothing
    End Function

    ''' <summary>The grid row of a file name.</summary>
    Public Function RowOf(ByVal main As Form1, ByVal fileName As String) As Integer
        Return Enumerable.Range(0, main.DataGridView1.RowCount).First(Function(r) CStr(main.DataGridView1(1, r).Value) = fileName)
    End Function

    ''' <summary>Whether the OFX file is there, written as version 102.</summary>
    Public Function IsWrittenOfx(ByVal ofx As String) As Boolean
        Return File.Exists(ofx) AndAlso File.ReadAllText(ofx).StartsWith("OFXHEADER:100")
    End Function

End Module
