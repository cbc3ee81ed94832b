Imports System.IO
Imports System.Management
Imports System.Security.Cryptography
Imports System.Text

Namespace NationwideSpace
Module InvIP_OFX
    ''' <summary>
    ''' One TripleDES instance is shared by every EncryptData and DecryptData call; its key and IV
    ''' are set once by Sub New before first use.
    ''' </summary>
    Private TripleDes As New TripleDESCryptoServiceProvider
    Private hDir = Path.Combine(My.Computer.FileSystem.SpecialDirectories.MyDocuments, "galriNor")
    ''' <summary>
    ''' Starts a trial. NatData.sys receives the encrypted regInstall string, and the setting
    ''' receives the encrypted form of that string followed by "," and today's OADate. Errors while
    ''' creating the folder are swallowed, so WriteAllText can still throw if the folder is
    ''' unavailable.
    ''' </summary>
    Public Function StartCheck() As Boolean
        Dim myCode = regInstall()
        Try
            If Not Directory.Exists(hDir) Then
                Directory.CreateDirectory(hDir)
            End If

        Catch ex As Exception
        End Try

        File.WriteAllText(hDir & "\NatData.sys", EncryptData(myCode.ToString))
        My.Settings.OtherPath = EncryptData(myCode.ToString & "," & Today.ToOADate)
        Return True
    End Function
    ''' <summary>
    ''' Builds the '^'-separated licence fingerprint in the field order tString expects. Base64
    ''' output never contains '^' or ',', so both separators split cleanly. On an exception the
    ''' Boolean False is returned as the string "False".
    ''' </summary>
    Public Function JIPOne() As String
        Try
            Dim hWID As StringBuilder = New StringBuilder
            hWID.Append(InvIP_OFX.EncryptData(GetProcessorId) & "^")
            hWID.Append(InvIP_OFX.EncryptData(GetMotherBoardID) & "^")
            hWID.Append(InvIP_OFX.EncryptData(GetBIOSId()) & "^")
            hWID.Append(InvIP_OFX.EncryptData(GetVolumeSerial("C")) & "^")
            hWID.Append(InvIP_OFX.EncryptData(GetMACAddress))
            JIPOne = hWID.ToString
        Catch ex As Exception
            JIPOne = False
        End Try
    End Function
    ''' <summary>
    ''' Six comma-separated encrypted fields. The first is today's OADate, implicitly converted to
    ''' text, which StartVal reads back as the install date; the rest are the same hardware values
    ''' as in JIPOne.
    ''' </summary>
    Public Function regInstall() As String
        Try
            Dim hWID As StringBuilder = New StringBuilder
            hWID.Append(InvIP_OFX.EncryptData(Today.ToOADate) & ",")
            hWID.Append(InvIP_OFX.EncryptData(GetProcessorId) & ",")
            hWID.Append(InvIP_OFX.EncryptData(GetMotherBoardID) & ",")
            hWID.Append(InvIP_OFX.EncryptData(GetBIOSId()) & ",")
            hWID.Append(InvIP_OFX.EncryptData(GetVolumeSerial("C")) & ",")
            hWID.Append(InvIP_OFX.EncryptData(GetMACAddress))
            regInstall = hWID.ToString
        Catch ex As Exception
            regInstall = False
        End Try
    End Function

    ''' <summary>
    ''' SHA-1 of the UTF-16 key gives 20 bytes. ReDim Preserve then cuts or zero-extends the array
    ''' to the requested length: 24 bytes for the default 192-bit key and 8 bytes for the 64-bit
    ''' block.
    ''' </summary>
    Private Function TruncateHash(ByVal key As String, ByVal length As Integer) As Byte()

        Dim sha1 As New SHA1CryptoServiceProvider

        Dim keyBytes() As Byte = Encoding.Unicode.GetBytes(key)
        Dim hash() As Byte = sha1.ComputeHash(keyBytes)

        ReDim Preserve hash(length - 1)
        Return hash
    End Function
    ''' <summary>
    ''' The module's constructor runs once before any member is used. Deriving the key and IV from
    ''' fixed inputs makes each plaintext always encrypt to the same text, so data written on one
    ''' run decrypts on later runs.
    ''' </summary>
    Sub New()

        Dim Key As String = "ENCRYPTION_KEY_PLACEHOLDER"

        TripleDes.Key = TruncateHash(Key, TripleDes.KeySize \ 8)
        TripleDes.IV = TruncateHash("", TripleDes.BlockSize \ 8)
    End Sub

    ''' <summary>
    ''' Encrypts the UTF-16 bytes of the text with the provider's default CBC mode and PKCS7
    ''' padding, then encodes the result as Base64.
    ''' </summary>
    Public Function EncryptData(ByVal plaintext As String) As String

        ' Convert the plaintext string to a byte array
        Dim plaintextBytes() As Byte = Encoding.Unicode.GetBytes(plaintext)

        ' Create the stream
        Dim ms As New MemoryStream
        ' Create the encoder to write to the stream
        Dim encStream As New CryptoStream(ms, TripleDes.CreateEncryptor(), System.Security.Cryptography.CryptoStreamMode.Write)

        ' Use the crypto stream to write the byte array to the stream
        encStream.Write(plaintextBytes, 0, plaintextBytes.Length)
        ' Writes the padded final block; without it, the memory stream would lack the last 8
        ' bytes.
        encStream.FlushFinalBlock()

        ' Convert the encrypted stream to a printable string
        Return Convert.ToBase64String(ms.ToArray)
    End Function

    ''' <summary>
    ''' Reverses EncryptData. Any failure, such as bad Base64 or bad padding, returns Nothing
    ''' instead of throwing, so callers fail later on Split, CInt or a comparison.
    ''' </summary>
    Public Function DecryptData(ByVal encryptedtext As String) As String
        Try
            ' Convert the encrypted text string to a byte array
            Dim encryptedBytes() As Byte = Convert.FromBase64String(encryptedtext)

            ' Create the stream
            Dim ms As New MemoryStream
            ' Create the decoder to write to the stream
            Dim decStream As New CryptoStream(ms, TripleDes.CreateDecryptor(), System.Security.Cryptography.CryptoStreamMode.Write)

            ' Use the crypto stream to write the byte array to the stream
            decStream.Write(encryptedBytes, 0, encryptedBytes.Length)
            decStream.FlushFinalBlock()

            ' Convert the plaintext stream to a string
            Return Encoding.Unicode.GetString(ms.ToArray)

        Catch ex As Exception
            Return Nothing
        End Try

    End Function
    ''' <summary>
    ''' The ID of the last processor WMI returns wins. The result is empty when there are no
    ''' instances and a fixed marker when the WMI query fails.
    ''' </summary>
    Friend Function GetProcessorId() As String
        Dim strReturn As String = String.Empty

        Try
            Dim MOS As ManagementObjectSearcher = New ManagementObjectSearcher(New SelectQuery("Win32_processor"))

            For Each m As ManagementObject In MOS.Get
                strReturn = m("processorId").ToString
            Next
        Catch ex As Exception
            Return "Un-Known PID"
        End Try

        Return strReturn
    End Function
    Friend Function GetBIOSId() As String
        Dim strReturn As String = String.Empty
        Try
            Dim MOS As ManagementObjectSearcher = New ManagementObjectSearcher(New SelectQuery("Win32_BIOS"))

            For Each m As ManagementObject In MOS.Get
                strReturn = m("SerialNumber").ToString
            Next
        Catch ex As Exception
            Return "Un-Known BID"
        End Try

        ' The generic OEM placeholder is replaced with "Not-Filed".
        Return If(strReturn = "To be filled by O.E.M.", "Not-Filed", strReturn)
    End Function
    ''' <summary>
    ''' Takes the first IP-enabled adapter's MAC address with the colons removed, so
    ''' "00:1A:2B:3C:4D:5E" becomes "001A2B3C4D5E". Once a value is found, later adapters are
    ''' neither checked nor disposed.
    ''' </summary>
    Friend Function GetMACAddress() As String
        Dim strReturn As String = String.Empty

        Try
            Dim objMC As ManagementClass = New ManagementClass("Win32_NetworkAdapterConfiguration")
            Dim objMOC As ManagementObjectCollection = objMC.GetInstances

            For Each objMO As ManagementObject In objMOC
                If strReturn.Equals(String.Empty) Then
                    If CBool(objMO("IPEnabled")) Then
                        strReturn = objMO("MacAddress").ToString
                    End If

                    objMO.Dispose()
                End If

                strReturn = strReturn.Replace(":", String.Empty)
            Next
        Catch ex As Exception
            Return "Un-Known MAddr"
        End Try

        Return If(strReturn = "To be filled by O.E.M.", "Not-Filed", strReturn)
    End Function
    Friend Function GetVolumeSerial(Optional ByVal strDriveLetter As String = "C") As String
        Dim strReturn As String = String.Empty
        Try
            ' The WMI object path takes the form win32_logicaldisk.deviceid="C:".
            Dim disk As ManagementObject = New ManagementObject(String.Format("win32_logicaldisk.deviceid=""{0}:""", strDriveLetter))
            disk.Get()

            strReturn = If(disk("VolumeSerialNumber").ToString = "To be filled by O.E.M.", disk("Model").ToString, disk("VolumeSerialNumber").ToString)
        Catch ex As Exception
            Return "Un-Known VolSer"
        End Try
        Return strReturn
    End Function
    Friend Function GetMotherBoardID() As String
        Dim strReturn As String = String.Empty

        Try
            Dim MOS As ManagementObjectSearcher = New ManagementObjectSearcher(New SelectQuery("Win32_BaseBoard"))

            For Each m As ManagementObject In MOS.Get
                ' The generic board serial text is replaced with the board's model, and the last
                ' board WMI returns wins.
                strReturn = If(m("SerialNumber").ToString = "Base Board Serial Number", m("Model").ToString, m("SerialNumber").ToString)
            Next
        Catch ex As Exception
            Return "Un-Known MID"
        End Try

        Return strReturn
    End Function
End Module

End Namespace
