Imports Microsoft.Win32
Imports Nationwide_OFX_Converter
Imports Nationwide_OFX_Converter.My

''' <summary>Jobs that reach outside the program: the vendor's site, the Windows registry, the money program.</summary>
Public Class HostTests

    ''' <summary>
    ''' The test run expects VendorStub.exe in its own output folder.
    ''' </summary>
    Private ReadOnly StubExe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "VendorStub.exe")

    ''' <summary>Runs the stand-in with these arguments; "register" makes the host state the start command makes.</summary>
    Private Function RunStub(ByVal arguments As String) As Process
        ' UseShellExecute False starts the file directly, without a shell or a file association.
        Return Process.Start(New ProcessStartInfo(StubExe, arguments) With {.UseShellExecute = False})
    End Function

    <Fact>
    Public Sub UpdateCheckSaysUpToDateThenDownloadsAndStartsTheNewerInstaller()
        Dim versions As String = Path.Combine(NewFolder(), "Versions.txt")
        ' The serving process rereads this file on every request, so rewriting it later changes
        ' the next check's answer.
        File.WriteAllText(versions, "Nationwide OFX Converter, 1.0.0.5")
        Dim galriNor As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "galriNor")
        Directory.CreateDirectory(galriNor)
        ' The downloaded installer runs from this galriNor folder, and VendorStub writes
        ' recorded.txt beside itself. Deleting the file first makes only this run's record count.
        File.Delete(Path.Combine(galriNor, "recorded.txt"))
        ' Port 0 lets the system pick a free port; the listener is stopped so the serving process
        ' can bind that port.
        Dim free As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        free.Start()
        Dim port As Integer = DirectCast(free.LocalEndpoint, Net.IPEndPoint).Port
        free.Stop()
        Dim site As Process = RunStub("serve " & port & " """ & versions & """")
        ' What http_proxy does for the start command.
        Net.WebRequest.DefaultWebProxy = New Net.WebProxy("127.0.0.1", port)
        FreshStart(NewFolder())
        Try
            OnUiThread(Sub()
                           ' The site's stand-in listens before the program asks it.
                           Assert.True(WaitFor(Function()
                                                   Try
                                                       ' The request goes through the default proxy set
                                                       ' above, so a non-empty answer shows the serving
                                                       ' process is listening.
                                                       Return New Net.WebClient().DownloadString("http://vendor.example/Downloads/Versions.txt") <> ""
                                                   Catch ex As Net.WebException
                                                       Return False
                                                   End Try
                                               End Function))
                           Dim main As Form1 = StartProgram()
                           ' F9 on the form starts the update check; Label3 reports its outcome
                           ' and is used as the failure message.
                           Raise(main, "OnKeyDown", New KeyEventArgs(Keys.F9))
                           Assert.True(WaitFor(Function() main.Label3.Text = "No Updates available."), main.Label3.Text)

                           File.WriteAllText(versions, "Nationwide OFX Converter, 1.0.0.6")
                           ' Both answers are armed before F9 because each message box blocks
                           ' until it is answered: Yes to the update offer, OK to the notice that
                           ' follows.
                           Answer("Nationwide OFX Converter Update", "Yes")
                           Answer("galriNor Update", "OK")
                           Raise(main, "OnKeyDown", New KeyEventArgs(Keys.F9))
                           ' Once the installer has started, the program closes itself.
                           Assert.True(WaitFor(Function() main.IsDisposed), main.Label3.Text)
                       End Sub)
            Dim recorded As String = Path.Combine(galriNor, "recorded.txt")
            ' Waits for the installer's whole line, not only for its file.
            Assert.True(WaitFor(Function() File.Exists(recorded) AndAlso File.ReadAllText(recorded).EndsWith(vbLf)))
            ' The installer is started with /s /currentuser.
            Assert.Equal("NationwideUpdate.exe /s /currentuser", File.ReadAllText(recorded).Trim)
        Finally
            ' The serving loop never ends on its own, so the process is killed even when an
            ' assertion fails.
            site.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub AutoRunTickWritesTheRunValueAndUntickRemovesIt()
        ' Register creates the Run key that OpenSubKey below needs, and makes VendorStub the
        ' program that opens .ofx files.
        RunStub("register").WaitForExit()
        FreshStart(NewFolder())

        OnUiThread(Sub()
                       Dim main As Form1 = StartProgram()
                       Dim run As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Run")
                       main.CheckBox1.Checked = True
                       Assert.Equal("AutoStart Set.", main.Label3.Text)
                       ' The value is named NOFXConveter, spelled as shown, and points at the
                       ' program with /min.
                       Assert.EndsWith("NationwideOFXConverter.exe /min", CStr(run.GetValue("NOFXConveter")))
                       main.CheckBox1.Checked = False
                       Assert.Equal("AutoStart removed.", main.Label3.Text)
                       Assert.Null(run.GetValue("NOFXConveter"))
                       main.Close()
                   End Sub)
    End Sub

    <Fact>
    Public Sub AutoNotifyNamesAndRemembersTheProgramThatOpensOfx()
        RunStub("register").WaitForExit()
        FreshStart(NewFolder())

        OnUiThread(Sub()
                       Dim main As Form1 = StartProgram()
                       ' The box's text names the program that opens .ofx files, as found through
                       ' that association.
                       Assert.Equal("Auto Notify VendorStub.exe", main.CheckBox2.Text)
                       main.CheckBox2.Checked = True
                       ' Ticking the box stores that program's full path as AutoNotify.
                       Assert.Equal(StubExe, Settings.AutoNotify)
                       main.Close()
                   End Sub)
    End Sub

End Class
