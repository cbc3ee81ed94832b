Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports Nationwide_OFX_Converter
Imports Nationwide_OFX_Converter.My

''' <summary>
''' These tests convert a CSV without opening Form1, then read the expected OFX values back with
''' regular expressions. They expect the version 102 header after FreshStart; the one exception
''' first ticks RadioButton2 on a started form.
''' </summary>
Public Class ConversionTests

    ''' <summary>
    ''' Checks a CSV, then writes what the check found, on BackgroundWorkers joined as Form1's
    ''' CheckWorker and WriteWorker are; returns the OFX written under "OFX Files".
    ''' </summary>
    Private Function Convert(ByVal csv As String) As String
        Dim csvPath As String = Path.Combine(NewFolder(), "statement.csv")
        File.WriteAllText(csvPath, csv)
        ' The workers are made on the shared UI thread, so each RunWorkerCompleted is posted back
        ' to it. WaitFor pumps that thread's messages; without that pumping the check's completion
        ' would never start the write, and the wait would time out.
        OnUiThread(Sub()
                       Dim checkWorker As New BackgroundWorker, writeWorker As New BackgroundWorker, written As RunWorkerCompletedEventArgs = Nothing
                       AddHandler checkWorker.DoWork, Sub(sender, e) DirectCast(e.Argument, CheckIfNationwide).IsNationwide(sender, e)
                       ' The check's result is passed on unchanged as the writer's Statements, so
                       ' a write can start only after its check has finished.
                       AddHandler checkWorker.RunWorkerCompleted, Sub(sender, e) writeWorker.RunWorkerAsync(New WriteOFX_File With {.Statements = e.Result})
                       AddHandler writeWorker.DoWork, Sub(sender, e) DirectCast(e.Argument, WriteOFX_File).WriteNBS(sender, e)
                       ' The completed arguments are kept rather than a flag, so an exception
                       ' inside WriteNBS shows up as written.Error below and not just as a missing
                       ' file.
                       AddHandler writeWorker.RunWorkerCompleted, Sub(sender, e) written = e
                       checkWorker.RunWorkerAsync(New CheckIfNationwide With {.SourceFile = {csvPath}})
                       Assert.True(WaitFor(Function() written IsNot Nothing))
                       Assert.Null(written.Error)
                   End Sub)
        ' The OFX goes into an "OFX Files" folder beside the CSV, named after the CSV upper-cased
        ' with an .OFX extension. Each call uses a new folder, so output from an earlier call
        ' cannot satisfy this read.
        Return File.ReadAllText(Path.Combine(Path.GetDirectoryName(csvPath), "OFX Files", "STATEMENT.OFX"))
    End Function

    ''' <summary>Every value of a data element, in order.</summary>
    Private Function Values(ByVal ofx As String, ByVal tag As String) As String()
        ' The capture stops at the first "<" or line break, so it reads an open 102 element and a
        ' closed 211 element alike. An element that Element skipped for being empty simply gives
        ' no match.
        Return Regex.Matches(ofx, "<" & tag & ">([^<\r\n]*)").Cast(Of Match).Select(Function(m) m.Groups(1).Value).ToArray
    End Function

    <Fact>
    Public Sub CurrentAccountIsWrittenAsCheckingInOfx102()
        FreshStart(NewFolder())
        Dim ofx As String = Convert(CurrentAccountCsv)

        Assert.StartsWith("OFXHEADER:100", ofx)
        Assert.Contains("VERSION:102", ofx)
        Assert.Equal({"FlexAccount ****12345"}, Values(ofx, "ACCTID"))
        Assert.Equal({"CHECKING"}, Values(ofx, "ACCTTYPE"))
        ' The pound sign and thousands separator are dropped: "£1,234.56" becomes 1234.56.
        Assert.Equal({"1234.56"}, Values(ofx, "BALAMT"))
        Assert.Equal({"20261201"}, Values(ofx, "DTSTART"))
        Assert.Equal({"20261203"}, Values(ofx, "DTEND"))
        ' Each CSV transaction type gets its own TRNTYPE, in row order: Visa purchase to POS,
        ' Direct debit to DIRECTDEBIT, Transfer from to XFER, Bank credit to DIRECTDEP, and the
        ' cash fee to FEE.
        Assert.Equal({"POS", "DIRECTDEBIT", "XFER", "DIRECTDEP", "FEE"}, Values(ofx, "TRNTYPE"))
        Assert.Equal({"20261201", "20261201", "20261202", "20261203", "20261203"}, Values(ofx, "DTPOSTED"))
        ' Paid out becomes a negative amount and Paid in a positive one, each with two decimals.
        Assert.Equal({"-12.34", "-1100.00", "100.00", "2000.00", "-1.50"}, Values(ofx, "TRNAMT"))
        ' FITID is the posting date followed by a three-digit count within that day. The first
        ' day's two rows get 001 and 002, and the next day starts again at 001.
        Assert.Equal({"20261201001", "20261201002", "20261202001", "20261203001", "20261203002"}, Values(ofx, "FITID"))
        ' NAME is DETAILS cut by Form1.Truncate to 32 characters, so the council-tax description
        ' ends at "OF SO".
        Assert.Equal("COUNCIL TAX LONDON BOROUGH OF SO", Values(ofx, "NAME")(1))
        ' MEMO carries the CSV's transaction type, not its description.
        Assert.Equal("Direct debit", Values(ofx, "MEMO")(1))
        ' Version 102 leaves data elements open, so no closing TRNAMT tag may appear.
        Assert.DoesNotContain("</TRNAMT>", ofx)

        ' A statement with no transactions yet: its balance, and the day it is written as its range.
        Dim noRows As String = Convert(String.Join(vbCrLf, CurrentAccountCsv.Split({vbCrLf}, StringSplitOptions.None).Take(5)))
        ' Take(5) keeps the three account lines, the blank line and the column header but no rows.
        ' The balance is still written, and DTEND is compared with Today because no row date
        ' exists.
        Assert.Equal({"1234.56"}, Values(noRows, "BALAMT"))
        Assert.Equal({Format(Today, "yyyyMMdd")}, Values(noRows, "DTEND"))
        Assert.DoesNotContain("<STMTTRN>", noRows)
    End Sub

    <Fact>
    Public Sub SavingsFullStatementIsWrittenAsSavings()
        FreshStart(NewFolder())
        ' The savings layout has a plain "Account:" line, no Balance column and a Details column.
        ' The assertions expect its rows as the generic CREDIT and DEBIT types.
        Dim ofx As String = Convert(String.Join(vbCrLf, "Full Statement", "", "Account: Loyalty Saver 12345", "Account Balance: £2,500.00", "",
                                                "Date,Details,Paid in,Paid out", "05 Nov 2026,Interest,£3.21,", "06 Nov 2026,Transfer to current,,£200.00"))

        Assert.Equal({"Loyalty Saver 12345"}, Values(ofx, "ACCTID"))
        Assert.Equal({"SAVINGS"}, Values(ofx, "ACCTTYPE"))
        Assert.Equal({"2500.00"}, Values(ofx, "BALAMT"))
        Assert.Equal({"CREDIT", "DEBIT"}, Values(ofx, "TRNTYPE"))
        Assert.Equal({"20261105", "20261106"}, Values(ofx, "DTPOSTED"))
        Assert.Equal({"3.21", "-200.00"}, Values(ofx, "TRNAMT"))
        Assert.Equal({"20261105001", "20261106001"}, Values(ofx, "FITID"))
    End Sub

    <Fact>
    Public Sub CreditCardWithAccountNameIsWrittenAsCreditCardStatement()
        FreshStart(NewFolder())
        ' In the credit-card layout, Location goes to MEMO. A row with an empty Location is
        ' expected to carry its Transactions text there instead.
        Dim ofx As String = Convert(String.Join(vbCrLf, """Account Name:"",""Credit Card Account ****4321""", """Account Balance:"",""-£45.10""", "",
                                                """Date"",""Transactions"",""Location"",""Paid out"",""Paid in""",
                                                """10 Dec 2026"",""AMAZON"",""LONDON"",""£20.00"",""""", """11 Dec 2026"",""PAYMENT RECEIVED"","""","""",""£50.00"""))

        Assert.Contains("<CREDITCARDMSGSRSV1>", ofx)
        ' A card statement identifies itself with CCACCTFROM, which has no BANKID or ACCTTYPE, so
        ' no BANKACCTFROM may appear.
        Assert.DoesNotContain("<BANKACCTFROM>", ofx)
        Assert.Equal({"Credit Card Account ****4321"}, Values(ofx, "ACCTID"))
        ' The leading minus survives: "-£45.10" becomes -45.10. Compare the unsigned summary
        ' balance in the next test.
        Assert.Equal({"-45.10"}, Values(ofx, "BALAMT"))
        Assert.Equal({"DEBIT", "CREDIT"}, Values(ofx, "TRNTYPE"))
        Assert.Equal({"-20.00", "50.00"}, Values(ofx, "TRNAMT"))
        Assert.Equal({"20261210001", "20261211001"}, Values(ofx, "FITID"))
        Assert.Equal({"LONDON", "PAYMENT RECEIVED"}, Values(ofx, "MEMO"))
    End Sub

    <Fact>
    Public Sub CreditCardSummaryTakesItsIdFromTheCreditCardBox()
        FreshStart(NewFolder())
        ' The summary layout has no account name, so ACCTID must come from CCDigits, set here as
        ' the credit-card box would set it.
        Settings.CCDigits = "1234"
        Dim ofx As String = Convert(String.Join(vbCrLf, "Card,Statement,Nationwide,Credit,Card,Summary,Account Balance,£45.10", "",
                                                "Date,Transactions,Location,Paid out,Paid in", "12 Dec 2026,CAFE,PARIS,£1.50,"))

        ' The assertion expects five asterisks before the four stored digits.
        Assert.Equal({"*****1234"}, Values(ofx, "ACCTID"))
        Assert.Contains("<CCSTMTRS>", ofx)
        Assert.Equal({"45.10"}, Values(ofx, "BALAMT"))
        Assert.Equal({"DEBIT"}, Values(ofx, "TRNTYPE"))
        Assert.Equal({"-1.50"}, Values(ofx, "TRNAMT"))
    End Sub

    <Fact>
    Public Sub OfxVer211ButtonGivesXml()
        FreshStart(NewFolder())
        ' Ticking RadioButton2 on a started form is what stores OFXVersion as 211. Convert never
        ' touches Form1, so it relies on the setting left behind after the form closes.
        OnUiThread(Sub()
                       Dim main As Form1 = StartProgram()
                       main.RadioButton2.Checked = True
                       main.Close()
                   End Sub)
        Dim ofx As New Xml.XmlDocument
        ' LoadXml succeeding at all shows that the 211 output is well-formed XML, with every
        ' element closed.
        ofx.LoadXml(Convert(CurrentAccountCsv))

        Assert.Equal("OFXHEADER=""200"" VERSION=""211"" SECURITY=""NONE"" OLDFILEUID=""NONE"" NEWFILEUID=""NONE""", ofx.SelectSingleNode("/processing-instruction('OFX')").Value)
        Assert.Equal("CHECKING", ofx.SelectSingleNode("/OFX/BANKMSGSRSV1/STMTTRNRS/STMTRS/BANKACCTFROM/ACCTTYPE").InnerText)
        ' The amounts match the 102 test, so only the syntax changes between versions.
        Assert.Equal({"-12.34", "-1100.00", "100.00", "2000.00", "-1.50"}, ofx.SelectNodes("//STMTTRN/TRNAMT").Cast(Of Xml.XmlNode).Select(Function(n) n.InnerText))
        Assert.Equal("1234.56", ofx.SelectSingleNode("//LEDGERBAL/BALAMT").InnerText)
    End Sub

    <Fact>
    Public Sub NewOfxIsHandedToTheAutoNotifyProgram()
        FreshStart(NewFolder())
        Dim recorded As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "recorded.txt")
        ' Deleting the record first means the wait below can only be met by this conversion.
        File.Delete(recorded)
        Settings.AutoNotify = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "VendorStub.exe")
        ' Run with any argument other than serve or register, VendorStub appends its own name and
        ' arguments to recorded.txt beside itself.
        Convert(CurrentAccountCsv)

        ' The notified program runs as a separate process and may finish after Convert returns, so
        ' its record is polled for.
        Assert.True(WaitFor(Function() File.Exists(recorded)))
        ' The expected line is the program's name followed by the new OFX path as one argument.
        ' The path is rooted at "/" and its last step is joined with a backslash.
        Assert.Matches("^VendorStub.exe /.*/OFX Files\\STATEMENT.OFX$", File.ReadAllText(recorded).Trim)
    End Sub

End Class
