' Builds chart XML for the insurance dashboard through three shared web methods, each called from
' the client with a dictionary holding fromDate and toDate strings. Each method fills a blank date
' with today, parses both dates as day/month/year, rejects a reversed range, fetches request
' tables for the range from the insurance business layer, and writes one set element per status
' inside a graph element. Reimbursement bars sum numeric columns, while procedure and surgery bars
' count rows whose status code matches, reading from several differently filtered queries. The
' methods share no state: every call creates its own helpers and tables, logs any failure, and
' returns whatever XML was built before the failure.
#Region "NameSpace"
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.ScriptManager
Imports System.IO
Imports System.Drawing
Imports CylazaFx40.Drawing
Imports Cylaza.Drawing
Imports System.Web.Services
Imports System.Net.Mail
Imports Infragistics.Web.UI.GridControls
Imports System.Text
Imports System.Drawing.Printing
Imports System.Drawing.Imaging
Imports System.Reflection

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
#End Region

Partial Public Class Insurance_InsDashBoard
    Inherits System.Web.UI.Page

#Region "Subs"

    ''' <summary>
    ''' Registers a client script block on the current page; because it is an instance method, the
    ''' shared web methods below cannot call it.
    ''' </summary>
    Private Sub RunScript(ByVal Script As String, Optional ByVal addScriptTag As Boolean = False)
        If addScriptTag = True Then
            ' Wrapping the script in a jQuery ready handler delays it until the DOM is loaded, so
            ' the caller should pass bare statements and no function wrapper.
            Script = "$(document).ready(function() {   " & Script & "});"
        End If
        ' The key joins the current second with a random number because RegisterClientScriptBlock
        ' ignores a second block registered with the same type and key. A timestamp alone would
        ' make two calls within one second collide, and the second script would be dropped.
        ScriptManager.RegisterClientScriptBlock(Me, Me.GetType(), Date.Now.ToString("yyyyMMddHHmmss") & Rnd(1500), Script, True)
    End Sub

#End Region

