' GenFunction as the page methods use it: date checks, the error log and the session check.
<TestFixture> Public Class GenFunctionTests

    ''' <summary>
    ''' Only the tables are reset here. Each test sets up its own request, or none.
    ''' </summary>
    <SetUp> Public Sub SetUp()
        Reset()
    End Sub

    <Test> Public Sub FromDateAfterToDateGivesNoChartAndOneLogLine()
        Dim folder As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, ConfigurationManager.AppSettings("LogFolder"))
        ' The log folder is emptied first so that Single finds just the file this call writes and
        ' the line count covers only this call. The bill rows make sure the empty chart comes from
        ' the date check, not from missing data.
        If Directory.Exists(folder) Then Directory.Delete(folder, True)
        Exec("INSERT INTO bill_line (bill_no, line_no, bill_date) VALUES ('B1', 1, '2026-12-02'), ('B2', 1, '2026-12-03')")
        Request("")

        Dim xml As String = Insurance_InsDashBoard.LoadRejectedChart(Params("fromDate", "31/12/2026", "toDate", "01/12/2026"))

        Assert.That(xml, [Is].Empty)
        Dim lines() As String = File.ReadAllLines(Directory.GetFiles(folder).Single())
        Assert.That(lines.Length, [Is].EqualTo(1))
        StringAssert.Contains("From Date cannot be greater than To Date", lines(0))
    End Sub

    <Test> Public Sub ConvertToDateRefusesAnotherPattern()
        ' TryParseExact fails on the ISO text, so the ByRef date keeps its earlier value.
        Dim result As Date = #1/1/2000#
        Assert.That(New GenFunction().ConvertToDate("2026-12-01", result, "dd/MM/yyyy"), [Is].False)
        Assert.That(result, [Is].EqualTo(#1/1/2000#))
        Assert.That(New GenFunction().ConvertToDate("01/12/2026", result, "dd/MM/yyyy"), [Is].True)
        Assert.That(result, [Is].EqualTo(#12/1/2026#))
    End Sub

    <Test> Public Sub PageMethodsThatCheckTheSessionRefuseWithoutUser()
        ' Assert.Throws needs exactly Exception, the type CheckSession throws with its
        ' expired-session message. The doctor row rules out an empty list as the reason for the
        ' refusal.
        Exec("INSERT INTO doctor (doc_code, doc_name, exp_date) VALUES ('D1', 'Dr A', @p0)", Date.Today)
        Request("")

        Dim refused = Assert.Throws(Of Exception)(Sub() Insurance_InsDashBoard.LoadExpiryDoctor())

        StringAssert.Contains("expired", refused.Message)
    End Sub

End Class
