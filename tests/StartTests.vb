Imports Nationwide_OFX_Converter

Public Class StartTests

    <Fact>
    Public Sub FreshStartShowsTrialListsFolderAndConvertsNationwideFiles()
        Dim folder As String = NewFolder()
        File.WriteAllText(Path.Combine(folder, "current.csv"), CurrentAccountCsv)
        File.WriteAllText(Path.Combine(folder, "other.csv"), "Name,Amount" & vbCrLf & "Tea,1.00")
        FreshStart(folder)

        OnUiThread(Sub()
                       Dim main As Form1 = StartProgram()
                       Assert.True(WaitFor(Function() If(Status(main, "current.csv"), "").StartsWith("OFX written on ") AndAlso Status(main, "other.csv") = "Not a Natiowide BS file."),
                                   "label3: " & main.Label3.Text & "; link: " & main.LinkLabel1.Text & "; rows: " & main.DataGridView1.RowCount & "; current.csv: " & Status(main, "current.csv") & "; other.csv: " & Status(main, "other.csv"))
                       Assert.Equal("Trial Version. 30 Days remaining.", main.Label3.Text)
                       Assert.StartsWith("Version: 1.0.0.5", main.Label5.Text)
                       main.Close()
                   End Sub)
        Assert.True(File.Exists(Path.Combine(folder, "OFX Files", "CURRENT.OFX")))
    End Sub

End Class
