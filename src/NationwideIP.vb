Imports System.ComponentModel
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.Windows.Forms

Public Class NationwideIP
    ''' <summary>
    ''' The per-user folder under Documents that holds NatLicense.lic and NatData.sys; InvIP_OFX
    ''' keeps its own copy of the same path, so the two must stay equal.
    ''' </summary>
    Private hDir = Path.Combine(My.Computer.FileSystem.SpecialDirectories.MyDocuments, "galriNor")
    Public stRegs As Boolean
    ''' <summary>
    ''' Runs the licence and trial check on a BackgroundWorker and reports the outcome once through
    ''' ReportProgress(0, ValState). ValResult is "True" for an accepted licence and "False" for a
    ''' rejected licence or an expired or unreadable trial. It stays Nothing while a trial is
    ''' running, and then RegResult holds the days used. The Boolean values become strings because
    ''' ValResult is a String.
    ''' </summary>
    Public Sub StartVal(ByVal worker As BackgroundWorker, ByVal e As DoWorkEventArgs)
        Dim hState As ValState = New ValState
        worker.WorkerReportsProgress = True
        Dim DirInfo As New IO.DirectoryInfo(hDir)
        Dim CrTime As Date = DirInfo.CreationTime.Date
        Dim hDateObtained As Double = CrTime.ToOADate
        If Not Directory.Exists(hDir) Then Directory.CreateDirectory(hDir)
        ' Files left in the shared CommonApplicationData folder are moved into the per-user
        ' folder. A file is copied only if the per-user folder lacks it, and the shared copy is
        ' deleted either way, so an existing per-user file always wins.
        Dim comFold = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "galriNor")
        If File.Exists(Path.Combine(comFold, "NatLicense.lic")) Then
            If Not File.Exists(Path.Combine(hDir, "NatLicense.lic")) Then File.Copy(Path.Combine(comFold, "NatLicense.lic"), Path.Combine(hDir, "NatLicense.lic"))
            File.Delete(Path.Combine(comFold, "NatLicense.lic"))
        End If
        If File.Exists(Path.Combine(comFold, "NatData.sys")) Then
            If Not File.Exists(Path.Combine(hDir, "NatData.sys")) Then File.Copy(Path.Combine(comFold, "NatData.sys"), Path.Combine(hDir, "NatData.sys"))
            File.Delete(Path.Combine(comFold, "NatData.sys"))
        End If
        If File.Exists(hDir & "\NatLicense.lic") Then
            If RetSpring(File.ReadAllText(hDir & "\NatLicense.lic")) = True Then

                ' After a licence is accepted, the trial data is still kept in step: the setting
                ' is filled from NatData.sys when it is empty, or StartCheck creates the data when
                ' the file is missing.
                If File.Exists(hDir & "\NatData.sys") Then
                    If String.IsNullOrEmpty(My.Settings.OtherPath.ToString) Then
                        My.Settings.OtherPath = File.ReadAllText(hDir & "\NatData.sys")
                    End If
                Else
                    NationwideSpace.InvIP_OFX.StartCheck()
                End If
                hState.ValResult = True
                worker.ReportProgress(0, hState)
            Else
                hState.ValResult = False
                worker.ReportProgress(0, hState)
            End If
        Else
            ' With no licence and an empty setting, the trial state can come only from
            ' NatData.sys, and every outcome of this block exits.
            If My.Settings.OtherPath = String.Empty Then
                If File.Exists(hDir & "\NatData.sys") Then
                    CrTime = File.GetCreationTime(hDir & "\NatData.sys")
                    hDateObtained = CrTime.ToOADate
                    Dim hDec1
                    Try
                        ' DecryptData returns Nothing on failure, so Split throws a
                        ' NullReferenceException, and this Catch turns it into a "False" report.
                        hDec1 = NationwideSpace.InvIP_OFX.DecryptData(File.ReadAllText(hDir & "\NatData.sys")).Split(","c)
                    Catch ex As Exception
                        hState.ValResult = False
                        worker.ReportProgress(0, hState)
                        Exit Sub
                    End Try
                    ' The trial is measured by two clocks, the file's creation time and the
                    ' install date stored inside it, and either one passing 31 days ends it.
                    If Today.ToOADate - hDateObtained > 31 Then
                        hState.ValResult = False
                        worker.ReportProgress(0, hState)
                        Exit Sub
                    End If
                    ' The first field is itself encrypted; it holds the OADate that regInstall
                    ' wrote. If it decrypts to 45000 and today is 45040, the 40 days exceed 31.
                    If Today.ToOADate - CInt(NationwideSpace.InvIP_OFX.DecryptData(hDec1(0))) > 31 Then
                        hState.ValResult = False
                        worker.ReportProgress(0, hState)
                        Exit Sub
                    End If
                    ' The file's ciphertext is copied into the setting, so later runs take the
                    ' setting path below.
                    My.Settings.OtherPath = File.ReadAllText(hDir & "\NatData.sys")
                    hState.ValResult = Nothing
                    ' The larger of the two elapsed-day counts is reported; a file age of 10 and a
                    ' stored-date age of 12 give 12.
                    hState.RegResult = If(Today.ToOADate - hDateObtained > Today.ToOADate - CInt(NationwideSpace.InvIP_OFX.DecryptData(hDec1(0))), Today.ToOADate - hDateObtained, Today.ToOADate - CInt(NationwideSpace.InvIP_OFX.DecryptData(hDec1(0))))
                    worker.ReportProgress(0, hState)
                Else
                    ' With neither the file nor the setting present, this is treated as a first
                    ' run: StartCheck writes both and zero days are reported.
                    NationwideSpace.InvIP_OFX.StartCheck()
                    hState.ValResult = Nothing
                    hState.RegResult = "0"
                    worker.ReportProgress(0, hState)
                End If
                Exit Sub
            End If
            Dim hDecData
            Try
                ' The setting decrypts to a comma list whose first field is the encrypted install
                ' OADate. This holds whether StartCheck wrote it or it was copied from the file.
                hDecData = NationwideSpace.InvIP_OFX.DecryptData(My.Settings.OtherPath).Split(","c)
            Catch ex As Exception
                hState.ValResult = False
                worker.ReportProgress(0, hState)
                Exit Sub
            End Try
            If Today.ToOADate - CDbl(NationwideSpace.InvIP_OFX.DecryptData(hDecData(0))) > 31 Then
                hState.ValResult = False
                worker.ReportProgress(0, hState)
                Exit Sub
            End If
            If File.Exists(hDir & "\NatData.sys") Then
                CrTime = File.GetCreationTime(hDir & "\NatData.sys")
                hDateObtained = CrTime.ToOADate
                ' Unlike the decryption above, this one has no Try, so an unreadable file throws
                ' out of StartVal instead of reporting "False".
                Dim hDec1 As String() = NationwideSpace.InvIP_OFX.DecryptData(File.ReadAllText(hDir & "\NatData.sys")).Split(","c)
                Dim hD1 As Double = Today.ToOADate
                Dim hD2 As Double = Today.ToOADate
                Dim hDtr As Double = CInt(NationwideSpace.InvIP_OFX.DecryptData(hDec1(0)))
                If Today.ToOADate - hDateObtained > 31 Then
                    hState.ValResult = False
                    worker.ReportProgress(0, hState)
                    Exit Sub
                End If
                If Today.ToOADate - CInt(NationwideSpace.InvIP_OFX.DecryptData(hDec1(0))) > 31 Then
                    hState.ValResult = False
                    worker.ReportProgress(0, hState)
                    Exit Sub
                End If
                hState.ValResult = Nothing
                hState.RegResult = If(Today.ToOADate - hDateObtained > Today.ToOADate - CInt(NationwideSpace.InvIP_OFX.DecryptData(hDec1(0))), Today.ToOADate - hDateObtained, Today.ToOADate - CInt(NationwideSpace.InvIP_OFX.DecryptData(hDec1(0))))
                worker.ReportProgress(0, hState)
            Else
                ' If the file is missing, it is rebuilt from the setting. Its creation time then
                ' restarts today, so only the stored date limits the trial.
                File.WriteAllText(hDir & "\NatData.sys", My.Settings.OtherPath)
                hState.ValResult = Nothing
                hState.RegResult = Today.ToOADate - CDbl(NationwideSpace.InvIP_OFX.DecryptData(hDecData(0)))
                worker.ReportProgress(0, hState)
                Exit Sub
            End If

        End If
    End Sub
    ''' <summary>
    ''' The payload passed as the UserState of ReportProgress; StartVal fills only ValResult and
    ''' RegResult.
    ''' </summary>
    Public Class ValState
        Public ValResult As String
        Public RegResult As String
        Public dCount As Integer
    End Class
    ''' <summary>
    ''' Counts how many of the five encrypted hardware fields in a '^'-separated string match this
    ''' machine. The fields are in JIPOne's order: processor, board, BIOS, C: volume, MAC. sLic's
    ''' default "X" means fLic is scanned. Indexes past 4 are ignored, and a string with fewer
    ''' fields can score only those present. For example, if the processor and BIOS match but the
    ''' board has changed, the result is 2.
    ''' </summary>
    Private Function tString(ByVal fLic As String, Optional ByVal sLic As String = "X") As Integer
        Dim tScan As String = Nothing
        If sLic = "X" Then
            tScan = fLic
        Else
            tScan = sLic
        End If
        Dim bTool() As String = tScan.Split("^"c)
        Dim cCount As Integer = 0
        For i = 0 To bTool.Count - 1
            Select Case i
                Case 4
                    If NationwideSpace.InvIP_OFX.DecryptData(bTool(4).ToString) = NationwideSpace.InvIP_OFX.GetMACAddress().ToString Then
                        cCount += 1
                    End If
                Case 0
                    If NationwideSpace.InvIP_OFX.DecryptData(bTool(0).ToString) = NationwideSpace.InvIP_OFX.GetProcessorId.ToString Then
                        cCount += 1
                    End If
                Case 1
                    If NationwideSpace.InvIP_OFX.DecryptData(bTool(1).ToString) = NationwideSpace.InvIP_OFX.GetMotherBoardID.ToString Then
                        cCount += 1
                    End If
                Case 2
                    If NationwideSpace.InvIP_OFX.DecryptData(bTool(2).ToString) = NationwideSpace.InvIP_OFX.GetBIOSId.ToString Then
                        cCount += 1
                    End If
                Case 3
                    If NationwideSpace.InvIP_OFX.DecryptData(bTool(3).ToString) = NationwideSpace.InvIP_OFX.GetVolumeSerial("C").ToString Then
                        cCount += 1
                    End If
                Case Else

            End Select
        Next
        Return cCount
    End Function

    ''' <summary>
    ''' The expected licence is NewIP keyed by the assembly name over the board, processor and BIOS
    ''' IDs plus the application title. An exact trimmed match passes. Otherwise the licence file on
    ''' disk is re-scored with tString. At least 2 matching fields cause the file to be overwritten
    ''' with the current expected value, so the next run passes on an exact match.
    ''' </summary>
    Public Function RetSpring(ByVal fLic As String, Optional ByVal sLic As String = "X") As Boolean
        Dim hAssName = My.Application.Info.AssemblyName.ToString
        Dim hVal = NationwideSpace.InvIP_OFX.GetMotherBoardID.ToString & NationwideSpace.InvIP_OFX.GetProcessorId.ToString & NationwideSpace.InvIP_OFX.GetBIOSId.ToString
        Dim hResult = NewIP(hAssName, hVal & My.Application.Info.Title.ToString)
        If hResult.ToString.Trim = fLic.Trim Then
            RetSpring = True
        Else
            If tString(File.ReadAllText(hDir & "\NatLicense.lic")) >= 2 Then
                File.WriteAllText(hDir & "\NatLicense.lic", NewIP(hAssName, hVal & My.Application.Info.Title.ToString))
                RetSpring = True
            Else
                RetSpring = False
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns the HMAC-MD5 as 32 lowercase hex characters. ASCII encoding turns any non-ASCII
    ''' character into '?' before hashing.
    ''' </summary>
    Public Function NewIP(Key As Object, Value As Object)
        ' Convert the key and the value to byte arrays.
        Dim myKey As Byte() = (New System.Text.ASCIIEncoding).GetBytes(Key)
        Dim myValue As Byte() = (New System.Text.ASCIIEncoding).GetBytes(Value)

        ' Compute the HMAC with MD5 as the hash function.
        Dim ReturnVal = New HMACMD5(myKey).ComputeHash(myValue)

        NewIP = ""

        ' Place the HMAC-MD5 hash in the return string.
        For i As Integer = 0 To ReturnVal.Length - 1
            ' PadLeft keeps two digits per byte; a byte of 10 gives "a", which is padded to "0a".
            NewIP = NewIP & ReturnVal(i).ToString("x").PadLeft(2, "0"c)
        Next
    End Function

End Class
