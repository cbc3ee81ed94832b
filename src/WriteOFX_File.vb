Imports System
Imports System.Data
Imports System.Text
Imports Microsoft.VisualBasic.FileIO
Imports System.Security.Permissions
Imports System.Xml
Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.IO
Imports System.Management

<PermissionSet(SecurityAction.Demand, Name:="FullTrust")>
Public Class WriteOFX_File

    ''' <summary>
    ''' For Each over a Stack enumerates from the most recently pushed entry down, so statements are
    ''' converted in reverse order of being added. In each entry, index 0 is the CSV path and index
    ''' 2 the account type; indexes 1 and 3 are passed through to the OFX writer unchanged.
    ''' </summary>
    Public Statements As New Stack(Of List(Of String))
    ''' <summary>
    ''' cXML drops these five characters outright instead of escaping them, so text such as "A &amp;
    ''' B" becomes "A  B".
    ''' </summary>
    Private Shared ReadOnly Entities As New List(Of String)(New String() {"""", "&", "'", "<", ">"})
    ''' <summary>
    ''' Carries one progress message to the worker's ProgressChanged handler: gResult is a code of
    ''' "UP", "EX" or "DO", a comma, then the CSV file name.
    ''' </summary>
    Public Class WriteState
        Public gResult As String
        Public wDetails As New List(Of Object)
    End Class

    ''' <summary>
    ''' For each statement it reports "UP", parses the CSV into a transaction table, then either
    ''' reports "EX" when the OFX already exists or writes it through OFXClass and reports "DO".
    ''' </summary>
    Public Sub WriteNBS(ByVal worker As System.ComponentModel.BackgroundWorker, ByVal e As System.ComponentModel.DoWorkEventArgs)
        worker.WorkerReportsProgress = True

        For Each x As List(Of String) In Statements
            Dim gstate As New WriteState
            ' The last path segment is the file name, e.g. "C:\data\jan.csv" gives "UP,jan.csv".
            gstate.gResult = "UP," & x(0).Split(Path.DirectorySeparatorChar).Last
            worker.ReportProgress(0, gstate)
            ' The later report gets a state of its own: ReportProgress hands this one on asynchronously.
            gstate = New WriteState
            Dim tTable As DataTable = NewTransactionTable()
            Dim nRow As DataRow = Nothing
            Dim fields() As String = Nothing
            Dim fList As New Dictionary(Of String, Integer)
            Dim rList As New Dictionary(Of Integer, Integer)

            Using rFile As New TextFieldParser(x(0))
                rFile.HasFieldsEnclosedInQuotes = True
                rFile.Delimiters = New String() {","}


                ' The account type chooses fList, which maps each logical field to a CSV column
                ' index. The per-row loop below applies these fields in the order they were added.
                Select Case x(2)
                    Case "CHECKING"
                        ' For checking accounts, lines are read until the header row, identifying
                        ' the layout from its titles. If no header starting with "Date" is found,
                        ' the reader reaches the end and the table stays empty.
                        While rFile.EndOfData = False
                            fields = rFile.ReadFields
                            If fields(0).Trim.Replace("""", String.Empty) = "Date" Then

                                Dim checkCard() As String = New String() {"Date", "Transactions", "Location", "Paid out", "Paid in"}

                                Dim checkCard2() As String = New String() {"Date", "Transaction type", "Description", "Paid out", "Paid in", "Balance"}
                                ' Intersect counts distinct shared titles, so all five card titles
                                ' must be present. x(2) is changed in the shared entry, so the OFX
                                ' is later written as a credit card statement.
                                If fields.Intersect(checkCard).Count = 5 Then
                                    x(2) = "CREDITCARD"
                                    ' MEMO comes before the amounts so that sXFER is already set
                                    ' when TRNTYPE is chosen.
                                    fList = New Dictionary(Of String, Integer) From {{"Date", 0}, {"Details", 1}, {"MEMO", 2}, {"Amount (Credit)", 4}, {"Amount (Debit)", 3}}
                                ElseIf fields.Intersect(checkCard2).Count = 6 Then
                                    fList = New Dictionary(Of String, Integer) From {{"Date", 0}, {"MEMO", 1}, {"Details", 2}, {"Amount (Debit)", 3}, {"Amount (Credit)", 4}}
                                Else
                                    ' This layout has no MEMO column, so sXFER stays empty and
                                    ' every row is typed CREDIT or DEBIT.
                                    fList = New Dictionary(Of String, Integer) From {{"Date", 0}, {"Details", 1}, {"Amount (Debit)", 2}, {"Amount (Credit)", 3}}
                                End If
                                Exit While
                            End If

                        End While
                    Case "SAVINGS"
                        ' Savings and credit card files get no header scan; their header rows are
                        ' skipped by the date test below. When both amount columns hold values,
                        ' the debit, handled last, overwrites the credit.
                        fList = New Dictionary(Of String, Integer) From {{"Date", 0}, {"Details", 1}, {"Amount (Credit)", 2}, {"Amount (Debit)", 3}}
                    Case "CREDITCARD"
                        fList = New Dictionary(Of String, Integer) From {{"Date", 0}, {"Details", 1}, {"MEMO", 2}, {"Amount (Credit)", 4}, {"Amount (Debit)", 3}}
                End Select

                While rFile.EndOfData = False
                    Dim sXFER As String = String.Empty
                    fields = rFile.ReadFields
                    ' Skips header, blank and footer lines: only rows whose first column parses as
                    ' a date become transactions.
                    If (fields(0) = "") Or Not IsDate(fields(0)) Then
                        Continue While
                    Else
                        nRow = tTable.NewRow
                    End If

                    For Each item As KeyValuePair(Of String, Integer) In fList
                        Select Case item.Key
                            Case "Date"
                                ' CDate reads the date using the current culture.
                                Dim tDate As String = Format(CDate(fields(item.Value)), "yyyyMMdd")
                                nRow("DATE") = tDate

                                ' FITID is the date plus a three-digit counter per date, e.g. the
                                ' third row on one day gets yyyyMMdd & "003". rList is new for
                                ' each statement, so the counters restart for every file.
                                Dim iFitid As Integer = 0
                                If rList.ContainsKey(tDate) Then
                                    rList.TryGetValue(tDate, iFitid)
                                    rList(tDate) = iFitid + 1
                                    nRow("FITID") = tDate & (iFitid + 1).ToString("D3")
                                Else
                                    rList.Add(tDate, 1)
                                    nRow("FITID") = tDate & (1).ToString("D3")
                                End If
                            Case "Details"
                                nRow("DETAILS") = cXML(fields(item.Value))
                                ' A new row's MEMO is DBNull, which ToString turns into "", so
                                ' Details fills MEMO unless a MEMO column has already set it.
                                If String.IsNullOrEmpty(nRow("MEMO").ToString.Trim) Then
                                    nRow("MEMO") = cXML(fields(item.Value).Trim)
                                End If
                            Case "MEMO"
                                If Not String.IsNullOrEmpty(fields(item.Value).Trim) Then
                                    nRow("MEMO") = cXML(fields(item.Value).Trim)
                                End If
                                ' Select Case True takes the first prefix that matches, so "visa
                                ' cash" must stay above "visa" to be typed ATM rather than POS.
                                Select Case True
                                    Case cXML(fields(item.Value).ToLower.Trim).StartsWith("transfer")
                                        sXFER = "XFER"
                                    Case cXML(fields(item.Value).ToLower.Trim).StartsWith("direct debit")
                                        sXFER = "DIRECTDEBIT"
                                    Case cXML(fields(item.Value).ToLower.Trim).StartsWith("bank credit")
                                        sXFER = "DIRECTDEP"
                                    Case cXML(fields(item.Value).ToLower.Trim).StartsWith("interest")
                                        sXFER = "INT"
                                    Case cXML(fields(item.Value).ToLower.Trim).StartsWith("cash machine wdl")
                                        sXFER = "ATM"
                                    Case cXML(fields(item.Value).ToLower.Trim).StartsWith("visa cash")
                                        sXFER = "ATM"
                                    Case cXML(fields(item.Value).ToLower.Trim).StartsWith("visa")
                                        sXFER = "POS"
                                    ' Unlike the tests above, this one is case-sensitive and runs
                                    ' on the text without lowercasing.
                                    Case fields(item.Value).Trim.Contains("fee")
                                        sXFER = "FEE"
                                    Case {"Non-UK commission fee", "Non-UK cash wdl fee"}.Contains(fields(item.Value).Trim)
                                        sXFER = "FEE"
                                    Case cXML(fields(item.Value).ToLower.Trim).Equals("cheque")
                                        sXFER = "CHECK"
                                End Select
                            Case "Amount (Credit)"
                                Try
                                    ' StripOutCharType returns Nothing for a blank column, which
                                    ' VB treats as equal to "". Continue For then moves on to the
                                    ' next field without touching the row.
                                    Dim tVal As String = StripOutCharType(fields(item.Value))
                                    If tVal = "" Then Continue For
                                    nRow("TRNTYPE") = If(String.IsNullOrEmpty(sXFER), "CREDIT", sXFER)
                                    ' The amount is re-emitted with two decimals and no grouping,
                                    ' e.g. "£1,234.5" becomes "1234.5" and then "1234.50". If
                                    ' parsing throws, the Catch leaves AMOUNT as it was.
                                    tVal = FormatNumber(Decimal.Parse(tVal), 2, TriState.False, TriState.False, TriState.False)
                                    nRow("AMOUNT") = tVal
                                Catch ex As Exception
                                End Try
                            Case "Amount (Debit)"
                                Try
                                    Dim tVal As String = StripOutCharType(fields(item.Value))
                                    If tVal = "" Then Continue For
                                    nRow("TRNTYPE") = If(String.IsNullOrEmpty(sXFER), "DEBIT", sXFER)
                                    tVal = FormatNumber(Decimal.Parse(tVal), 2, TriState.False, TriState.False, TriState.False)
                                    ' Debits are stored as negative amounts by prefixing a minus
                                    ' sign.
                                    nRow("AMOUNT") = "-" & tVal
                                Catch ex As Exception

                                End Try
                        End Select
                    Next

                    ' When no amount column produced a value, the row becomes a zero DEBIT. The
                    ' column is text, so the zero is stored as "0".
                    If IsDBNull(nRow("AMOUNT")) Then
                        nRow("AMOUNT") = 0.00
                        nRow("TRNTYPE") = "DEBIT"
                    End If

                    tTable.Rows.Add(nRow)
                End While

            End Using

            ' Swapping the file name for "OFX Files" gives a folder beside the CSV.
            Dim dirString As String = x(0).Replace(x(0).Split(Path.DirectorySeparatorChar).Last(), "OFX Files")
            If Not Directory.Exists(dirString) Then
                Directory.CreateDirectory(dirString)
            End If

            ' The output name is the upper-cased CSV name with the extension swapped, e.g.
            ' "jan.csv" becomes "OFX Files\JAN.OFX".
            Dim fName As String = x(0).Replace(x(0).Split(Path.DirectorySeparatorChar).Last(), "OFX Files\") & x(0).ToUpper.Split(Path.DirectorySeparatorChar).Last.Replace(".CSV", ".OFX")
            ' An existing OFX is not overwritten; the statement is only reported as "EX".
            If File.Exists(fName) Then
                gstate.gResult = "EX," & x(0).Split(Path.DirectorySeparatorChar).Last
                worker.ReportProgress(0, gstate)
            Else
                ' WriteOFXStart reads this list by position: path, account type, x(1), x(3),
                ' today, start date, end date, then the table.
                Dim nDetails As New List(Of Object)
                nDetails.Add(fName)
                nDetails.Add(x(2))
                nDetails.Add(x(1))
                nDetails.Add(x(3))
                nDetails.Add(Format(Date.Today, "yyyyMMdd"))
                ' A statement with no rows yet spans the day it is written.
                nDetails.Add(If(tTable.Rows.Count > 0, tTable.Rows(0).Item(0).ToString, nDetails(4)))
                nDetails.Add(If(tTable.Rows.Count > 0, tTable.Rows(tTable.Rows.Count - 1).Item(0).ToString, nDetails(4)))
                nDetails.Add(tTable)

                Dim ofx As New OFXClass
                ofx.WriteOFXStart(nDetails)
                ' Auto Notify: hand the new OFX to the program that opens .ofx files.
                If Not String.IsNullOrEmpty(My.Settings.AutoNotify.Trim) Then Process.Start(My.Settings.AutoNotify, ControlChars.Quote & fName & ControlChars.Quote)
                GC.WaitForPendingFinalizers()
                gstate.gResult = "DO," & x(0).Split(Path.DirectorySeparatorChar).Last
                worker.ReportProgress(0, gstate)
            End If

        Next
        GC.Collect()


    End Sub

    ''' <summary>
    ''' Keeps only characters that are valid in XML 1.0 and are punctuation, digits, whitespace or
    ''' letters. Symbols such as "$", "£" and "+" are removed, e.g. "£12 + tip" becomes "12  tip".
    ''' Surrogate halves fall outside the tested ranges, so characters beyond the basic plane are
    ''' dropped.
    ''' </summary>
    Public Function cXML(ByVal Content As String) As String
        Dim contentString As New System.Text.StringBuilder()

        If Content.Trim Is Nothing OrElse Content = String.Empty Then
            Return String.Empty
        End If

        For Each c As Char In Content
            If Not Entities.Contains(c) Then
                If (c = CType(vbTab, Char)) OrElse (c = CType(vbLf, Char)) OrElse (c = CType(vbCr, Char)) OrElse
                        ((c >= " "c) AndAlso (AscW(c) <= &HD7FF)) OrElse
                        ((AscW(c) >= &HE000) AndAlso (AscW(c) <= &HFFFD)) OrElse
                        ((AscW(c) >= &H10000) AndAlso (AscW(c) <= &H10FFFF)) Then
                    If Char.IsPunctuation(c) Or Char.IsNumber(c) Or Char.IsWhiteSpace(c) Or Char.IsLetterOrDigit(c) Then
                        contentString.Append(c)
                    End If
                End If
            End If
        Next
        Return contentString.ToString()
    End Function

    ''' <summary>
    ''' Keeps digits and the allowed characters, but NeverAllow is tested first. Because "$,£"
    ''' contains a comma, commas are removed even though AllowedChar lists one. For example,
    ''' "£1,234.50" returns "1234.50" and "-12.00" is kept as is. Matching uses vbTextCompare.
    ''' </summary>
    Function StripOutCharType(CheckStr As String, Optional KillNumbers As Boolean = False, Optional AllowedChar As String = ",,.,-", Optional NeverAllow As String = "$,£") As String
        Dim CharPos As Long
        Dim Letter As String
        Dim Result As String
        Dim vbChar As Long

        Result = Nothing
        For CharPos = 1 To Len(CheckStr)
            Letter = Mid(CheckStr, CharPos, 1)
            vbChar = Asc(Letter)
            If InStr(1, NeverAllow, Letter, vbTextCompare) > 0 Then
            ElseIf Not (InStr(1, AllowedChar, Letter, vbTextCompare) <= 0) Then
                Result = Result & Letter
            ElseIf (vbChar >= 48) And (vbChar <= 57) Then
                Result = Result & Letter
            End If
        Next
        StripOutCharType = Result
    End Function

    ''' <summary>
    ''' All six columns are left untyped, so they hold strings; WriteNBS fills them by name, and the
    ''' end dates are read by index.
    ''' </summary>
    Public Function NewTransactionTable() As DataTable
        Dim tTable As New DataTable
        Dim fDate As New DataColumn
        fDate.ColumnName = "DATE"
        Dim fFitId As New DataColumn
        fFitId.ColumnName = "FITID"
        Dim fMemo As New DataColumn
        fMemo.ColumnName = "MEMO"
        Dim fDetails As New DataColumn
        fDetails.ColumnName = "DETAILS"
        Dim fTrnType As New DataColumn
        fTrnType.ColumnName = "TRNTYPE"
        Dim fAmount As New DataColumn
        fAmount.ColumnName = "AMOUNT"
        tTable.Columns.AddRange({fDate, fFitId, fMemo, fDetails, fTrnType, fAmount})
        Return tTable
    End Function
End Class
