' Scans a list of account statement CSV files on a BackgroundWorker, recognising three header
' layouts and extracting each file's account identifier, account type and balance. IsNationwide
' walks SourceFile, which must be assigned first, and reads each .csv file line by line. It
' reports each outcome through ReportProgress as a CheckNWState that carries a status code and a
' string array. Recognised statements are also pushed onto the Statements stack, which is cleared
' at the start of each run and returned as the worker's result. WorkerUser holds a file name, ID
' and status together.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports Microsoft.VisualBasic.FileIO
Imports System.Security.Permissions

Public Class WorkerUser
    Public fileName, fileStatus As String
    Public fileID As Integer

    Public Sub New(ByVal fName As String, ByVal fID As Integer, ByVal fStatus As String)
        fileName = fName
        fileID = fID
        fileStatus = fStatus
    End Sub
End Class

<PermissionSetAttribute(SecurityAction.Demand, Name:="FullTrust")> _
Public Class CheckIfNationwide
    ''' <summary>
    ''' Paths to check, each expected to be a string; IsNationwide iterates it directly, so it must
    ''' be set before the worker starts.
    ''' </summary>
    Public SourceFile As System.Array
    ''' <summary>
    ''' One entry per recognised file; the lists are pushed by reference, so entries added after a
    ''' push still appear in the stacked list.
    ''' </summary>
    Public Statements As New Stack(Of List(Of String))

    Public Sub IsNationwide(ByVal worker As BackgroundWorker, ByVal e As System.ComponentModel.DoWorkEventArgs)
        ' ReportProgress throws InvalidOperationException unless progress reporting is enabled, so
        ' it is switched on before any file is read.
        worker.WorkerReportsProgress = True

        Statements.Clear()

        For Each _file As String In SourceFile
            ' One state per file: ReportProgress hands it on asynchronously.
            Dim state As New CheckNWState
            Dim sFound As Boolean = False
            ' Files without a .csv extension, in any letter case, are skipped and produce no
            ' progress report.
            If _file.ToLower.EndsWith(".csv") Then
                Dim ofxTransactions As New List(Of String)

                Dim currentLine As String = Nothing

                Try
                    Using MyReader As New FileIO.TextFieldParser(_file)
                        MyReader.TextFieldType = FieldType.Delimited
                        MyReader.SetDelimiters(",")
                        MyReader.HasFieldsEnclosedInQuotes = True

                        While Not MyReader.EndOfData
                            currentLine = MyReader.ReadLine
                            ' Blank lines are skipped, so the format tests below apply to the
                            ' first non-blank line.
                            If currentLine = "" Then

                            Else
                                Try
                                    ' First format: the text before the first colon contains
                                    ' "account name", or the line starts with "FlexAccount". For a
                                    ' line such as Account Name:,"X" the second comma field, with
                                    ' its quotes removed, gives X.
                                    If Split(currentLine, ":").First.ToLower.Contains("account name") OrElse currentLine.StartsWith("FlexAccount") Then
                                        ofxTransactions.Add(_file)
                                        ofxTransactions.Add(currentLine.Split(",")(1).Replace(ControlChars.Quote, String.Empty))

                                        If currentLine.ToLower.Contains("credit card account") Then
                                            ofxTransactions.Add("CREDITCARD")
                                        Else
                                            ofxTransactions.Add("CHECKING")
                                        End If

                                        Do
                                            currentLine = MyReader.ReadLine
                                        Loop Until (Not String.IsNullOrEmpty(currentLine.Trim) AndAlso Split(currentLine, ":").First.ToLower.Contains("account balance"))
                                        ofxTransactions.Add(Form1.StripOutCharType(currentLine.Split(":")(1), False, ",,.,-", "$,£"))
                                        Statements.Push(ofxTransactions)

                                        state.aResult = ofxTransactions.ToArray
                                        state.iResult = "OK"
                                        worker.ReportProgress(0, state)

                                        sFound = True

                                        Exit While
                                    End If
                                Catch ex As Exception
                                End Try

                                Try
                                    ' Second format: an eight-field line whose seventh field is
                                    ' "Account Balance". Field 6 is read before the count check,
                                    ' so a line with fewer than seven fields throws and the empty
                                    ' Catch moves on to the third format.
                                    If currentLine.Split(",")(6) = "Account Balance" AndAlso currentLine.Split(",").Count = 8 Then
                                        ofxTransactions.Add(_file)
                                        ' The account identifier comes from the CCDigits setting.
                                        ' When that setting is empty, the masked value "*****9999"
                                        ' is used.
                                        ofxTransactions.Add(If(My.Settings.CCDigits <> "", "*****" + My.Settings.CCDigits, "*****9999"))
                                        ofxTransactions.Add("CREDITCARD")
                                        ofxTransactions.Add(Form1.StripOutCharType(currentLine.Split(",").Last, False, ",,.,-", "$,£"))
                                        Statements.Push(ofxTransactions)

                                        state.aResult = ofxTransactions.ToArray
                                        state.iResult = "OK"
                                        worker.ReportProgress(0, state)

                                        sFound = True

                                        Exit While
                                    End If
                                Catch ex As Exception
                                End Try

                                Try
                                    ' Third format: a line reading "Full Statement". Trim(" ")
                                    ' removes only spaces, not tabs or quotes.
                                    If currentLine.Trim(" ") = "Full Statement" Then
                                        While Not MyReader.EndOfData
                                            Dim secondLine As String = MyReader.ReadLine

                                            If secondLine = "" Then

                                            ElseIf secondLine.Split(":").First.Contains("Account") Then
                                                ' The key is the text before the first colon,
                                                ' trimmed and without quotes. Other keys that
                                                ' contain "Account" fall to Case Else and are
                                                ' ignored.
                                                Select Case secondLine.Split(":")(0).Trim.Replace(ControlChars.Quote, String.Empty)
                                                    Case "Account"
                                                        ofxTransactions.Add(_file)
                                                        ofxTransactions.Add(secondLine.Split(":").Last)
                                                        ofxTransactions.Add("SAVINGS")
                                                    Case "Account Balance"
                                                        ' The list is pushed before its balance is added.
                                                        ' Because the stack holds the same list object, the
                                                        ' stacked entry still gets the balance.
                                                        Statements.Push(ofxTransactions)

                                                        ofxTransactions.Add(Form1.StripOutCharType(secondLine.Split(":").Last, False, ",,.,-", "$,£"))

                                                        state.aResult = ofxTransactions.ToArray
                                                        state.iResult = "OK"
                                                        worker.ReportProgress(0, state)

                                                        sFound = True

                                                        ' This leaves only the inner loop; the sFound check
                                                        ' below it leaves the outer loop.
                                                        Exit While
                                                    Case Else
                                                End Select
                                            End If
                                        End While
                                        ' Without an Account Balance line, the file is reported "ER" below.
                                        If sFound Then Exit While
                                    End If
                                Catch ex As Exception
                                End Try

                                ' Only the first non-blank line is tested against the three
                                ' formats. If none matches, or its balance line is missing, the
                                ' file is reported as "ER" with just its path.
                                If sFound = False Then
                                    ' A first-format attempt that failed partway may already have
                                    ' added entries, so the list is emptied before the path is
                                    ' reported.
                                    ofxTransactions.Clear()
                                    ofxTransactions.Add(_file)

                                    state.aResult = ofxTransactions.ToArray
                                    state.iResult = "ER"
                                    worker.ReportProgress(0, state)

                                    Exit While
                                End If
                            End If

                        End While
                    End Using

                Catch ex As Exception
                    ' In the Catch, the Err object reflects the caught exception. Error number 57
                    ' is reported as "ER1"; any other error reports its description as the status.
                    If Err.Number = "57" Then
                        ofxTransactions.Add(_file)

                        state.aResult = ofxTransactions.ToArray
                        state.iResult = "ER1"
                        worker.ReportProgress(0, state)
                    Else
                        ofxTransactions.Add(_file)

                        state.aResult = ofxTransactions.ToArray
                        state.iResult = Err.Description
                        worker.ReportProgress(0, state)
                    End If
                End Try
            End If
        Next

        ' Only files reported "OK" are on the stack, and the most recently pushed file comes off
        ' first.
        e.Result = Statements
    End Sub

    Public Class CheckNWState
        ''' <summary>
        ''' Status: "OK", "ER", "ER1", or an error description.
        ''' </summary>
        Public iResult As String
        ''' <summary>
        ''' For "OK", this holds path, account identifier, account type and balance; otherwise it
        ''' holds the path alone.
        ''' </summary>
        Public aResult As System.Array
    End Class
End Class
