' Each page method as the page script calls it, on rows of its own in the test database.
<TestFixture> Public Class ChartTests

    ''' <summary>
    ''' Reset empties every table and writes the CURRENCY and HOC (HO1) settings. Request("") then
    ''' gives each test a session with no user signed in, and tests of session-checked methods
    ''' replace it.
    ''' </summary>
    <SetUp> Public Sub SetUp()
        Reset()
        Request("")
    End Sub

    ''' <summary>
    ''' The paramData the page script sends for December 2026; the pairs given replace its values.
    ''' </summary>
    Private Function December(ByVal ParamArray pairs() As String) As Dictionary(Of String, String)
        ' Dates use the dd/MM/yyyy pattern, and the blank filters reach InsuranceBLL as no filter.
        ' Params assigns the pairs in order, so the caller's pairs, concatenated last, overwrite
        ' the defaults: December("fromDate", "01/11/2026") spans 1 November to 31 December. An odd
        ' number of strings makes Params index past the array's end.
        Dim defaults() As String = {"fromDate", "01/12/2026", "toDate", "31/12/2026", "Company", "", "TpaCode", "", "type", "Remittance", "rejtype", "Initial", "module", "", "customer", "", "denial", "", "clinic", "", "amounttype", ""}
        Return Params(defaults.Concat(pairs).ToArray())
    End Function

    ''' <summary>
    ''' Arguments alternate an ISO date and a status code. Only type, date and status are set, so
    ''' these rows pass only because the December defaults leave every code filter blank.
    ''' </summary>
    Private Sub Requests(ByVal requestType As String, ByVal ParamArray dateAndStatus() As String)
        For i As Integer = 0 To dateAndStatus.Length - 1 Step 2
            Exec("INSERT INTO ins_request (req_type, req_date, status) VALUES (@p0, @p1, @p2)", requestType, Date.Parse(dateAndStatus(i)), dateAndStatus(i + 1))
        Next
    End Sub

    ''' <summary>
    ''' R, C, A and T are the statuses that GetReimbursmentRequests flags as REQ, chk, Ack and Ret.
    ''' The 31 December row is counted, so the range includes its last day. The 1 January and 30
    ''' November rows fall outside it, which leaves Return at 0.
    ''' </summary>
    <Test> Public Sub ReimbursmentCountsEachStatusOfTheRangeOnly()
        Requests("REIMB", "2026-12-02", "R", "2026-12-03", "C", "2026-12-31", "A", "2027-01-01", "A", "2026-11-30", "T")

        Dim xml As String = Insurance_InsDashBoard.LoadReimbursment(December())

        Assert.That({SetValue(xml, "Request"), SetValue(xml, "Process"), SetValue(xml, "Acknowledge"), SetValue(xml, "Return")}, [Is].EqualTo({"1", "1", "1", "0"}))
        ' A range with no rows sums to a database null: zero bars.
        xml = Insurance_InsDashBoard.LoadReimbursment(December("fromDate", "01/10/2026", "toDate", "31/10/2026"))
        Assert.That({SetValue(xml, "Request"), SetValue(xml, "Return")}, [Is].EqualTo({"0", "0"}))
    End Sub

    ''' <summary>
    ''' Two N rows, one S and one Y give Pending 2, Sent 1 and Completed 1, read from the INC_CLOSE
    ''' column that GetProcedureRequests returns.
    ''' </summary>
    <Test> Public Sub ProcedureChartCountsPendingSentCompleted()
        Requests("PROC", "2026-12-02", "N", "2026-12-03", "N", "2026-12-04", "S", "2026-12-05", "Y")

        Dim xml As String = Insurance_InsDashBoard.LoadProcedureChart(December())

        Assert.That({SetValue(xml, "Pending"), SetValue(xml, "Sent"), SetValue(xml, "Completed")}, [Is].EqualTo({"2", "1", "1"}))
    End Sub

    ''' <summary>
    ''' No row carries a rejected status, yet the Rejected set must exist with 0, because SetValue
    ''' would give Nothing for a missing set.
    ''' </summary>
    <Test> Public Sub SurgeryChartCountsEachStatus()
        Requests("SURG", "2026-12-02", "P", "2026-12-03", "A", "2026-12-04", "A", "2026-12-05", "Q")

        Dim xml As String = Insurance_InsDashBoard.LoadSurgeryChart(December())

        Assert.That({SetValue(xml, "Pending"), SetValue(xml, "Approved"), SetValue(xml, "Ext.QueryAsked"), SetValue(xml, "Rejected")}, [Is].EqualTo({"1", "2", "1", "0"}))
    End Sub

    ''' <summary>
    ''' Statuses N, A, R, R and W give Pending 1, Approved 1, Rejected 2 and Ext.QuerySubmitted 1,
    ''' read from the PREREQSTATUS column.
    ''' </summary>
    <Test> Public Sub PreapprovalChartCountsEachStatus()
        Requests("PRE", "2026-12-02", "N", "2026-12-03", "A", "2026-12-04", "R", "2026-12-05", "R", "2026-12-06", "W")

        Dim xml As String = Insurance_InsDashBoard.LoadPreapprovalChart(December())

        Assert.That({SetValue(xml, "Pending"), SetValue(xml, "Approved"), SetValue(xml, "Rejected"), SetValue(xml, "Ext.QuerySubmitted")}, [Is].EqualTo({"1", "1", "2", "1"}))
    End Sub

    <Test> Public Sub FilesChartSumsFirstSubmissionFiles()
        Exec("INSERT INTO eclaim_file (file_name, upload_date, net_amt, rec_count, fstatus) VALUES ('F1', '2026-12-02', 100.5, 3, '0'), ('F2', '2026-12-03', 20, 2, '0'), ('F3', '2026-12-04', 50, 1, '1'), ('F4', '2026-11-04', 10, 0, '0')")

        Dim xml As String = Insurance_InsDashBoard.LoadFilesChart(December())

        ' Only fstatus '0' files count, so F3 drops out, and F4 lies in November. That gives 100.5
        ' + 20 = 120.50 and 3 + 2 = 5 claims. The Amount set's name starts with a space and must
        ' be matched as written.
        Assert.That({SetValue(xml, "No Of Files"), SetValue(xml, " Amount"), SetValue(xml, "No Of Claims")}, [Is].EqualTo({"2", "120.50", "5"}))
        ' A file with no claims: the chart is still closed.
        xml = Insurance_InsDashBoard.LoadFilesChart(December("fromDate", "01/11/2026", "toDate", "30/11/2026"))
        Assert.That(SetValue(xml, "No Of Files"), [Is].EqualTo("1"))
    End Sub

    <Test> Public Sub RejectedChartJudgesEachBillAcrossItsLines()
        ' B1 fully paid, B2 fully rejected, B3 partially paid.
        Exec("INSERT INTO bill_line (bill_no, line_no, bill_date, rej, copay) VALUES ('B1', 1, '2026-12-02', 0, 0), ('B1', 2, '2026-12-02', 0, 0), ('B2', 1, '2026-12-03', 100, 0), ('B3', 1, '2026-12-04', 50, 10), ('B3', 2, '2026-12-04', 0, 0)")

        Dim xml As String = Insurance_InsDashBoard.LoadRejectedChart(December())

        ' Total Bills is 3 for five bill lines, so the chart counts bills by BILLNO rather than by
        ' row.
        Assert.That({SetValue(xml, "Total Bills"), SetValue(xml, "Fully paid"), SetValue(xml, "Fully rejected"), SetValue(xml, "partially paid")}, [Is].EqualTo({"3", "1", "1", "1"}))
    End Sub

    <Test> Public Sub SubmissionChartCountsHeldClaimsOfEachKind()
        Exec("INSERT INTO held_claim (claim_no, claim_date, resubmission) VALUES ('C1', '2026-12-02', false), ('C2', '2026-12-02', true), ('C3', '2026-12-03', true)")

        ' C1 is held from submission (resubmission false) and C2 and C3 from resubmission, read
        ' through GetSubmissionEclaim and GetReSubmissionEclaim.
        Dim xml As String = Insurance_InsDashBoard.LoadSubmissionRsbmissionChart(December())

        Assert.That({SetValue(xml, "Submission Hold Bills"), SetValue(xml, "Resubmission Hold Bills")}, [Is].EqualTo({"1", "2"}))
    End Sub

    <Test> Public Sub ReSubmissionBillsChartSumsBillsAndAmount()
        Exec("INSERT INTO eclaim_file (file_name, upload_date, net_amt, rec_count, fstatus) VALUES ('F1', '2026-12-02', 100.5, 3, '0'), ('F2', '2026-12-03', 200, 2, '1')")

        Dim xml As String = Insurance_InsDashBoard.LoadReSubmissionBillsChart(December())

        ' Both files count whatever their fstatus: bills 3 + 2 = 5 and amount 100.5 + 200 =
        ' 300.50, shown with two decimals.
        Assert.That({SetValue(xml, "Total Bills"), SetValue(xml, "Submitted Amount")}, [Is].EqualTo({"5", "300.50"}))
    End Sub

    <Test> Public Sub ResubFilesChartSumsResubmissionFiles()
        Exec("INSERT INTO eclaim_file (file_name, upload_date, net_amt, rec_count, fstatus) VALUES ('F1', '2026-12-02', 100.5, 3, '0'), ('F2', '2026-12-03', 200, 2, '1'), ('F3', '2026-12-04', 50, 1, '1')")

        Dim xml As String = Insurance_InsDashBoard.LoadResubFilesChart(December())

        ' Only fstatus '1' files, F2 and F3, count here: 200 + 50 = 250.00 and 2 + 1 = 3 claims,
        ' the complement of the first-submission chart.
        Assert.That({SetValue(xml, "Total Files"), SetValue(xml, "ReSubmitted Amount"), SetValue(xml, "No Of Claims")}, [Is].EqualTo({"2", "250.00", "3"}))
    End Sub

    <Test> Public Sub EMRRejectionChartSumsTheDoctorsRemittanceDenials()
        ' The doctor comes from the DoCode query-string value, since paramData names none. No user
        ' is signed in to this context.
        Request("DoCode=DR1")
        Exec("INSERT INTO rejection (rej_date, source, rej_stage, denial_code, rejected_amt, doctor_code) VALUES ('2026-12-02', 'REM', 'I', 'D2', 50, 'DR1'), ('2026-12-03', 'REM', 'F', 'D2', 30, 'DR1'), ('2026-12-03', 'REM', 'I', 'D1', 20, 'DR2'), ('2026-12-03', 'BIL', 'F', 'D3', 10, 'DR1')")

        Dim xml As String = Insurance_InsDashBoard.LoadEMRRejectionDetailsChart(December())

        ' D2 sums both stages for DR1 and REM: 50 + 30 = 80.00. D1 belongs to DR2 and D3 to source
        ' BIL, so their sets are absent and SetValue gives Nothing.
        Assert.That({SetValue(xml, "D2"), SetValue(xml, "D1"), SetValue(xml, "D3"), SetValue(xml, "Total")}, [Is].EqualTo({"80.00", Nothing, Nothing, "80.00"}))
    End Sub

    <Test> Public Sub RejectionTrendChartGivesTheMonthlyShareAndAverage()
        Exec("INSERT INTO rejection (rej_date, source, rej_stage, claim_amt, rejected_amt) VALUES ('2026-11-02', 'REM', 'I', 100, 20), ('2026-12-02', 'REM', 'I', 200, 50), ('2026-12-03', 'REM', 'F', 100, 100)")

        Dim xml As String = Insurance_InsDashBoard.LoadRejectionTrendDetailsChart(December("fromDate", "01/11/2026"))

        ' Only Initial-stage rows count (rejtype Initial): November 20 / 100 = 20% and December 50
        ' / 200 = 25%. The final-stage 100 / 100 row is left out, and Avg is (20 + 25) / 2 = 22.5.
        Assert.That({SetValue(xml, "Nov"), SetValue(xml, "Dec"), SetValue(xml, "Avg")}, [Is].EqualTo({"20", "25", "22.5"}))
    End Sub

    <Test> Public Sub NonRecoverableClaimsAreTheFinalRejectionsPerMonth()
        Exec("INSERT INTO rejection (rej_date, source, rej_stage, rejected_amt) VALUES ('2026-11-02', 'REM', 'F', 30), ('2026-12-02', 'REM', 'F', 45), ('2026-12-03', 'REM', 'I', 10)")

        Dim table As String = Insurance_InsDashBoard.LoadNonRecoverableClaimSummery(December("fromDate", "01/11/2026"))("Table")

        ' Only final-stage rows count: November 30 and December 45, with the initial-stage 10
        ' dropped. The last cell holds their total, 75.
        StringAssert.Contains("<th align='right'><p >Nov 2026</p></th><th align='right'><p >Dec 2026</p></th>", table)
        StringAssert.Contains("<p >30.00</p></td><td align='right' data-month='Dec 2026'><p >45.00</p></td><td align='right'><p >75</p>", table)
    End Sub

    <Test> Public Sub ExpiryDoctorListsRegistrationsEndingWithinEightDays()
        ' LoadExpiryDoctor checks the session, so a user is signed in.
        Request("", "admin")
        Exec("INSERT INTO doctor (doc_code, doc_name, exp_date) VALUES ('D1', 'DR ALPHA', @p0), ('D2', 'DR BETA', @p1), ('D3', 'DR GAMMA', @p2)", Date.Today.AddDays(3), Date.Today.AddDays(8), Date.Today.AddDays(30))

        Dim table As String = Insurance_InsDashBoard.LoadExpiryDoctor()("Table")

        ' The doctors expiring in 3 and 8 days are listed, numbered in date order, with names
        ' shown in title case. The one at 30 days is outside the window.
        StringAssert.Contains("<p style='height:25px;'>1</p></td><td align='left'><p style='height:25px;'>Dr Alpha</p>", table)
        StringAssert.Contains("<p style='height:25px;'>2</p></td><td align='left'><p style='height:25px;'>Dr Beta</p>", table)
        StringAssert.DoesNotContain("Gamma", table)
    End Sub

    <Test> Public Sub ExpiryHospitalListsThisHospitalsLicencesEndingWithinSevenDays()
        Request("", "admin")
        ' Values go in the hospital table's column order, and @p0 is used twice. HO1 is both the
        ' session's HO code and the HOC setting. LIC-D expires on the same day as LIC-A, so only
        ' the hospital code can leave it out.
        Exec("INSERT INTO hospital VALUES ('HO1', 'HOSP ONE', 'LIC-A', @p0), ('HO1', 'HOSP ONE', 'LIC-B', @p1), ('HO1', 'HOSP ONE', 'LIC-C', @p2), ('HO2', 'HOSP TWO', 'LIC-D', @p0)", Date.Today.AddDays(1), Date.Today.AddDays(6), Date.Today.AddDays(30))

        Dim table As String = Insurance_InsDashBoard.LoadExpiryHospital()("Table")

        StringAssert.Contains("<p style='height:25px;'>Hosp One</p></td><td align='left'><p style='height:25px;'>Lic-A</p>", table)
        StringAssert.Contains("Lic-B", table)
        StringAssert.DoesNotContain("Lic-C", table)
        StringAssert.DoesNotContain("Two", table)
    End Sub

End Class
