' Four ASP.NET AJAX page methods each turn a date range from client script into chart XML: a
' `<graph>` element holding one `<set>` element per bar, returned as a string. Each method
' defaults an empty from or to date to today and parses both with the day/month/year pattern. It
' rejects a range whose start is after its end, then fetches a DataTable from a business-layer
' object. Row counts or column aggregates of that table become bar values. Most bars built from
' rows or positive values carry a `link` attribute that opens a detail view, while the zero-valued
' fallback bars have none. An exception is logged and swallowed, so the caller gets whatever XML
' was built before the failure. No state is shared between calls, because every call creates its
' own helper objects.
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Collections.Generic
Imports System.Web.Services
Imports System.Reflection
Imports System.Web.UI.WebControls
Imports Cylaza.Sysatro.CAS.Domain
Imports System.Text


Partial Class Insurance_InsDashBoard
    Inherits System.Web.UI.Page

#Region "Graph"

    ''' <summary>
    ''' Page methods must be Shared and marked WebMethod to be callable from client script. This one
    ''' charts two bars: the number of claims on hold for submission and the number on hold for
    ''' resubmission, both filtered by company and TPA code.
    ''' </summary>
    <WebMethod()> _
    Public Shared Function LoadSubmissionRsbmissionChart(ByVal paramData As Dictionary(Of String, String)) As String
        Dim genFun As New GenFunction()
        Dim objInsBll As New InsuranceBLL
        Dim dtFromDate, dtToDate As DateTime
        Dim dtEClimHoldSubmission As New DataTable
        Dim dtEClimHoldReSubmission As New DataTable
        Dim sbXML As New StringBuilder
        ' Reading a key that the client did not send raises KeyNotFoundException, and this happens
        ' before the Try block, so that error reaches the caller without being logged.
        Dim fromDate As String = paramData("fromDate")
        Dim toDate As String = paramData("toDate")
        Dim CompCode As String = paramData("Company")
        Dim TpaCode As String = paramData("TpaCode")
        Try
            ' In VB a Nothing string compares equal to "", so a null date is also replaced by
            ' today. Today is formatted in the same pattern the parser below expects.
            If fromDate = "" Then
                fromDate = Format(DateTime.Now, "dd/MM/yyyy")
            End If

            If toDate = "" Then
                toDate = Format(DateTime.Now, "dd/MM/yyyy")
            End If
            genFun.ConvertToDate(fromDate, dtFromDate, "dd/MM/yyyy")
            genFun.ConvertToDate(toDate, dtToDate, "dd/MM/yyyy")

            ' Equal dates pass and give a one-day range. The exception thrown here is caught
            ' below, and since nothing has been appended yet, the method returns an empty string.
            If dtFromDate > dtToDate Then
                Throw New Exception("From Date cannot be greater than To Date")
            End If

            'For E-Claim submission hold claims
            dtEClimHoldSubmission = objInsBll.GetSubmissionEclaim(dtFromDate, dtToDate, CompCode, TpaCode)
            sbXML.Append("<graph >")

            ' The bar value is the number of rows returned, not a sum of any column. For example,
            ' 7 held claims give value='7' with a link, while 0 rows give a zero bar with no link.
            Dim intValue As Integer = dtEClimHoldSubmission.Rows.Count
            If Not IsNothing(intValue) Then
                If intValue > 0 Then
                    sbXML.Append("<set color='FF4500' name='Submission Hold Bills'  value='" & intValue & "' toolText='Submission Hold Bills' showName='0' plotSpacePercent='10'  link='j-LoadingSubmittedHoldedData-HoldS' />")
                Else
                    sbXML.Append("<set color='FF4500' name='Submission Hold Bills'  value='" & intValue & "' toolText='Submission Hold Bills' showName='0' plotSpacePercent='10' />") 'No link On if no data 
                End If
            End If

            'For E-Claim resubmission hold claims
            Dim intNewresubValue As Int32

            ' Same range and the same company and TPA filters as the submission-hold query above,
            ' so both bars describe the same slice of claims.
            dtEClimHoldReSubmission = objInsBll.GetReSubmissionEclaim(dtFromDate, dtToDate, CompCode, TpaCode)
            intNewresubValue = dtEClimHoldReSubmission.Rows.Count
            If Not IsNothing(intNewresubValue) Then
                If intNewresubValue > 0 Then
                    sbXML.Append("<set color='BEF781' name='Resubmission Hold Bills'  value='" & intNewresubValue & "' toolText='Resubmission Hold Bills' showName='0' plotSpacePercent='10' link='j-LoadingReSubmittedHoldedData-HoldR' />")
                Else
                    sbXML.Append("<set color='BEF781' name='Resubmission Hold Bills'  value='" & intNewresubValue & "' toolText='Resubmission Hold Bills' showName='0'  plotSpacePercent='10'/>") 'No link On if no data 
                End If
            End If
            ' This closing tag is written whether the resubmission count is zero or not.
            sbXML.Append("</graph>")
        Catch ex As Exception
            ' The log entry combines the method name, found by reflection, with the request's raw
            ' URL. The exception is not rethrown, so the client sees only the XML built so far.
            genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " + ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
        ' Assigning to the function name sets the VB return value. Because this follows the Try
        ' block, it also runs after a logged failure.
        LoadSubmissionRsbmissionChart = sbXML.ToString
    End Function

    ''' <summary>
    ''' Charts two bars, total bills and submitted amount, from the submitted-files query. Unlike
    ''' the hold chart, this query takes only the date range.
    ''' </summary>
    <WebMethod()> _
    Public Shared Function LoadReSubmissionBillsChart(ByVal paramData As Dictionary(Of String, String)) As String
        Dim genFun As New GenFunction()
        Dim objInsBll As New InsuranceBLL
        Dim dtFromDate, dtToDate As DateTime
        Dim dtEClimReSubmission As New DataTable
        Dim sbXML As New StringBuilder
        Dim fromDate As String = paramData("fromDate")
        Dim toDate As String = paramData("toDate")
        Try
            If fromDate = "" Then
                fromDate = Format(DateTime.Now, "dd/MM/yyyy")
            End If

            If toDate = "" Then
                toDate = Format(DateTime.Now, "dd/MM/yyyy")
            End If


            genFun.ConvertToDate(fromDate, dtFromDate, "dd/MM/yyyy")
            genFun.ConvertToDate(toDate, dtToDate, "dd/MM/yyyy")

            If dtFromDate > dtToDate Then
                Throw New Exception("From Date cannot be greater than To Date")
            End If
            dtEClimReSubmission = objInsBll.GetSubmFilesDetails(dtFromDate, dtToDate)

            ' The x-axis caption repeats the parsed range in day/short-month/year form, so a
            ' defaulted date shows up as today's date.
            sbXML.Append("<graph xAxisName='From " + Format(dtFromDate, "dd/MMM/yyyy") + " To " + Format(dtToDate, "dd/MMM/yyyy") + "' yAxisName='Count' labelDisplay='wrap' plotSpacePercent='35' baseFontSize='9' >")

            If dtEClimReSubmission.ToString <> Nothing Or dtEClimReSubmission.Rows.Count > 0 Then
                ' Compute returns an Object, and count(BILLCOUNT) counts only the rows where
                ' BILLCOUNT is not null. The comparisons with > below depend on VB late binding of
                ' these Objects.
                Dim filecount As Object = dtEClimReSubmission.Compute("count(BILLCOUNT)", "")
                Dim bill As Object
                Dim fileamt As Object
                Dim tamt As Object

                If filecount > 0 Then
                    ' The bar shows the summed bill count. For example, files with 10, 5 and 0
                    ' bills give 15 with a link. If the sum is not positive, the bar shows the
                    ' non-null row count instead and has no link.
                    bill = dtEClimReSubmission.Compute("SUM(BILLCOUNT)", "")
                    If bill > 0 Then
                        sbXML.Append("<set color='FF4500' name='Total Bills'  value='" & bill & "' toolText='Total Bills' showName='0' link='j-LoadingRAFiles-RAFiles' />")
                    Else
                        sbXML.Append("<set color='FF4500' name='Total Bills'  value='" & filecount & "' toolText='Total Bills' showName='0' />")
                    End If

                End If
                ' tamt, the number of non-null SubAmt values, is the value shown when the summed
                ' amount is not positive.
                tamt = dtEClimReSubmission.Compute("count(SubAmt)", "")
                If filecount > 0 Then
                    ' This sum is gated on the BILLCOUNT count, not on tamt. For example, amounts
                    ' of 200.50 and 99.50 give 300 with a link to the same files view as the bills
                    ' bar.
                    fileamt = dtEClimReSubmission.Compute("sum(SubAmt)", "")
                    If fileamt > 0 Then
                        sbXML.Append("<set color='990033' name='Submitted Amount'  value='" & fileamt & "' toolText='Submitted Amount' showName='0' link='j-LoadingRAFiles-RAFiles'/>")
                    Else
                        sbXML.Append("<set color='990033' name='Submitted Amount'  value='" & tamt & "' toolText='Submitted Amount' showName='0' />") 'No link On if no data 
                    End If
                End If
                sbXML.Append("</graph>")
            End If
            ' With no rows at all, both bars are written as zero without links, and the graph is
            ' closed here.
            If dtEClimReSubmission.Rows.Count = 0 Then
                sbXML.Append("<set color='FF4500' name='Total Bills'  value='0' toolText='Total Bills' showName='0' />") 'No link On if no data 
                sbXML.Append("<set color='990033' name='Submitted Amount'  value='0' toolText='Credited Amount' showName='0' />") 'No link On if no data 
                sbXML.Append("</graph>")
            End If
        Catch ex As Exception
            genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " + ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
        LoadReSubmissionBillsChart = sbXML.ToString
    End Function

    ''' <summary>
    ''' Charts three bars (file count, resubmitted net amount and claim count) from the
    ''' uploaded-files query. Every aggregate is filtered to rows whose FSTATUS is '1'.
    ''' </summary>
    <WebMethod()> _
    Public Shared Function LoadResubFilesChart(ByVal paramData As Dictionary(Of String, String)) As String
        Dim genFun As New GenFunction()
        Dim objInsBll As New InsuranceBLL()
        Dim dtGetFilesDetails As New DataTable()
        Dim dtFromDate, dtToDate As DateTime
        Dim sbXML As New StringBuilder
        Dim fromDate As String = paramData("fromDate")
        Dim toDate As String = paramData("toDate")
        Try
            If fromDate = "" Then
                fromDate = Format(DateTime.Now, "dd/MM/yyyy")
            End If

            If toDate = "" Then
                toDate = Format(DateTime.Now, "dd/MM/yyyy")
            End If

            genFun.ConvertToDate(fromDate, dtFromDate, "dd/MM/yyyy")
            genFun.ConvertToDate(toDate, dtToDate, "dd/MM/yyyy")

            If dtFromDate > dtToDate Then
                Throw New Exception("From Date cannot be greater than To Date")
            End If

            dtGetFilesDetails = objInsBll.GetFileuploadedDetailsEcliam(dtFromDate, dtToDate)
            sbXML.Append("<graph xAxisName='From " + Format(dtFromDate, "dd/MMM/yyyy") + " To " + Format(dtToDate, "dd/MMM/yyyy") + "' yAxisName='Count' labelDisplay='wrap' plotSpacePercent='35' baseFontSize='9' >")


            If dtGetFilesDetails.Rows.Count > 0 Then
                ' The filter string is a DataColumn expression. If rows exist but none has FSTATUS
                ' '1', the count is 0 and the Total Files bar is written without a link.
                Dim filecount As Object = dtGetFilesDetails.Compute("COUNT(FILENAME)", "FSTATUS='1'")
                Dim netamt As Object
                Dim tamt As Object
                Dim recount As Object
                Dim claimCount As Object

                If filecount > 0 Then
                    sbXML.Append("<set color='FF4500' name='Total Files'  value='" & filecount & "' toolText='Total Files' showName='0' link='j-LoadingRFiles-RFiles' />")
                Else
                    sbXML.Append("<set color='FF4500' name='Total Files'  value='" & filecount & "' toolText='Total Files' showName='0' />")
                End If
                ' The NETAMT count decides which path the amount bar takes; rows where NETAMT is
                ' null are not counted.
                tamt = dtGetFilesDetails.Compute("Count(NETAMT)", "FSTATUS='1'")
                If tamt > 0 Then
                    ' For example, qualifying rows with NETAMT values of 100 and 250 give a bar
                    ' value of 350.
                    netamt = dtGetFilesDetails.Compute("SUM(NETAMT)", "FSTATUS='1'")
                    ' There is no Else branch here, so when qualifying rows exist but their
                    ' amounts sum to zero or less, no amount bar is written.
                    If netamt > 0 Then
                        sbXML.Append("<set color='#BEF781' name='ReSubmitted Amount'  value='" & netamt & "' toolText='ReSubmitted Amount' showName='0' link='j-LoadingRFiles-RFiles'/>")
                    End If
                Else
                    sbXML.Append("<set color='#BEF781' name='ReSubmitted Amount'  value='" & tamt & "' toolText='ReSubmitted Amount' showName='0' />") 'No link On if no data 
                End If
                recount = dtGetFilesDetails.Compute("Count(REC_COUNT)", "FSTATUS='1'")
                If recount > 0 Then
                    ' REC_COUNT is summed across the qualifying files to give the total number of
                    ' claims. For example, files carrying 12 and 8 records show 20.
                    claimCount = dtGetFilesDetails.Compute("SUM(REC_COUNT)", "FSTATUS='1'")
                    If claimCount > 0 Then
                        sbXML.Append("<set color='FFDC00' name='No Of Claims'  value='" & claimCount & "' toolText='No Of Claims' showName='0' link='j-LoadingRFiles-RFiles'/>")
                    End If
                    sbXML.Append("</graph>")
                Else
                    sbXML.Append("<set color='990033' name='No Of Claims'  value='" & recount & "' toolText='No Of Claims' showName='0' />") 'No link On if no data
                    sbXML.Append("</graph>")
                End If
            Else
                ' No rows at all gives three zero bars without links, one for each metric.
                sbXML.Append("<set color='FF4500' name='Total Files'  value='0' toolText='Total Files' showName='0' />") 'No link On if no data
                sbXML.Append("<set color='#BEF781' name='ReSubmitted Amount'  value='0' toolText='ReSubmitted Amount' showName='0' />") 'No link On if no data 
                sbXML.Append("<set color='990033' name='No Of Claims'  value='0' toolText='No Of Claims' showName='0' />") 'No link On if no data 
                sbXML.Append("</graph>")
            End If
        Catch ex As Exception
            genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " + ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
        LoadResubFilesChart = sbXML.ToString
    End Function

    ''' <summary>
    ''' Charts one bar per denial code with its rejected amount, plus a Total bar. The type
    ''' parameter chooses between the remittance source and the billing source.
    ''' </summary>
    <WebMethod()> _
    Public Shared Function LoadEMRRejectionDetailsChart(ByVal paramData As Dictionary(Of String, String)) As String
        Dim genFun As New GenFunction()
        Dim objInsBll As New InsuranceBLL()
        Dim dtEMRRejectiondetails As New DataTable()
        Dim dtFromDate, dtToDate As DateTime
        Dim sbXML As New StringBuilder
        Dim drCode As String
        Dim linkFrom As String
        Dim fromDate As String = paramData("fromDate")
        Dim toDate As String = paramData("toDate")
        Dim choice As String = paramData("type")
        drCode = ""
        ' The Request indexer searches the query string, form, cookies and server variables. A
        ' missing DoCode is passed to the query as an empty string.
        If IsNothing(System.Web.HttpContext.Current.Request("DoCode")) Then
            drCode = ""
        Else
            drCode = System.Web.HttpContext.Current.Request("DoCode")


        End If
        Try
            If fromDate = "" Then
                fromDate = Format(DateTime.Now, "dd/MM/yyyy")
            End If

            If toDate = "" Then
                toDate = Format(DateTime.Now, "dd/MM/yyyy")
            End If

            genFun.ConvertToDate(fromDate, dtFromDate, "dd/MM/yyyy")
            genFun.ConvertToDate(toDate, dtToDate, "dd/MM/yyyy")

            If dtFromDate > dtToDate Then
                Throw New Exception("From Date cannot be greater than To Date")

            End If
            ' The comparison is an exact string match, so any value other than "Remittance"
            ' selects the billing source "BIL".
            If choice = "Remittance" Then
                linkFrom = "REM"

            Else
                linkFrom = "BIL"
            End If
            dtEMRRejectiondetails = objInsBll.GetEMRRejctiondetail(dtFromDate, dtToDate, drCode, linkFrom)
            Dim cur As String
            cur = objInsBll.GetCurrencyNot()
            sbXML.Append("<graph  xAxisName='From " + Format(dtFromDate, "dd/MMM/yyyy") + " To " + Format(dtToDate, "dd/MMM/yyyy") + "' formatNumberScale='1'  yAxisName='Rejection'  showValues='0' labelDisplay='Rotate' slantLabels='1' baseFontSize='9'  >")
            Dim val As Object



            ' The graph opening tag has already been appended above, so both branches close it.
            If dtEMRRejectiondetails.Rows.Count > 0 Then

                For Each dr As DataRow In dtEMRRejectiondetails.Rows
                    ' Each row becomes a bar named by its trimmed denial code. The same code is
                    ' appended to the link so that the detail view can filter on it.
                    sbXML.Append("<set name='" + dr("denialcode").ToString().Trim() + "'  value='" & dr("RejectedAmt").ToString().Trim() & "' toolText='" + StrConv(dr("RejectedAmt"), VbStrConv.ProperCase) + "' showName='0' link='j-LoadingRejectionReasonReport-RejectionD-" + dr("denialcode").ToString().Trim() + "' />")

                Next
                ' The total covers only rows that have a denial code. For example, codes with 120
                ' and 80 rejected give 200, and its link ends in "All" instead of a code.
                val = dtEMRRejectiondetails.Compute("SUM(RejectedAmt)", "denialcode is not Null")
                sbXML.Append("<set name='Total'  value='" & val & "' toolText='" & StrConv(val, VbStrConv.ProperCase) & "' showName='0' link='j-LoadingRejectionReasonReport-RejectionD-" + "All" + "' />")
                sbXML.Append("</graph>")
            Else
                ' With no rejection rows, a single zero-valued Total bar is written without a
                ' link.
                sbXML.Append("<set name='" + "Total" + "'  value='0' toolText='" + "0" + "' showName='0' />")
                sbXML.Append("</graph>")
            End If
        Catch ex As Exception
            genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " + ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
        LoadEMRRejectionDetailsChart = sbXML.ToString
    End Function

#End Region

End Class
