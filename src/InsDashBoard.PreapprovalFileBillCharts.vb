' Builds chart XML strings for a dashboard page through three shared web methods, each taking a
' dictionary with "fromDate" and "toDate" text in dd/MM/yyyy form. Each method defaults a blank
' date to today and rejects a range whose start is after its end. It then loads rows for the range
' from InsuranceBLL and turns counts or sums over those rows into a graph element with one set
' element per bar. The methods share no state and need no call order. Any failure inside a method
' is logged through GenFunction.AddToLogFile, and the method returns whatever XML it had built up
' to that point.
Imports System.Data
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Cylaza.Sysatro.CAS.Domain
Imports System.Web
Imports System.Web.Services
Partial Class Insurance_InsDashBoard
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Returns one bar per pre-approval status (Pending, Sent, Approved, Rejected, two internal
    ''' query states and three external query states), each counting the PREREQSTATUS rows with that
    ''' code in the requested range.
    ''' </summary>
    <WebMethod()>
    Public Shared Function LoadPreapprovalChart(ByVal paramData As Dictionary(Of String, String)) As String

        Dim dtPR As DataTable
        Dim fromDate, toDate As DateTime
        Dim objGenFunction As New GenFunction
        Dim objInsBLL As New Cylaza.Sysatro.CAS.Domain.InsuranceBLL
        dtPR = New DataTable
        Dim sb As New Text.StringBuilder()
        Dim FromDateStr As String = ""
        ' Item throws when the key is absent, and this line runs before the Try, so a missing
        ' "fromDate" or "toDate" key is not logged and the exception reaches the web method
        ' caller.
        FromDateStr = paramData.Item("fromDate")
        Dim ToDateStr As String = ""
        ToDateStr = paramData.Item("toDate")
        Try
            Dim pendingRows() As DataRow
            Dim SentRows() As DataRow
            Dim RejectedRows() As DataRow
            Dim AppoRows() As DataRow
            Dim InterQueryAskRows() As DataRow
            Dim InterQueryRows() As DataRow
            Dim ExterQueryAskRows() As DataRow
            Dim ExterQueryRows() As DataRow
            Dim ExterQuerySubmiRows() As DataRow
            ' An empty string means "today", so a request with both dates blank charts only the
            ' current day.
            If FromDateStr = "" Then
                FromDateStr = Format(DateTime.Now, "dd/MM/yyyy")
            End If
            If ToDateStr = "" Then
                ToDateStr = Format(DateTime.Now, "dd/MM/yyyy")
            End If
            ' Both texts are parsed with the same dd/MM/yyyy pattern that the defaults above are
            ' formatted with, so a defaulted value always round-trips.
            objGenFunction.ConvertToDate(FromDateStr, fromDate, "dd/MM/yyyy")
            objGenFunction.ConvertToDate(ToDateStr, toDate, "dd/MM/yyyy")
            ' This is thrown before anything is appended to sb, so the catch logs it and the
            ' method returns an empty string rather than a graph.
            If (fromDate > toDate) Then
                Throw New Exception("From Date cannot be greater than To Date")
            End If
            ' "PALL" and an empty string are passed through unchanged; the status split is done
            ' locally with the Select filters below rather than by separate fetches.
            dtPR = objInsBLL.GetInsurancePreRequestList(fromDate, toDate, "PALL", "")

            If dtPR.Rows.Count > 0 Then
                ' The x-axis caption shows the range with an abbreviated month name (dd/MMM/yyyy),
                ' unlike the numeric input format.
                sb.Append("<graph   xAxisName='From " & Format(fromDate, "dd/MMM/yyyy") & " To " & Format(toDate, "dd/MMM/yyyy") & "' yAxisName='Count' labelDisplay='wrap' plotSpacePercent='35' baseFontSize='9' >")

                'Pending ,Sent , Rejected , Approved , Internal Query Ask ,Internal Query Replied ,External Query Asked ,External Query Replied ,External Query Submitted 
                pendingRows = dtPR.Select("PREREQSTATUS='N'")
                ' Each status block follows the same pattern: DataTable.Select with an equality
                ' filter on the one-letter PREREQSTATUS code, and the length of the returned array
                ' becomes the bar value.
                If Not IsNothing(pendingRows) Then
                    ' Only a bar with at least one row carries a link attribute, so a zero-height
                    ' bar has no click target. The other bars repeat this split.
                    If pendingRows.Count > 0 Then
                        sb.Append("<set color='008ee4' name='Pending'    value='" & pendingRows.Count() & "' toolText='Pending' showName='0'   link='j-LoadingPreaproval-pendingPrDashBoard'  />")
                    Else
                        sb.Append("<set color='008ee4' name='Pending'  value='" & pendingRows.Count() & "' toolText='Pending' showName='0'   />")
                    End If
                End If
                SentRows = dtPR.Select("PREREQSTATUS='S'")
                If Not IsNothing(SentRows) Then

                    If SentRows.Count > 0 Then
                        sb.Append("<set color='FFD700' name='Sent'    value='" & SentRows.Count() & "' toolText='Sent' showName='0' rotateNames='0' link='j-LoadingPreaproval2-sentPrDashBoard' />")
                    Else
                        sb.Append("<set color='FFD700' name='Sent'   value='" & SentRows.Count() & "' toolText='Sent' showName='0'  formatNumberScale='0' rotatelabels='1' showvalues='0' />")
                    End If
                End If

                AppoRows = dtPR.Select("PREREQSTATUS='A'")
                If Not IsNothing(AppoRows) Then
                    If AppoRows.Count > 0 Then
                        sb.Append("<set color='CD524D' name='Approved'    value='" & AppoRows.Count() & "' toolText='Approved' showName='0' link='j-LoadingPreaproval3-approvedPrDashBoard' />")
                    Else
                        sb.Append("<set color='CD524D' name='Approved'    value='" & AppoRows.Count() & "' toolText='Approved'  showName='0' />")
                    End If
                End If
                RejectedRows = dtPR.Select("PREREQSTATUS='R'")
                If Not IsNothing(RejectedRows) Then
                    If RejectedRows.Count > 0 Then
                        sb.Append("<set color='FFA500' name='Rejected'    value='" & RejectedRows.Count() & "' toolText='Rejected' showName='0' link='j-LoadingPreaproval4-rejectedPrDashBoard' />")
                    Else
                        sb.Append("<set color='FFA500' name='Rejected'    value='" & RejectedRows.Count() & "' toolText='Rejected'  showName='0' />")
                    End If
                End If

                ' The remaining codes map, by the tooltips written with them, as I = Internal
                ' Query Asked, E = Internal Query Replied, Q = External Query Asked, D = External
                ' Query Replied and W = External Query Submitted.
                InterQueryAskRows = dtPR.Select("PREREQSTATUS='I'")
                If Not IsNothing(InterQueryAskRows) Then

                    If InterQueryAskRows.Count > 0 Then
                        sb.Append("<set color='#BEF781' name='Int.QueryAsked'   value='" & InterQueryAskRows.Count() & "' toolText='Internal Query Asked' showName='0'  link='j-LoadingPreaproval5-InterQueryAskPrDashBoard'/>")
                    Else
                        sb.Append("<set color='#BEF781' name='Int.QueryAsked'    value='" & InterQueryAskRows.Count() & "'  toolText='Internal Query Asked' showName='0' />")
                    End If

                End If
                InterQueryRows = dtPR.Select("PREREQSTATUS='E'")
                If Not IsNothing(InterQueryRows) Then
                    If InterQueryRows.Count > 0 Then
                        sb.Append("<set color='33CC33' name='Int.QueryReplied'   value='" & InterQueryRows.Count() & "' toolText='Internal Query Replied' showName='0' link='j-LoadingPreaproval6-InterQueryRepPrDashBoard' />")
                    Else
                        sb.Append("<set color='33CC33' name='Int.QueryReplied'  value='" & InterQueryRows.Count() & "'  toolText='Internal Query Replied' showName='0' />")
                    End If
                End If
                ExterQueryAskRows = dtPR.Select("PREREQSTATUS='Q'")
                If Not IsNothing(ExterQueryAskRows) Then

                    If ExterQueryAskRows.Count > 0 Then
                        sb.Append("<set color='990033' name='Ext.QueryAsked'   value='" & ExterQueryAskRows.Count() & "' toolText='External Query Asked' showName='0' link='j-LoadingPreaproval7-ExterQueryAskPrDashBoard' />")
                    Else
                        sb.Append("<set color='990033' name='Ext.QueryAsked'   value='" & ExterQueryAskRows.Count() & "'  toolText='External Query Asked' showName='0' />")
                    End If
                End If
                ExterQueryRows = dtPR.Select("PREREQSTATUS='D'")
                If Not IsNothing(ExterQueryRows) Then
                    If ExterQueryRows.Count > 0 Then
                        sb.Append("<set color='FF4500' name='Ext.QueryReplied'   value='" & ExterQueryRows.Count() & "' toolText='External Query Replied' showName='0' link='j-LoadingPreaproval8-ExterQueryRepPrDashBoard' />")
                    Else
                        sb.Append("<set color='FF4500' name='Ext.QueryReplied' value='" & ExterQueryRows.Count() & "'  toolText='External Query Replied' showName='0' />")
                    End If
                End If
                ExterQuerySubmiRows = dtPR.Select("PREREQSTATUS='W'")
                If Not IsNothing(ExterQuerySubmiRows) Then

                    If ExterQuerySubmiRows.Count > 0 Then
                        sb.Append("<set color='CCCCCC' name='Ext.QuerySubmitted'   value='" & ExterQuerySubmiRows.Count() & "' toolText='External Query Submitted' showName='0' link='j-LoadingPreaproval9-ExterQuerySubmittedPrDashBoard' />")
                    Else

                        sb.Append("<set color='CCCCCC' name='Ext.QuerySubmitted' value='" & ExterQuerySubmiRows.Count() & "'  toolText='External Query Submitted' showName='0' />")
                    End If
                End If
                sb.Append("</graph>")
            Else
                ' With no rows for the range, the chart still gets the same axis caption plus a
                ' single zero-valued "No Data" bar, so the client always receives a well-formed
                ' graph.
                sb.Append("<graph   xAxisName='From " & Format(fromDate, "dd/MMM/yyyy") & " To " & Format(toDate, "dd/MMM/yyyy") & "' yAxisName='Count' labelDisplay='wrap' plotSpacePercent='35' baseFontSize='9' >")
                sb.Append("<set  value='0'  toolText='No Data' showName='No Data' />")
                sb.Append("</graph>")
            End If
        Catch ex As Exception
            ' The log entry records the method name, the exception message and the raw request
            ' URL, and execution then falls through to return the partial sb contents.
            objGenFunction.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Returns three bars for uploaded claim files in the range: the number of files, the total
    ''' NETAMT and the total REC_COUNT. Each is computed only over rows whose FSTATUS is not '1'.
    ''' </summary>
    <WebMethod()>
    Public Shared Function LoadFilesChart(ByVal paramData As Dictionary(Of String, String)) As String
        Dim dtPR As DataTable
        Dim fromDate, toDate As DateTime
        Dim objGenFunction As New GenFunction
        Dim objInsBLL As New Cylaza.Sysatro.CAS.Domain.InsuranceBLL
        dtPR = New DataTable
        Dim sb As New Text.StringBuilder()
        Dim FromDateStr As String = ""
        FromDateStr = paramData.Item("fromDate")

        Dim ToDateStr As String = ""
        ToDateStr = paramData.Item("toDate")
        Try

            If FromDateStr = "" Then
                FromDateStr = Format(DateTime.Now, "dd/MM/yyyy")
            End If
            If ToDateStr = "" Then
                ToDateStr = Format(DateTime.Now, "dd/MM/yyyy")
            End If
            objGenFunction.ConvertToDate(FromDateStr, fromDate, "dd/MM/yyyy")
            objGenFunction.ConvertToDate(ToDateStr, toDate, "dd/MM/yyyy")
            If (fromDate > toDate) Then
                Throw New Exception("From Date cannot be greater than To Date")
            End If
            ' The returned table is expected to carry FIleName, NETAMT, REC_COUNT and FSTATUS
            ' columns, because the Compute expressions below reference them by name.
            dtPR = objInsBLL.GetUploadedFilesEcliam(fromDate, toDate)

            ' The opening tag is written before the row check, so both the data branch and the
            ' empty branch below close the same element.
            sb.Append("<graph xAxisName='From " & Format(fromDate, "dd/MMM/yyyy") & " To " & Format(toDate, "dd/MMM/yyyy") & "' yAxisName='Count' maxLabelHeight='50'>")
            If dtPR.Rows.Count > 0 Then
                Dim amt, iCnt, ibillamn As Object
                ' Count over a column counts matching rows where that column is not null. For
                ' example, with three files whose FSTATUS values are '0', '1' and '2', the result
                ' is 2.
                iCnt = dtPR.Compute("Count(FIleName)", "FSTATUS<>'1'")
                If iCnt > 0 Then
                    sb.Append("<set color='008ee4' name='No Of Files'  value='" & iCnt & "' toolText='No Of Files' showName='0'  link='j-LoadingFilesNotAttData-FilesData'  />")
                Else
                    sb.Append("<set color='008ee4' name='No Of Files'  value='" & iCnt & "' toolText='No Of Files' showName='0'/>")
                End If

                ' The non-null NETAMT count is checked first because Sum over no values yields
                ' DBNull instead of a number. When nothing matches, the Amount bar shows that zero
                ' count instead.
                amt = dtPR.Compute("count(NETAMT)", "FSTATUS<>'1'")
                If amt > 0 Then
                    ' Continuing the example with NETAMT values of 100, 50 and 200, the file with
                    ' FSTATUS '1' is excluded, so the Amount bar is 300. When the sum is not
                    ' positive, no Amount bar is written at all.
                    ibillamn = dtPR.Compute("Sum(NETAMT)", "FSTATUS<>'1'")
                    If ibillamn > 0 Then
                        sb.Append("<set color='FF4500' name=' Amount'  value='" & ibillamn & "' toolText=' Amount' showName='0' link='j-LoadingFilesNotAttData-FilesData' />")
                    End If
                Else
                    sb.Append("<set color='FF4500' name=' Amount'  value='" & amt & "' toolText=' Amount' showName='0'  />")
                End If

                Dim BillCounttNow, countNowBill As Object
                ' REC_COUNT follows the same guard-then-Sum pattern as NETAMT, giving the total
                ' number of claims across the counted files.
                BillCounttNow = dtPR.Compute("count(REC_COUNT)", "FSTATUS<>'1'")
                If BillCounttNow > 0 Then
                    countNowBill = dtPR.Compute("SUM(REC_COUNT)", "FSTATUS<>'1'")
                    If countNowBill > 0 Then
                        sb.Append("<set color='990033' name='No Of Claims'  value='" & countNowBill & "' toolText='No Of Claims' showName='0' link='j-LoadingFilesDataResub-Files' />")
                    End If
                    sb.Append("</graph>")
                Else
                    sb.Append("<set color='990033' name='No Of Claims'  value='" & BillCounttNow & "' toolText='No Of Claims' showName='0' />")
                    sb.Append("</graph>")
                End If
            Else
                ' With no uploaded files in the range, all three bars are written with value 0 and
                ' no links.
                sb.Append("<set color='008ee4' name='No Of Files'  value='0' toolText='Not ReSub' showName='0'/>")
                sb.Append("<set color='FFA500' name=' Amount'  value='0' toolText='ReSub' showName='0'  />")
                sb.Append("<set color='990033' name='No Of Claims'  value='0' toolText='No Of Claims' showName='0'  />")
                sb.Append("</graph>")
            End If
        Catch ex As Exception
            objGenFunction.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Classifies every distinct bill in the range from its summary lines. It then charts the total
    ''' number of bills next to how many are fully paid, fully rejected and partially paid.
    ''' </summary>
    <WebMethod()>
    Public Shared Function LoadRejectedChart(ByVal paramData As Dictionary(Of String, String)) As String
        Dim dtFiles, FinalRejB, dtNewApp, dtAmt, dtRej As DataTable
        Dim fromDate, toDate As DateTime
        Dim objGenFunction As New GenFunction
        Dim objInsBLL As New Cylaza.Sysatro.CAS.Domain.InsuranceBLL
        dtFiles = New DataTable
        dtNewApp = New DataTable
        dtAmt = New DataTable
        dtRej = New DataTable
        Dim sb As New Text.StringBuilder()
        Dim FromDateStr As String = ""
        FromDateStr = paramData.Item("fromDate")
        Dim ToDateStr As String = ""
        ToDateStr = paramData.Item("toDate")
        FinalRejB = New DataTable
        ' Holds one row per distinct bill, pairing the bill number with its computed status text.
        ' The Select filters further down count these rows by exact status string.
        FinalRejB.Columns.Add("billno")
        FinalRejB.Columns.Add("status")
        Try

            If FromDateStr = "" Then
                FromDateStr = Format(DateTime.Now, "dd/MM/yyyy")
            End If
            If ToDateStr = "" Then
                ToDateStr = Format(DateTime.Now, "dd/MM/yyyy")
            End If
            objGenFunction.ConvertToDate(FromDateStr, fromDate, "dd/MM/yyyy")
            objGenFunction.ConvertToDate(ToDateStr, toDate, "dd/MM/yyyy")

            If (fromDate > toDate) Then
                Throw New Exception("From Date cannot be greater than To Date")
            End If
            ' This table may hold several rows per BILLNO; each bill is judged across all of its
            ' rows.
            dtNewApp = objInsBLL.GetEClaimBIllSummary(fromDate, toDate, "", "")
            Dim dvBillSummary As DataView = dtNewApp.DefaultView
            ' ToTable with distinct set to True keeps one row per BILLNO value, and the lambda
            ' takes the first column of each row. The result is an array of unique bill numbers in
            ' order of first appearance.
            Dim drData As Object() = dvBillSummary.ToTable(True, "BILLNO").Rows.OfType(Of DataRow).Select(Function(l) l(0)).ToArray()

            Dim oper As String = ""
            Dim iRejcount As Integer = 0
            Dim iALLRejCount As Integer = 0
            Dim billRowCount As Integer
            Dim rwok As DataRow

            ' Each iteration rebuilds dtAmt from scratch for a single bill, so counts never carry
            ' over between bills.
            For i As Integer = 0 To drData.Length - 1
                ' Every value in drData came from dtNewApp, so this filter matches at least one
                ' row and CopyToDataTable always has input to copy.
                dtAmt = dtNewApp.Select("BILLNO=" & "'" & Replace(drData(i), "'", "''") & "'").CopyToDataTable

                'avoid nulls
                If Not dtAmt Is Nothing Then
                    If (dtAmt.Rows.Count > 0) Then

                        ' Both classification tests compare counts against this bill's number of rows.
                        billRowCount = dtAmt.Rows.Count
                        ' Both counters are reset per bill, because the If blocks below only
                        ' assign them when at least one row matches.
                        iRejcount = 0
                        iALLRejCount = 0
                        ' iRejcount ends up as the number of this bill's rows with REJ equal to 0,
                        ' or stays 0 when there are none.
                        If dtAmt.Select("REJ=0").Count() > 0 Then
                            dtRej = dtAmt.Select(
                                "REJ=0").CopyToDataTable()
                            iRejcount = dtRej.Rows.Count

                        End If
                        ' iALLRejCount likewise counts this bill's rows with COPAY equal to 0.
                        If dtAmt.Select("COPAY=0").Count() > 0 Then
                            dtFiles = dtAmt.Select(
                                "COPAY=0").CopyToDataTable()
                            iALLRejCount = dtFiles.Rows.Count
                        End If


                        ' The REJ test is applied first, so a bill whose rows all have both REJ=0
                        ' and COPAY=0 is "fully paid". For example, a bill with 3 rows where 3
                        ' have REJ=0 is fully paid. If only 1 has REJ=0 but all 3 have COPAY=0, it
                        ' is fully rejected. With 1 REJ=0 row and 2 COPAY=0 rows, it is partially
                        ' paid.
                        If billRowCount = iRejcount Then
                            oper = "fully paid"
                        Else
                            If iALLRejCount = billRowCount Then
                                oper = "fully rejected"
                            Else
                                oper = "partially paid"
                            End If

                        End If
                        ' Each distinct bill adds exactly one row here, so the three status counts
                        ' below add up to the Total Bills value.
                        rwok = FinalRejB.NewRow()

                        rwok("billno") = drData(i)
                        rwok("status") = oper
                        FinalRejB.Rows.Add(rwok)

                    End If
                End If
            Next


            sb.Append("<graph xAxisName='From " & Format(fromDate, "dd/MMM/yyyy") & " To " & Format(toDate, "dd/MMM/yyyy") & "' yAxisName='Count' labelDisplay='wrap' plotSpacePercent='35' baseFontSize='9' >")
            Dim billCount As Integer
            ' billCount is the number of distinct BILLNO values, not the number of summary rows.
            billCount = drData.Count
            If Not IsNothing(billCount) Then

                If billCount > 0 Then
                    sb.Append("<set color='FF4500' name='Total Bills'  value='" & billCount & "' toolText='Total Bills' showName='0' />")
                Else
                    sb.Append("<set color='FF4500' name='Total Bills'  value='" & billCount & "' toolText='Total Bills' showName='0' />")
                End If
            End If

            'Fully paid, Partially Paid, Fully Rejected

            Dim rreRows() As DataRow
            ' The status strings are matched exactly and in lower case, the same way they were
            ' written into FinalRejB above.
            rreRows = FinalRejB.Select("status='fully paid'")
            If Not IsNothing(rreRows) Then
                If rreRows.Count > 0 Then
                    sb.Append("<set color='FFA500' name='Fully paid'  value='" & rreRows.Count() & "' toolText='Fully Bills' showName='0' />")
                Else
                    sb.Append("<set color='FFA500' name='Fully paid'  value='" & rreRows.Count() & "' toolText='Fully Bills' showName='0' />")
                End If
            Else
                sb.Append("<set color='FFA500' name='Fully paid'  value='" & rreRows.Count() & "' toolText='Fully Bills' showName='0' />")
            End If
            Dim rreRowsRej() As DataRow
            rreRowsRej = FinalRejB.Select("status='fully rejected'")
            If Not IsNothing(rreRowsRej) Then

                If rreRowsRej.Count > 0 Then
                    sb.Append("<set color='990033' name='Fully rejected'  value='" & rreRowsRej.Count() & "' toolText='Fully rejected' showName='0' />")
                Else
                    sb.Append("<set color='990033' name='Fully rejected'  value='" & rreRowsRej.Count() & "' toolText='Fully rejected' showName='0' />")
                End If
            Else
                sb.Append("<set color='990033' name='Fully rejected'  value='" & rreRowsRej.Count() & "' toolText='Fully rejected' showName='0' />")
            End If
            Dim rreRowsPart() As DataRow
            rreRowsPart = FinalRejB.Select("status='partially paid'")
            If Not IsNothing(rreRowsPart) Then

                If rreRowsPart.Count > 0 Then
                    sb.Append("<set color='#BEF781' name='partially paid'  value='" & rreRowsPart.Count() & "' toolText='partially paid' showName='0' />")
                Else
                    sb.Append("<set color='#BEF781' name='partially paid'  value='" & rreRowsPart.Count() & "' toolText='partially paid' showName='0' />")
                End If
            Else
                sb.Append("<set color='#BEF781' name='partially paid'  value='" & rreRowsPart.Count() & "' toolText='partially paid' showName='0' />")

            End If
            sb.Append("</graph>")

        Catch ex As Exception
            ' This also catches failures from the per-bill Select and CopyToDataTable calls. The
            ' returned text then holds only the bars appended before the failure.
            objGenFunction.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
        ' The XML is returned as a plain string, and the client is left to hand it to the chart.
        Return sb.ToString()
    End Function
End Class