#Region "Web Methods"

    ''' <summary>
    ''' Returns the reimbursement chart with four bars: Request, Process, Acknowledge and Return.
    ''' Each bar is the sum of one column over every row returned for the range.
    ''' </summary>
    <WebMethod()> Public Shared Function LoadReimbursment(ByVal paramData As Dictionary(Of String, String)) As String
        Dim db As New GenFunction
        Dim InsBLL As New Cylaza.Sysatro.CAS.Domain.InsuranceBLL
        Dim Reimbursment_Request_Det As New DataTable

        Dim FromDate As Date
        Dim ToDate As Date
        Dim strXML As New StringBuilder

        ' These reads sit outside the Try, so a dictionary without either key throws straight back
        ' to the caller and is never logged.
        Dim fromDateStr As String = paramData("fromDate")
        Dim toDateStr As String = paramData("toDate")

        Try

            ' A blank date becomes today's date, written in the same dd/MM/yyyy pattern that
            ' ConvertToDate expects next. If both dates are blank, the range is a single day.
            If fromDateStr = "" Then
                fromDateStr = Format(Date.Now, "dd/MM/yyyy")
            End If

            If toDateStr = "" Then
                toDateStr = Format(Date.Now, "dd/MM/yyyy")
            End If

            db.ConvertToDate(fromDateStr, FromDate, "dd/MM/yyyy")
            db.ConvertToDate(toDateStr, ToDate, "dd/MM/yyyy")

            ' Only a start after the end is rejected, so equal dates pass. Nothing has been
            ' appended yet when this throws, so the caller gets an empty string rather than a
            ' partial graph.
            If FromDate > ToDate Then
                Throw New Exception("From Date cannot be greater than To Date")
            End If

            Reimbursment_Request_Det = InsBLL.GetReimbursmentRequests(FromDate, ToDate)

            ' The x-axis caption shows the range with the month as its abbreviated name (MMM),
            ' unlike the numeric input format.
            strXML.Append("<graph xAxisName='From " & Format(FromDate, "dd/MMM/yyyy") & " To " & Format(ToDate, "dd/MMM/yyyy") & "' yAxisName='Count' labelDisplay='wrap'  baseFontSize='9'  >")
            ' An empty filter string makes Compute aggregate every row. Because it sums rather
            ' than counts, two rows with REQ values 2 and 3 give a Request bar of 5.
            Dim query As Object = Reimbursment_Request_Det.Compute("sum(REQ)", "")

            If Not IsNothing(query) Then

                ' The comparison is late-bound, since query is typed Object. Only a positive total
                ' gets a link attribute, so a zero bar is drawn but cannot be clicked through. A sum
                ' over no rows is DBNull and also gives the zero bar.
                If Not IsDBNull(query) AndAlso query > 0 Then
                    strXML.Append("<set color='008ee4' name='Request'   value='" & query & "' toolText='Request' showName='0' link='j-yourfun1-requestDashBoard' />")
                Else
                    strXML.Append("<set color='008ee4' name='Request'   value='0' toolText='Request' showName='0'   />")
                End If
            End If

            ' Process, Acknowledge and Return repeat the Request pattern, each over its own column
            ' (chk, Ack, Ret) with its own colour and link target.
            Dim query1 As Object = Reimbursment_Request_Det.Compute("sum(chk)", "")

            If Not IsNothing(query1) Then
                If Not IsDBNull(query1) AndAlso query1 > 0 Then
                    strXML.Append("<set color='FFD700' name='Process'  value='" & query1 & "' toolText='Process' showName='0' link='j-yourfun2-checkDashBoard'/>")
                Else
                    strXML.Append("<set color='FFD700' name='Process'  value='0' toolText='Process' showName='0'/>")
                End If
            End If

            Dim query2 As Object = Reimbursment_Request_Det.Compute("sum(Ack)", "")

            If Not IsNothing(query2) Then
                If Not IsDBNull(query2) AndAlso query2 > 0 Then
                    strXML.Append("<set color='#BEF781' name='Acknowledge'  value='" & query2 & "' toolText='Acknowledge' showName='0'  link='j-yourfun3-AcknowledgeDashBoard' />")
                Else
                    strXML.Append("<set color='#BEF781' name='Acknowledge'  value='0' toolText='Acknowledge' showName='0'   />")
                End If
            End If

            Dim query3 As Object = Reimbursment_Request_Det.Compute("sum(Ret)", "")
            If Not IsNothing(query3) Then
                If Not IsDBNull(query3) AndAlso query3 > 0 Then
                    strXML.Append("<set color='33CC33' name='Return'  value='" & query3 & "' toolText='Return' showName='0'  link='j-yourfun4-returnDashBoard' />")
                Else
                    strXML.Append("<set color='33CC33' name='Return'  value='0' toolText='Return' showName='0'  />")
                End If
            End If

            ' The closing tag is written only when every step above succeeds. After an exception,
            ' the returned text ends without it.
            strXML.Append("</graph>")

        Catch ex As Exception
            ' Logs the method name found by reflection together with the request's raw URL.
            ' HttpContext.Current is set here because a page web method runs inside the HTTP
            ' request.
            db.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
        Return strXML.ToString()
    End Function

    ''' <summary>
    ''' Returns the procedure chart with eight status bars. Each bar counts rows with one INC_CLOSE
    ''' code, taken from one of three tables fetched with different filter arguments.
    ''' </summary>
    <WebMethod()> Public Shared Function LoadProcedureChart(ByVal paramData As Dictionary(Of String, String)) As String
        Dim db As New GenFunction
        Dim InsBLL As New Cylaza.Sysatro.CAS.Domain.InsuranceBLL
        Dim Procedure_Req_All_Det As New DataTable

        Dim FromDate As Date
        Dim ToDate As Date
        Dim strXML As New StringBuilder

        Dim fromDateStr As String = paramData("fromDate")
        Dim toDateStr As String = paramData("toDate")

        Dim Procedure_Req_Pend_Det As New DataTable
        Dim Procedure_Req_Insprereq_Det As New DataTable
        Try

            If fromDateStr = "" Then
                fromDateStr = Format(Date.Now, "dd/MM/yyyy")
            End If

            If toDateStr = "" Then
                toDateStr = Format(Date.Now, "dd/MM/yyyy")
            End If

            db.ConvertToDate(fromDateStr, FromDate, "dd/MM/yyyy")
            db.ConvertToDate(toDateStr, ToDate, "dd/MM/yyyy")

            If FromDate > ToDate Then
                Throw New Exception("From Date cannot be greater than To Date")
            End If

            ' This table, fetched with ALL and S, feeds the Sent (S), Completed (Y), External
            ' Query Asked (Q), External Query Replied (D) and External Query Submitted (W) bars.
            Procedure_Req_All_Det = InsBLL.GetProcedureRequests(FromDate, ToDate, "ALL", "All", "", "", "", "", "S")
            ' This table, fetched with PALL, feeds only the Pending (N) and Internal Query Asked
            ' (I) bars.
            Procedure_Req_Pend_Det = InsBLL.GetProcedureRequests(FromDate, ToDate, "PALL", "", "", "", "", "", "ALL")
            ' This table, fetched with Insprereq, feeds only the Internal Query Replied (E) bar.
            ' Changing any of these three calls changes only the bars drawn from that table.
            Procedure_Req_Insprereq_Det = InsBLL.GetProcedureRequests(FromDate, ToDate, "Insprereq", "", "", "", "", "", "ALL")

            strXML.Append("<graph xAxisName='From " & Format(FromDate, "dd/MMM/yyyy") & " To " & Format(ToDate, "dd/MMM/yyyy") & "' yAxisName='Count' labelDisplay='wrap'  baseFontSize='9'  >")
            ' DataTable.Select returns an empty array rather than Nothing when no row matches. For
            ' example, no row with INC_CLOSE N gives a length of zero, and the else branch writes
            ' an unlinked bar with value 0.
            Dim res = Procedure_Req_Pend_Det.Select("INC_CLOSE='N'")
            If Not IsNothing(res) Then

                If res.Count > 0 Then
                    strXML.Append("<set color='008ee4' name='Pending'   value='" & res.Count & "' toolText='Pending' showName='0' link='j-yourfunctionname3-pendingpDashBoard' />")
                Else
                    strXML.Append("<set color='008ee4' name='Pending'   value='0' toolText='Pending' showName='0'   />")
                End If
            End If

            'Sent

            Dim res1 = Procedure_Req_All_Det.Select("INC_CLOSE='S'")
            If Not IsNothing(res1) Then

                If res1.Count > 0 Then
                    strXML.Append("<set color='FFD700' name='Sent'  value='" & res1.Count & "' toolText='Sent' showName='0' link='j-yourfunctionname-sentpDashBoard'/>")
                Else
                    strXML.Append("<set color='FFD700' name='Sent'  value='0' toolText='Sent' showName='0'/>")
                End If
            End If

            ' Completed counts rows with code Y. The trailing space after the closing tag is only
            ' whitespace between elements in the XML.
            Dim res_app = Procedure_Req_All_Det.Select("INC_CLOSE='Y'")
            If Not IsNothing(res_app) Then
                If res_app.Count > 0 Then
                    strXML.Append("<set color='CD524D' name='Completed'  value='" & res_app.Count & "' toolText='Completed' showName='0' link='j-yourfunctionname2-completedpDashBoard'  /> ")
                Else
                    strXML.Append("<set color='CD524D' name='Completed'  value='0' toolText='Completed' showName='0'   /> ")
                End If
            End If

            ' This bar reads the PALL table, not the main request table, so Internal Query Asked
            ' rows are counted only when that query returns them.
            Dim res_IntQuery_Asked = Procedure_Req_Pend_Det.Select("INC_CLOSE='I'")
            If Not IsNothing(res_IntQuery_Asked) Then
                If res_IntQuery_Asked.Count > 0 Then
                    strXML.Append("<set color='#BEF781' name='Int.QueryAsked'  value='" & res_IntQuery_Asked.Count & "' toolText='Internal Query Asked' showName='0'  link='j-yourfunctionname4-InterQueryAskpDashBoard' />")
                Else
                    strXML.Append("<set color='#BEF781' name='Int.QueryAsked'  value='0' toolText='Internal Query Asked' showName='0'   />")
                End If
            End If

            ' Int Query Replied

            Dim res_Query_Replied = Procedure_Req_Insprereq_Det.Select("INC_CLOSE='E'")
            ' The count comes from the Insprereq table fetched above. It is the only procedure bar
            ' drawn from that table.
            If Not IsNothing(res_Query_Replied) Then
                If res_Query_Replied.Count > 0 Then
                    strXML.Append("<set color='33CC33' name='Int.QueryReplied'  value='" & res_Query_Replied.Count & "' toolText='Internal Query Replied' showName='0'  link='j-yourfunctionname5-InterQueryReppDashBoard' />")
                Else
                    strXML.Append("<set color='33CC33' name='Int.QueryReplied'  value='0' toolText='Internal Query Replied' showName='0'  />")
                End If
            End If

            ' Ext Query Asked
            Dim res_Query_Asked = Procedure_Req_All_Det.Select("INC_CLOSE='Q'")
            ' The three external-query bars (Q, D, W) all count rows in the main request table, in
            ' the same order as the surgery chart.
            If Not IsNothing(res_Query_Asked) Then
                If res_Query_Asked.Count > 0 Then
                    strXML.Append("<set color='990033' name='Ext.QueryAsked'  value='" & res_Query_Asked.Count & "' toolText='External Query Asked' showName='0'  link='j-yourfunctionname6-ExterQueryAskpDashBoard'/>")
                Else
                    strXML.Append("<set color='990033' name='Ext.QueryAsked'  value='0' toolText='External Query Asked' showName='0'  />")
                End If
            End If

            'Ext Query Replied
            Dim res_addInfo = Procedure_Req_All_Det.Select("INC_CLOSE='D'")
            If Not IsNothing(res_addInfo) Then
                If res_addInfo.Count > 0 Then
                    strXML.Append("<set color='FF4500' name='Ext.QueryReplied'  value='" & res_addInfo.Count & "' toolText='External Query Replied' showName='0'  link='j-yourfunctionname7-ExterQueryReppDashBoard' />")
                Else
                    strXML.Append("<set color='FF4500' name='Ext.QueryReplied'  value='0' toolText='External Query Replied' showName='0'   />")
                End If
            End If

            'Query Submitted
            Dim res_querySub = Procedure_Req_All_Det.Select("INC_CLOSE='W'")
            If Not IsNothing(res_querySub) Then
                If res_querySub.Count > 0 Then
                    ' The colour attribute is a hex value like those of the other bars.
                    strXML.Append("<set color='CCCCCC' name='Ext.QuerySubmitted'  value='" & res_querySub.Count & "' toolText='External Query Submitted' showName='0'  link='j-yourfunctionname8-ExterQuerySubDashBoard' />")
                Else
                    strXML.Append("<set color='CCCCCC' name='Ext.QuerySubmitted'  value='0' toolText='External Query Submitted' showName='0'   />")
                End If
            End If

            ' Bar order in the XML sets left-to-right order on the chart, so inserting a new
            ' status means appending it at the intended position.
            strXML.Append("</graph>")

        Catch ex As Exception
            ' Logs with the same pattern as the other methods, then falls through and returns the
            ' partial or empty XML, not an error, so the client cannot tell a failure from an
            ' empty chart except by missing markup.
            db.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
        Return strXML.ToString()
    End Function

    ''' <summary>
    ''' Returns the surgery pre-authorisation chart with nine status bars counted by INS_STATUS.
    ''' Unlike the procedure chart, it uses two tables and puts the dates after the filter arguments
    ''' in each call.
    ''' </summary>
    <WebMethod()> Public Shared Function LoadSurgeryChart(ByVal paramData As Dictionary(Of String, String)) As String
        Dim db As New GenFunction
        Dim InsBLL As New Cylaza.Sysatro.CAS.Domain.InsuranceBLL
        Dim Surgery_Req_Pend_Det As New DataTable
        Dim Surgery_Req_All_Det As New DataTable
        Dim FromDate As Date
        Dim ToDate As Date
        Dim strXML As New StringBuilder

        Dim fromDateStr As String = paramData("fromDate")
        Dim toDateStr As String = paramData("toDate")
        Try
            If fromDateStr = "" Then
                fromDateStr = Format(Date.Now, "dd/MM/yyyy")
            End If

            If toDateStr = "" Then
                toDateStr = Format(Date.Now, "dd/MM/yyyy")
            End If

            db.ConvertToDate(fromDateStr, FromDate, "dd/MM/yyyy")
            db.ConvertToDate(toDateStr, ToDate, "dd/MM/yyyy")

            ' The same reversed-range rule holds here. An equal start and end is accepted as a
            ' one-day range.
            If FromDate > ToDate Then
                Throw New Exception("From Date cannot be greater than To Date")
            End If

            Surgery_Req_Pend_Det = InsBLL.GetSurgeryRequests("PAll", "", "", "", "", FromDate, ToDate, "", "")
            ' The PAll table, fetched just above, feeds the Pending (P), Internal Query Asked (I)
            ' and Internal Query Replied (E) bars. This All table feeds Sent, Approved, Rejected
            ' and the three external-query bars.
            Surgery_Req_All_Det = InsBLL.GetSurgeryRequests("All", "", "", "", "", FromDate, ToDate, "", "")

            ' plotSpacePercent is set only on this chart, which widens the gaps between its nine
            ' bars compared with the other two charts.
            strXML.Append("<graph xAxisName='From " & Format(FromDate, "dd/MMM/yyyy") & " To " & Format(ToDate, "dd/MMM/yyyy") & "' yAxisName='Count' labelDisplay='wrap' plotSpacePercent='35' baseFontSize='9' >")

            ' Pending is counted from the PAll table, so a pending request is shown only if that
            ' query returns it with status P.
            Dim Surgery_pend = Surgery_Req_Pend_Det.Select("INS_STATUS='P'")
            If Not IsNothing(Surgery_pend) Then
                If Surgery_pend.Count > 0 Then
                    strXML.Append("<set color='008ee4' name='Pending'  value='" & Surgery_pend.Count & "' toolText='Pending' showName='0' link='j-LoadingSurgery-pendingSDashBoard' />")
                Else
                    ' The zero branch writes the count itself, which is always 0 here, and leaves
                    ' out the link, matching the literal zeros written by the other two charts.
                    strXML.Append("<set color='008ee4' name='Pending'  value='" & Surgery_pend.Count & "' toolText='Pending' showName='0' />")
                End If
            End If

            ' Sent, Approved and Rejected use the same count-or-unlinked pattern as Pending, each
            ' with status S, A or R from the All table.
            Dim Surgery_send = Surgery_Req_All_Det.Select("INS_STATUS='S'")
            If Not IsNothing(Surgery_send) Then
                If Surgery_send.Count > 0 Then
                    strXML.Append("<set color='FFD700' name='Sent'  value='" & Surgery_send.Count & "' toolText='Sent' showName='0'  link='j-LoadingSurgery2-sentSDashBoard'/>")
                Else
                    strXML.Append("<set color='FFD700' name='Sent'  value='" & Surgery_send.Count & "' toolText='Sent' showName='0' />")
                End If
            End If

            Dim res_Surg_app = Surgery_Req_All_Det.Select("INS_STATUS='A'")
            If Not IsNothing(res_Surg_app) Then
                If res_Surg_app.Count > 0 Then
                    strXML.Append("<set color='CD524D' name='Approved'  value='" & res_Surg_app.Count & "' toolText='Approved' showName='0' link='j-LoadingSurgery3-approvedSDashBoard' />")
                Else
                    strXML.Append("<set color='CD524D' name='Approved'  value='" & res_Surg_app.Count & "' toolText='Approved' showName='0' />")
                End If
            End If

            Dim res_Surg_rejected = Surgery_Req_All_Det.Select("INS_STATUS='R'")
            If Not IsNothing(res_Surg_rejected) Then
                If res_Surg_rejected.Count > 0 Then
                    strXML.Append("<set color='FFA500' name='Rejected'  value='" & res_Surg_rejected.Count & "' toolText='Rejected' showName='0' link='j-LoadingSurgery4-rejectedSDashBoard' />")
                Else
                    strXML.Append("<set color='FFA500' name='Rejected'  value='" & res_Surg_rejected.Count & "' toolText='Rejected' showName='0' />")
                End If
            End If

            Dim res_surg_IntQuerry = Surgery_Req_Pend_Det.Select("INS_STATUS='I'")
            If Not IsNothing(res_surg_IntQuerry) Then
                If res_surg_IntQuerry.Count > 0 Then
                    strXML.Append("<set color='#BEF781' name='Int.QueryAsked'  value='" & res_surg_IntQuerry.Count & "' toolText='Internal Query Asked' showName='0'  link='j-LoadingSurgery5-IntQueryAskedSDashBoard'/>")
                Else
                    strXML.Append("<set color='#BEF781' name='Int.QueryAsked'  value='" & res_surg_IntQuerry.Count & "' toolText='Internal Query Asked' showName='0' />")
                End If
            End If

            Dim res_surg_IntQuery_Replied = Surgery_Req_Pend_Det.Select("INS_STATUS='E'")
            If Not IsNothing(res_surg_IntQuery_Replied) Then
                If res_surg_IntQuery_Replied.Count > 0 Then
                    strXML.Append("<set color='33CC33' name='Int.QueryReplied'  value='" & res_surg_IntQuery_Replied.Count & "' toolText='Internal Query Replied' showName='0' link='j-LoadingSurgery6-IntQueryRepliedSDashBoard' />")
                Else
                    strXML.Append("<set color='33CC33' name='Int.QueryReplied'  value='" & res_surg_IntQuery_Replied.Count & "' toolText='Internal Query Replied' showName='0' />")
                End If
            End If

            Dim res_surg_ExtQuery_Ask = Surgery_Req_All_Det.Select("INS_STATUS='Q'")
            If Not IsNothing(res_surg_ExtQuery_Ask) Then
                If res_surg_ExtQuery_Ask.Count > 0 Then
                    strXML.Append("<set color='990033' name='Ext.QueryAsked'  value='" & res_surg_ExtQuery_Ask.Count & "' toolText='External Query Asked' showName='0' link='j-LoadingSurgery7-ExtQueryAskedSDashBoard' />")
                Else
                    strXML.Append("<set color='990033' name='Ext.QueryAsked'  value='" & res_surg_ExtQuery_Ask.Count & "' toolText='External Query Asked' showName='0' />")
                End If
            End If

            Dim res_surg_ExtQuery_Replied = Surgery_Req_All_Det.Select("INS_STATUS='D'")
            If Not IsNothing(res_surg_ExtQuery_Replied) Then
                If res_surg_ExtQuery_Replied.Count > 0 Then
                    strXML.Append("<set color='FF4500' name='Ext.QueryReplied'  value='" & res_surg_ExtQuery_Replied.Count & "' toolText='External Query Replied' showName='0' link='j-LoadingSurgery8-ExtQueryRepliedSDashBoard' />")
                Else
                    strXML.Append("<set color='FF4500' name='Ext.QueryReplied'  value='" & res_surg_ExtQuery_Replied.Count & "' toolText='External Query Replied' showName='0' />")
                End If
            End If

            Dim res_surg_ExtQuery_Submit = Surgery_Req_All_Det.Select("INS_STATUS='W'")
            If Not IsNothing(res_surg_ExtQuery_Submit) Then
                If res_surg_ExtQuery_Submit.Count > 0 Then
                    ' The line is split with a continuation, but the attributes form one string.
                    ' The link is appended only when the count is positive.
                    strXML.Append("<set color='CCCCCC' name='Ext.QuerySubmitted'  value='" & res_surg_ExtQuery_Submit.Count & "' toolText='External Query Submitted' showName='0'  " & _
                                    " link='j-LoadingSurgeryResub-ExtQuerySubmittedSDashBoard' />")
                Else
                    strXML.Append("<set color='CCCCCC' name='Ext.QuerySubmitted'  value='" & res_surg_ExtQuery_Submit.Count & "' toolText='External Query Submitted' showName='0' />")
                End If
            End If

            ' Appended only when nothing above has thrown. An exception in any Select leaves the
            ' graph unclosed in the returned string.
            strXML.Append("</graph>")


        Catch ex As Exception
            db.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
        ' The return sits outside the Try, so the method always returns a string, empty when
        ' validation fails before the opening graph tag.
        Return strXML.ToString()
    End Function

#End Region


End Class
