' STAND-IN, not part of the product. One small program that plays what the converter reaches
' outside itself and this machine cannot serve:
'   VendorStub serve PORT VERSIONS_FILE  the vendor's web site, reached as an HTTP proxy (http_proxy):
'                                        /Downloads/Versions.txt answers the file's text as it is
'                                        now, /DownloadNOFXC.php this program as the update
'                                        installer, anything else 404.
'   VendorStub register                  the Windows host state: the HKCU ...\CurrentVersion\Run key,
'                                        and .ofx opened by this program as the money program.
'   VendorStub anything else             the update installer or the money program: appends its
'                                        name and arguments to recorded.txt beside itself, installs
'                                        and imports nothing, and exits.
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports Microsoft.Win32

Module VendorStub

    Private ReadOnly Self As String = Reflection.Assembly.GetExecutingAssembly().Location

    Sub Main(ByVal args As String())
        Select Case If(args.Length > 0, args(0), "")
            Case "serve"
                Serve(CInt(args(1)), args(2))
            Case "register"
                Register()
            Case Else
                File.AppendAllText(Path.Combine(Path.GetDirectoryName(Self), "recorded.txt"), Path.GetFileName(Self) & " " & String.Join(" ", args) & vbLf)
        End Select
    End Sub

    Private Sub Serve(ByVal port As Integer, ByVal versionsFile As String)
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Do
            Using client As TcpClient = listener.AcceptTcpClient(), stream As NetworkStream = client.GetStream()
                Dim reader As New StreamReader(stream, Encoding.ASCII)
                Dim requestLine() As String = reader.ReadLine().Split(" "c)
                Do While reader.ReadLine() <> ""
                Loop
                ' A proxy is asked for the whole address, a server for the path alone.
                Dim url As New Uri(New Uri("http://vendor.example"), requestLine(1))
                Dim status As String = "200 OK"
                Dim body As Byte()
                Select Case url.AbsolutePath
                    Case "/Downloads/Versions.txt"
                        body = File.ReadAllBytes(versionsFile)
                    Case "/DownloadNOFXC.php"
                        body = File.ReadAllBytes(Self)
                    Case Else
                        status = "404 Not Found"
                        body = Encoding.ASCII.GetBytes("Not found")
                End Select
                Dim head As Byte() = Encoding.ASCII.GetBytes("HTTP/1.1 " & status & vbCrLf & "Content-Length: " & body.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
                stream.Write(head, 0, head.Length)
                stream.Write(body, 0, body.Length)
            End Using
        Loop
    End Sub

    Private Sub Register()
        Registry.CurrentUser.CreateSubKey("Software\Microsoft\Windows\CurrentVersion\Run").Close()
        Registry.ClassesRoot.CreateSubKey(".ofx").SetValue("", "VendorStub.ofx")
        Registry.ClassesRoot.CreateSubKey("VendorStub.ofx\shell\open\command").SetValue("", """" & Self & """ ""%1""")
    End Sub

End Module
