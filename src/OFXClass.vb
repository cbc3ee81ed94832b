Imports System.IO
Imports System.Text

''' <summary>
''' Writes one OFX statement from the details WriteOFX_File.WriteNBS gathers, in the version
''' My.Settings.OFXVersion names: "102" (SGML, data elements left open) or "211" (XML).
''' </summary>
Public Class OFXClass
    ' The CSV holds no sort code, so every bank statement carries this one bank id.
    Private Const BankID As String = "070093"

    Private ofxText As New StringBuilder
    Private closeElements As Boolean

    ''' <summary>
    ''' nDetails: (0) OFX path, (1) CHECKING, SAVINGS or CREDITCARD, (2) account name or id,
    ''' (3) ledger balance, (4) today as yyyyMMdd, (5) first row's date, (6) last row's date (today's without rows),
    ''' (7) the DataTable of rows (DATE, FITID, MEMO, DETAILS, TRNTYPE, AMOUNT).
    ''' </summary>
    Public Sub WriteOFXStart(ByVal nDetails As List(Of Object))
        Dim fileEncoding As Encoding
        closeElements = (My.Settings.OFXVersion = "211")
        If closeElements Then
            ofxText.AppendLine("<?xml version=""1.0"" encoding=""UTF-8"" standalone=""no""?>")
            ofxText.AppendLine("<?OFX OFXHEADER=""200"" VERSION=""211"" SECURITY=""NONE"" OLDFILEUID=""NONE"" NEWFILEUID=""NONE""?>")
            fileEncoding = New UTF8Encoding(False)
        Else
            For Each headerLine As String In {"OFXHEADER:100", "DATA:OFXSGML", "VERSION:102", "SECURITY:NONE", "ENCODING:USASCII", "CHARSET:1252", "COMPRESSION:NONE", "OLDFILEUID:NONE", "NEWFILEUID:NONE", ""}
                ofxText.AppendLine(headerLine)
            Next
            fileEncoding = Encoding.GetEncoding(1252)
        End If

        Dim creditCard As Boolean = (nDetails(1).ToString = "CREDITCARD")
        Dim statementAggregates() As String = If(creditCard, {"CREDITCARDMSGSRSV1", "CCSTMTTRNRS", "CCSTMTRS"}, {"BANKMSGSRSV1", "STMTTRNRS", "STMTRS"})

        OpenTag("OFX")
        OpenTag("SIGNONMSGSRSV1")
        OpenTag("SONRS")
        WriteStatus()
        Element("DTSERVER", nDetails(4))
        Element("LANGUAGE", "ENG")
        CloseTag("SONRS")
        CloseTag("SIGNONMSGSRSV1")

        OpenTag(statementAggregates(0))
        OpenTag(statementAggregates(1))
        Element("TRNUID", "1")
        WriteStatus()
        OpenTag(statementAggregates(2))
        Element("CURDEF", "GBP")
        If creditCard Then
            OpenTag("CCACCTFROM")
            Element("ACCTID", nDetails(2).ToString.Trim)
            CloseTag("CCACCTFROM")
        Else
            OpenTag("BANKACCTFROM")
            Element("BANKID", BankID)
            Element("ACCTID", nDetails(2).ToString.Trim)
            Element("ACCTTYPE", nDetails(1))
            CloseTag("BANKACCTFROM")
        End If

        OpenTag("BANKTRANLIST")
        Element("DTSTART", nDetails(5))
        Element("DTEND", nDetails(6))
        For Each row As DataRow In DirectCast(nDetails(7), DataTable).Rows
            OpenTag("STMTTRN")
            Element("TRNTYPE", row("TRNTYPE"))
            Element("DTPOSTED", row("DATE"))
            Element("TRNAMT", row("AMOUNT"))
            Element("FITID", row("FITID"))
            Element("NAME", Form1.Truncate(row("DETAILS").ToString, 32, False))
            Element("MEMO", row("MEMO"))
            CloseTag("STMTTRN")
        Next
        CloseTag("BANKTRANLIST")

        OpenTag("LEDGERBAL")
        Element("BALAMT", nDetails(3))
        Element("DTASOF", nDetails(4))
        CloseTag("LEDGERBAL")
        For Each aggregate As String In statementAggregates.Reverse
            CloseTag(aggregate)
        Next
        CloseTag("OFX")

        File.WriteAllText(nDetails(0).ToString, ofxText.ToString, fileEncoding)
    End Sub

    Private Sub WriteStatus()
        OpenTag("STATUS")
        Element("CODE", "0")
        Element("SEVERITY", "INFO")
        CloseTag("STATUS")
    End Sub

    Private Sub OpenTag(ByVal tag As String)
        ofxText.AppendLine("<" & tag & ">")
    End Sub

    Private Sub CloseTag(ByVal tag As String)
        ofxText.AppendLine("</" & tag & ">")
    End Sub

    ' OFX allows no empty data element, so one without a value is left out.
    Private Sub Element(ByVal tag As String, ByVal value As Object)
        If String.IsNullOrEmpty(value.ToString.Trim) Then Exit Sub
        ofxText.AppendLine("<" & tag & ">" & value.ToString.Trim & If(closeElements, "</" & tag & ">", ""))
    End Sub
End Class
