' Serves an insurance dashboard page: shared web methods, called from page script, turn
' InsuranceBLL data tables into chart XML or HTML table fragments, and postback handlers page
' through the user's dashboard widgets. Each filter-taking method runs the same steps: read the
' filter keys, take DoCode from the request, default empty dates to today, reject a start date
' after the end date, map the type to REM or BIL, turn comma lists into quoted lists, query, then
' render. Errors in those steps are logged and whatever result was built so far is returned.
' Paging state lives only in hidCurpage, which the button handlers read and DrawDashboard clamps
' and writes back.
Imports System.IO
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Text
Imports System.Web.UI

Imports Cylaza.Sysatro.CAS.Domain
Imports System.Web
Imports System.Web.Services
Imports System.Collections.Generic

Partial Class Insurance_InsDashBoard
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Instance helper used only by setalert; the shared web methods cannot reach instance fields,
    ''' so each creates its own local GenFunction.
    ''' </summary>
    Dim objGenFun As GenFunction
    ''' <summary>
    ''' Working page number for the button handlers, loaded from hidCurpage on each click because
    ''' page fields do not survive between postbacks.
    ''' </summary>
    Dim nDashPgCount As Integer
    ''' <summary>
    ''' Hidden input that carries the current dashboard page number across postbacks.
    ''' </summary>
    Protected WithEvents hidCurpage As System.Web.UI.HtmlControls.HtmlInputHidden

    ''' <summary>
    ''' Returns chart XML with one bar per result row, plus an average bar. Every key read below
    ''' must be present in paramData, because those reads run before the Try and a missing key is
    ''' not caught here.
    ''' </summary>
    <WebMethod()>
    Public Shared Function LoadRejectionTrendDetailsChart(ByVal paramData As Dictionary(Of String, String)) As String
        Dim dtFromIni As DataTable
        Dim objGenFun As New GenFunction
        Dim objBLL As New Cylaza.Sysatro.CAS.Domain.InsuranceBLL
        Dim sb As New StringBuilder()
        Dim fromDate As DateTime
        Dim Todate As DateTime

        dtFromIni = New DataTable

        Dim sFromDate As String = paramData("fromDate")
        Dim sToDate As String = paramData("toDate")
        Dim sType As String = paramData("type")
        Dim sCatType As String = paramData("rejtype")
        Dim sModule As String = paramData("module")
        Dim sCustomer As String = paramData("customer")
        Dim sDenialCode As String = paramData("denial")
        Dim sClinic As String = paramData("clinic")
        Dim sAmtType As String = paramData("amounttype")
        Dim sBusType = ""

        ' The Request indexer looks the value up across the request's collections, so DoCode may
        ' come from the query string or the form; when it is absent, an empty business type is
        ' passed on.
        If IsNothing(HttpContext.Current.Request("DoCode")) Then
            sBusType = ""
        Else
            sBusType = HttpContext.Current.Request("DoCode")
        End If

        Try


            ' Empty dates fall back to today, so a call with both dates empty covers a single day.
            If sFromDate = "" Then
                sFromDate = Format(System.DateTime.Now, "dd/MM/yyyy")

            End If
            If sToDate = "" Then
                sToDate = Format(System.DateTime.Now, "dd/MM/yyyy")

            End If
            objGenFun.ConvertToDate(sFromDate, fromDate, "dd/MM/yyyy")
            objGenFun.ConvertToDate(sToDate, Todate, "dd/MM/yyyy")
            ' This exception is caught by the Catch below, so the caller gets an empty string
            ' rather than an error.
            If fromDate > Todate Then
                Throw New System.Exception("From Date cannot be greater than To Date")
            End If


            Dim Typ As String
            ' Only the exact text "Remittance" selects REM; any other value, including empty,
            ' selects BIL.
            If sType = "Remittance" Then
                Typ = "REM"
            Else
                Typ = "BIL"
            End If

            ' Turns a comma list into a quoted list. For example, A,B'C becomes A,B''C after
            ' doubling quotes, then A','B''C, then 'A','B''C' once it is wrapped. "All" and empty
            ' both pass on as an empty string.
            If sCustomer <> "" And sCustomer <> "All" Then
                sCustomer = sCustomer.Replace("'", "''").Replace(",", "','")
                sCustomer = sCustomer.Insert(0, "'")
                Dim ncust As Integer = sCustomer.Length
                sCustomer = sCustomer.Insert(ncust, "'")
            Else
                sCustomer = ""
            End If
            ' Same quoting as the customer list, but with no "All" check, so "All" here becomes
            ' 'All'.
            If sDenialCode <> "" Then
                sDenialCode = sDenialCode.Replace("'", "''").Replace(",", "','")
                sDenialCode = sDenialCode.Insert(0, "'")
                Dim ndenial As Integer = sDenialCode.Length
                sDenialCode = sDenialCode.Insert(ndenial, "'")
            End If
            If sClinic <> "" Then
                sClinic = sClinic.Replace("'", "''").Replace(",", "','")
                sClinic = sClinic.Insert(0, "'")
                Dim nclinic As Integer = sClinic.Length
                sClinic = sClinic.Insert(nclinic, "'")
            End If

            ' Only "Initial" and "Final" run a query; any other rejtype leaves dtFromIni as the
            ' empty table created above, so the chart gets the single zero Total point.
            If sCatType = "Initial" Then

                dtFromIni = objBLL.GetInitialRejctionTrenddetail(fromDate, Todate, sBusType, Typ, sCatType, sModule, sClinic, sCustomer, sDenialCode, sAmtType)

            ElseIf sCatType = "Final" Then
                dtFromIni = objBLL.GetFinalRejctionTrenddetail(fromDate, Todate, sBusType, Typ, sCatType, sModule, sClinic, sCustomer, sDenialCode, sAmtType)
            End If
            Dim RejAvg As String
            Dim CurryNot As String
            CurryNot = objBLL.GetCurrencyNot
            Dim Rejsum As Double = 0.0
            Dim Rejcount As Integer = 0
            Dim Rejpercent As Double = 0
            Dim Month As String



            ' Opens the graph element. The x-axis caption shows the date range, and the percent
            ' suffix matches the percentage values written into each set below.
            sb.Append("<graph  xAxisName='From " & Format(fromDate, "dd/MMM/yyyy") & " To " & Format(Todate, "dd/MMM/yyyy") & "' formatNumberScale='1' numberSuffix='%'  yAxisName='Rejection'  showValues='1' rotatevalues='0'  labelDisplay='Rotate' slantLabels='1' baseFontSize='9'  >")

            If dtFromIni.Rows.Count > 0 Then
                For Each dr As DataRow In dtFromIni.Rows

                    ' The percentage is parsed, rounded to one decimal by the "#0.0" format, and
                    ' stored back as a Double. For example, 12.345 becomes "12.3" and then 12.3,
                    ' and the average below is taken from these rounded values.
                    Rejpercent = Format(Double.Parse(StrConv(dr("percentage"), VbStrConv.ProperCase, 0)), "#0.0")
                    ' The bar label is the first three characters of the trimmed remdate, so that
                    ' value must have at least three characters or Substring throws.
                    Month = dr("remdate").ToString.Trim.Substring(0, 3)
                    ' Initial and Final bars differ only in colour. The link carries the category
                    ' and the full trimmed remdate, so a click can tell which period and category
                    ' was chosen.
                    If sCatType = "Initial" Then
                        sb.Append("<set color='FF4500' name='" & Month & "'  value='" & Rejpercent & "' toolText='" & Rejpercent & "%' showName='0' link='j-LoadingRejectionReasonReport-RejectionT-" & sCatType & "-" & dr("remdate").ToString.Trim & "' />")
                    ElseIf sCatType = "Final" Then
                        sb.Append("<set color='#2E86C1' name='" & Month & "'  value='" & Rejpercent & "' toolText='" & Rejpercent & "%' showName='0' link='j-LoadingRejectionReasonReport-RejectionT-" & sCatType & "-" & dr("remdate").ToString.Trim & "'  />")
                    End If
                    Rejsum += Rejpercent
                    Rejcount += 1
                Next

                ' Rejcount is at least one inside this branch, so the division is defined. For
                ' example, bars of 12.3 and 7.9 give 20.2 / 2 = 10.1.
                RejAvg = Format(Rejsum / Rejcount, "#0.0")
                sb.Append("<set name='Avg'  value='" & RejAvg & "' toolText='" & RejAvg & "' showName='0' link='j-LoadingRejectionReasonReport-RejectionD-All' />")
                sb.Append("</graph>")
            Else
                ' With no rows, a single zero-valued Total set is written so the graph element
                ' still has content and is closed.
                sb.Append("<set name='Total'  value='0' toolText='0' showName='0' />")
                sb.Append("</graph>")
            End If

        Catch ex As Exception
            ' After logging, execution falls through to return sb as it stands, which is empty
            ' when the failure happened before the graph element was appended.
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
        LoadRejectionTrendDetailsChart = sb.ToString()

    End Function
    ''' <summary>
    ''' Returns a "Table" HTML fragment and a "RowsCount" entry. The table is a single row with one
    ''' column per result row plus a total column.
    ''' </summary>
    <WebMethod()>
    Public Shared Function LoadNonRecoverableClaimSummery(ByVal paramData As Dictionary(Of String, String)) As Dictionary(Of String, String)
        Dim dtClaimCount As New DataTable
        Dim sb As StringBuilder = New StringBuilder()
        Dim objGenFun As New GenFunction()
        Dim objBLL As New InsuranceBLL
        Dim fromDate As DateTime
        Dim Todate As DateTime

        Dim sFromDate As String = paramData("fromDate")
        Dim sToDate As String = paramData("toDate")
        Dim sType As String = paramData("type")
        Dim sModule As String = paramData("module")
        Dim sCustomer As String = paramData("customer")
        Dim sDenialCode As String = paramData("denial")
        Dim sClinic As String = paramData("clinic")
        Dim sBusType As String = ""
        Dim dictionary1 As Dictionary(Of String, String) = New Dictionary(Of String, String)
        Dim ntotal As Double = 0

        If IsNothing(HttpContext.Current.Request("DoCode")) Then
            sBusType = ""
        Else
            sBusType = HttpContext.Current.Request("DoCode")
        End If

        Try

            If sFromDate = "" Then
                sFromDate = Format(System.DateTime.Now, "dd/MM/yyyy")
            End If
            If sToDate = "" Then
                sToDate = Format(System.DateTime.Now, "dd/MM/yyyy")
            End If
            objGenFun.ConvertToDate(sFromDate, fromDate, "dd/MM/yyyy")
            objGenFun.ConvertToDate(sToDate, Todate, "dd/MM/yyyy")
            If fromDate > Todate Then
                Throw New System.Exception("From Date cannot be greater than To Date")
            End If

            Dim Typ As String
            If sType = "Remittance" Then
                Typ = "REM"
            Else
                Typ = "BIL"
            End If
            If sCustomer <> "" And sCustomer <> "All" Then
                sCustomer = sCustomer.Replace("'", "''").Replace(",", "','")
                sCustomer = sCustomer.Insert(0, "'")
                Dim ncust As Integer = sCustomer.Length
                sCustomer = sCustomer.Insert(ncust, "'")
            Else
                sCustomer = ""
            End If
            If sDenialCode <> "" Then
                sDenialCode = sDenialCode.Replace("'", "''").Replace(",", "','")
                sDenialCode = sDenialCode.Insert(0, "'")
                Dim ndenial As Integer = sDenialCode.Length
                sDenialCode = sDenialCode.Insert(ndenial, "'")
            End If

            If sClinic <> "" Then
                sClinic = sClinic.Replace("'", "''").Replace(",", "','")
                sClinic = sClinic.Insert(0, "'")
                Dim nclinic As Integer = sClinic.Length
                sClinic = sClinic.Insert(nclinic, "'")
            End If

            ' The quoted clinic, customer and denial lists built above go straight to the query,
            ' together with the REM/BIL type and the DoCode business type.
            dtClaimCount = objBLL.GetNonRecoverableClaimSummery(fromDate, Todate, sBusType, Typ, sModule, sClinic, sCustomer, sDenialCode)

            If Not IsNothing(dtClaimCount) Then
                If dtClaimCount.Rows.Count > 0 Then
                    sb.Append("<div id='divNonRecoverableClaim' style='overflow: auto;max-height:210px;'><table id='tblclaim' class='gradienttable' width='100%' border='0' cellpadding='0' cellspacing='1' style='color:black !important;'>")

                    sb.Append("<thead><tr bgcolor='#e3e3e3'>")
                    ' Column 0 of each result row becomes a header, and column 1 of the same row
                    ' becomes the value cell beneath it. For example, rows (Jan,3) and (Feb,5)
                    ' give headers Jan, Feb, Total and cells 3, 5, 8.
                    For j As Integer = 0 To dtClaimCount.Rows.Count - 1
                        sb.Append("<th align='right'><p >" + dtClaimCount.Rows(j)(0).ToString() + "</p></th>")

                    Next
                    sb.Append("<th align='right'><p >" + "Total" + "</p></th>")
                    sb.Append("</tr></thead>")
                    sb.Append("<tr>")
                    For i As Integer = 0 To dtClaimCount.Rows.Count - 1

                        sb.Append("<td align='right' data-month='" + dtClaimCount.Rows(i)(0).ToString() + "'><p >" + dtClaimCount.Rows(i)(1).ToString() + "</p></td>")
                        ' Column 1 must parse as a number, or the Catch below is reached and the
                        ' dictionary is returned without RowsCount.
                        ntotal = ntotal + Double.Parse(dtClaimCount.Rows(i)(1))


                    Next
                    sb.Append("<td align='right'><p >" & ntotal & "</p></td>")

                    sb.Append("</tr>")
                    sb.Append("</table></div>")

                Else
                    sb.Append("<div style='margin-top:10px' class='cssNoContent' style='' >Non Recoverable Claim Not Found.</div>")
                End If
            End If
            dictionary1.Add("Table", sb.ToString())
            ' The integer row count is stored as a string, because the dictionary holds only
            ' strings.
            dictionary1.Add("RowsCount", dtClaimCount.Rows.Count)

        Catch ex As Exception
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
        ' On an exception before the Add calls, the caller receives an empty dictionary.
        LoadNonRecoverableClaimSummery = dictionary1
    End Function
    ''' <summary>
    ''' Lists doctors whose registration expiry falls before a date eight days from now, returned as
    ''' a "Table" HTML fragment and a "RowsCount" entry.
    ''' </summary>
    <WebMethod()>
    Public Shared Function LoadExpiryDoctor() As Dictionary(Of String, String)
        Dim dt As New DataTable
        Dim sb As StringBuilder = New StringBuilder()
        Dim sb1 As StringBuilder = New StringBuilder()
        Dim sb2 As StringBuilder = New StringBuilder()
        Dim sb3 As StringBuilder = New StringBuilder()
        Dim objGenFun As New GenFunction()
        Dim objBLL As New InsuranceBLL
        Dim RowSl As Integer = 1
        Dim Rowcnt As Integer
        Dim dictionary1 As Dictionary(Of String, String)
        Rowcnt = 8

        ' The session check runs before any data is read.
        objGenFun.CheckSession()
        Dim expdate = System.DateTime.Now.AddDays(8)
        dt = objBLL.GetDoctorExpiry(expdate)
        If Not IsNothing(dt) Then
            If dt.Rows.Count > 0 Then
                sb.Append("<div id='divExpItem' style='overflow: auto;max-height:210px;padding-bottom: 10px;'><table id='tblprocedures' class='gradienttable' width='100%' border='0' cellpadding='0' cellspacing='1' style='color:black !important;'>")
                sb.Append("<tr bgcolor='#e3e3e3'>")
                ' The caption shows the cut-off date in dd-MM-yyyy form, while the expiry cells
                ' below use dd/MM/yyyy.
                sb.Append("<td colspan='8'><p>" + "Doctors Registration expired before  " + Format(expdate, "dd-MM-yyyy") + " </p></td>")
                sb.Append("</tr>")

                sb.Append("<thead><tr bgcolor='#e3e3e3'>")
                sb.Append("<th align='right'><p style='height:25px;'>Sl#</p></th>")
                sb.Append("<th align='left'><p style='height:25px;'>Doctor</p></th>")
                sb.Append("<th align='left'><p style='height:25px;'>Speciality</p></th>")
                sb.Append("<th align='left'><p style='height:25px;'>Reg No.</p></th>")
                sb.Append("<th align='left'><p style='height:25px;'>Mobile No.</p></th>")
                sb.Append("<th align='left'><p style='height:25px;'>Expiry Date</p></th>")
                sb.Append("</tr></thead>")

                sb.Append("<tr>")
                Dim dr As DataRow
                ' Select with an empty filter and an empty sort returns every row. RowSl numbers
                ' the rows from 1, and the Exit For fires once the last row has been written.
                For Each dr In dt.Select("", "")
                    sb.Append("<tr>")
                    sb.Append("<td align='right'><p style='height:25px;'>" & RowSl & "</p></td>")
                    ' Each column gets a cell even when its value is DBNull, so every row keeps
                    ' the same number of cells as the header.
                    If Not IsDBNull(dr("DOC_NAME")) Then
                        sb.Append("<td align='left'><p style='height:25px;'>" + StrConv(dr("DOC_NAME").ToString.Trim, VbStrConv.ProperCase, 0) + "</p></td>")
                    Else
                        sb.Append("<td align='left' style='padding-right: 1%;'><p style='height:25px;'></p></td>")
                    End If
                    If Not IsDBNull(dr("SPC_DESC")) Then
                        sb.Append("<td align='left' style='padding-right: 1%;'><p style='height:25px;'>" & dr("SPC_DESC") & "</p></td>")
                    Else
                        sb.Append("<td align='left' style='padding-right: 1%;'><p style='height:25px;'></p></td>")
                    End If
                    If Not IsDBNull(dr("DOC_REGNO")) Then
                        sb.Append("<td align='left' style='padding-right: 1%;'><p style='height:25px;'>" & dr("DOC_REGNO") & "</p></td>")
                    Else
                        sb.Append("<td align='left' style='padding-right: 1%;'><p style='height:25px;'></p></td>")
                    End If
                    If Not IsDBNull(dr("DOC_MOBILE")) Then
                        sb.Append("<td align='left' style='padding-right: 1%;'><p style='height:25px;'>" & dr("DOC_MOBILE") & "</p></td>")
                    Else
                        sb.Append("<td align='left' style='padding-right: 1%;'><p style='height:25px;'></p></td>")
                    End If
                    If Not IsDBNull(dr("ExpDate")) Then
                        ' GetDateString formats the expiry value as dd/MM/yyyy.
                        sb.Append("<td align='left' style='padding-right: 1%;'><p style='height:25px;'>" + objGenFun.GetDateString(dr("ExpDate"), "dd/MM/yyyy") + "</p></td>")
                    Else
                        sb.Append("<td align='left' style='padding-right: 1%;'><p style='height:25px;'></p></td>")
                    End If

                    sb.Append("</tr>")
                    If RowSl >= dt.Rows.Count Then
                        Exit For
                    End If
                    RowSl = RowSl + 1
                Next
                sb.Append("</table></div>")
            Else
                sb.Append("<div style='margin-top:10px' class='cssNoContent' style='' >Not Expired</div>")
            End If
        End If
        dictionary1 = New Dictionary(Of String, String)
        dictionary1.Add("Table", sb.ToString())
        dictionary1.Add("RowsCount", dt.Rows.Count)
        LoadExpiryDoctor = dictionary1
    End Function
    ''' <summary>
    ''' Same layout as the doctor expiry list, but for hospital licences. Here Rowcnt supplies the
    ''' seven-day look-ahead.
    ''' </summary>
    <WebMethod()>
    Public Shared Function LoadExpiryHospital() As Dictionary(Of String, String)
        Dim dt As New DataTable
        Dim sb As StringBuilder = New StringBuilder()
        Dim sb1 As StringBuilder = New StringBuilder()
        Dim sb2 As StringBuilder = New StringBuilder()
        Dim sb3 As StringBuilder = New StringBuilder()
        Dim objGenFun As New GenFunction()
        Dim objBLL As New InsuranceBLL
        Dim RowSl As Integer = 1
        Dim Rowcnt As Integer
        Dim dictionary1 As Dictionary(Of String, String)
        Dim ParamDt As DataTable
        Dim Hoclaim As String

        Rowcnt = 7
        objGenFun.CheckSession()
        Dim expdate = System.DateTime.Now.AddDays(Rowcnt)
        ' The hospital code from GetHospitalHOC limits the expiry query.
        Hoclaim = objBLL.GetHospitalHOC()
        dt = objBLL.GetHospitalExpiry(expdate, Hoclaim)
        If Not IsNothing(dt) Then
            If dt.Rows.Count > 0 Then
                sb.Append("<div id='divExpItem' style='overflow: auto;max-height:210px;'><table id='tblprocedures' class='gradienttable' width='100%' border='0' cellpadding='0' cellspacing='1' style='color:black !important;'>")
                sb.Append("<tr bgcolor='#e3e3e3'>")
                sb.Append("<td colspan='8'><p>" + "License Registration expired on or before " + Format(expdate, "dd-MM-yyyy") + " </p></td>")
                sb.Append("</tr>")

                sb.Append("<thead><tr bgcolor='#e3e3e3'>")
                sb.Append("<th align='right'><p style='height:25px;'>Sl#</p></th>")
                sb.Append("<th align='left'><p style='height:25px;'>Hospital</p></th>")
                sb.Append("<th align='left'><p style='height:25px;'>License</p></th>")
                sb.Append("<th align='left'><p style='height:25px;'>Expiry Date</p></th>")
                sb.Append("</tr></thead>")

                sb.Append("<tr>")
                Dim dr As DataRow
                For Each dr In dt.Select("", "")
                    sb.Append("<tr>")
                    sb.Append("<td align='right'><p style='height:25px;'>" & RowSl & "</p></td>")
                    If Not IsDBNull(dr("HOC_NAME")) Then
                        sb.Append("<td align='left'><p style='height:25px;'>" + StrConv(dr("HOC_NAME").ToString.Trim, VbStrConv.ProperCase, 0) + "</p></td>")
                    Else
                        sb.Append("<td align='left' style='padding-right: 1%;'><p style='height:25px;'></p></td>")
                    End If
                    ' The senderID value fills the column headed License and is converted to
                    ' proper case like the name.
                    If Not IsDBNull(dr("senderID")) Then
                        sb.Append("<td align='left'><p style='height:25px;'>" + StrConv(dr("senderID").ToString.Trim, VbStrConv.ProperCase, 0) + "</p></td>")
                    Else
                        sb.Append("<td align='left' style='padding-right: 1%;'><p style='height:25px;'></p></td>")
                    End If

                    If Not IsDBNull(dr("ExpDate")) Then
                        sb.Append("<td align='left' style='padding-right: 1%;'><p style='height:25px;'>" + objGenFun.GetDateString(dr("ExpDate"), "dd/MM/yyyy") + "</p></td>")
                    Else
                        sb.Append("<td align='left' style='padding-right: 1%;'><p style='height:25px;'></p></td>")
                    End If
                    sb.Append("</tr>")
                    If RowSl >= dt.Rows.Count Then
                        Exit For
                    End If
                    RowSl = RowSl + 1
                Next
                sb.Append("</table></div>")
            Else
                sb.Append("<div style='margin-top:10px' class='cssNoContent' style='' >Expiry Not Found.</div>")
            End If
        End If
        dictionary1 = New Dictionary(Of String, String)
        dictionary1.Add("Table", sb.ToString())
        dictionary1.Add("RowsCount", dt.Rows.Count)
        LoadExpiryHospital = dictionary1
    End Function
    ''' <summary>
    ''' Shows msg through the page's ShowError script as a warning, with msg placed inside single
    ''' quotes. It always returns True.
    ''' </summary>
    Function setalert(ByVal msg As String) As Boolean
        objGenFun.RunScript(Me, "ShowError('Warning','" & msg & "')", True)
        setalert = True
    End Function
    ''' <summary>
    ''' Moves one page forward. The incremented number is written to hidCurpage, and then
    ''' DrawDashboard clamps it to the last page and writes it back again.
    ''' </summary>
    Protected Sub btnNext_ServerClick(sender As Object, e As EventArgs)
        Dim objBLL As New InsuranceBLL
        ' The dashboard group comes from the first row returned for the session's UserCode and
        ' HoCode. With no row, nothing is redrawn.
        Dim dtUserDash As DataTable = objBLL.GetGroupCodeForUser(Session("UserCode"), Session("HoCode"))
        nDashPgCount = hidCurpage.Value
        nDashPgCount = nDashPgCount + 1
        hidCurpage.Value = nDashPgCount

        If IsNothing(dtUserDash) = False Then
            If dtUserDash.Rows.Count > 0 Then
                DrawDashboard(dtUserDash.Rows(0)("GRP_KEY"), "IN", nDashPgCount)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Moves one page back. This handler does not write hidCurpage itself; DrawDashboard writes the
    ''' clamped page, so going back from page 1 stays on page 1.
    ''' </summary>
    Protected Sub btnPrev_ServerClick(sender As Object, e As EventArgs)
        Dim objBLL As New InsuranceBLL
        Dim dtUserDash As DataTable = objBLL.GetGroupCodeForUser(Session("UserCode"), Session("HoCode"))
        nDashPgCount = hidCurpage.Value
        nDashPgCount = nDashPgCount - 1


        If IsNothing(dtUserDash) = False Then
            If dtUserDash.Rows.Count > 0 Then
                DrawDashboard(dtUserDash.Rows(0)("GRP_KEY"), "IN", nDashPgCount)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Number of widgets shown per dashboard page.
    ''' </summary>
    Private Const DashboardPageSize As Integer = 4

    ''' <summary>
    ''' Shows one page of the group's widgets: keeps the page number in hidCurpage and hands the
    ''' comma-separated widget list of that page to the page script.
    ''' </summary>
    Private Sub DrawDashboard(ByVal grpKey As String, ByVal typ As String, ByVal pageNo As Integer)
        Dim dt As DataTable = New InsuranceBLL().GetDashboardSettings(grpKey, typ)
        ' For example, 10 widget rows give Ceiling(2.5) = 3 pages. Zero rows still count as one
        ' page, so the clamp below always has a valid range.
        Dim pageCount As Integer = Math.Max(1, CInt(Math.Ceiling(dt.Rows.Count / DashboardPageSize)))
        ' A requested page of 5 with 3 pages becomes 3, and 0 becomes 1.
        pageNo = Math.Min(Math.Max(pageNo, 1), pageCount)
        Dim sArray As String = ""
        ' Page 3 of 10 rows runs ndash from 8 to Min(12, 10) - 1 = 9, so only the two remaining
        ' widgets are shown. With zero rows the loop does not run and the list is empty.
        For ndash As Integer = (pageNo - 1) * DashboardPageSize To Math.Min(pageNo * DashboardPageSize, dt.Rows.Count) - 1
            ' Each ID is followed by a comma, so the list handed to the script always ends with a
            ' trailing comma when it is not empty.
            sArray = sArray & dt.Rows(ndash)("DBC_UNIQUEID") & ","
        Next
        hidCurpage.Value = pageNo
        RunScript("showDashboard('" & sArray & "');")
    End Sub
    ''' <summary>
    ''' Returns the user's whole widget list without paging, as comma-terminated IDs in settings
    ''' order. When the user has no group row, dt stays empty and the result is an empty string.
    ''' </summary>
    <WebMethod()>
    Public Shared Function DrawDashboardNew(ByVal paramData As Dictionary(Of String, String)) As String
        Dim objGenFun As New GenFunction
        Dim dt As New DataTable
        objGenFun.CheckSession()
        Dim dtUserDash As DataTable = New InsuranceBLL().GetGroupCodeForUser(System.Web.HttpContext.Current.Session("UserCode"), System.Web.HttpContext.Current.Session("HoCode"))

        If IsNothing(dtUserDash) = False Then
            If dtUserDash.Rows.Count > 0 Then
                dt = New InsuranceBLL().GetDashboardSettings(dtUserDash.Rows(0)("GRP_KEY"), "IN")
            End If
        End If
        Dim sArray As String = ""
        For ndash As Integer = 0 To dt.Rows.Count - 1
            ' Only the fourteen IDs listed here are passed on; any other DBC_UNIQUEID is silently
            ' dropped. For example, InsProcedureStatus followed by an unlisted ID and then
            ' ExpDoctorDetails gives "InsProcedureStatus,ExpDoctorDetails,".
            Select Case dt.Rows(ndash)("DBC_UNIQUEID")
                Case "InsProcedureStatus"
                    sArray = sArray & "InsProcedureStatus" & ","
                Case "InsSurgeryStatus"
                    sArray = sArray & "InsSurgeryStatus" & ","
                Case "InsPreApprovalStatus"
                    sArray = sArray & "InsPreApprovalStatus" & ","
                Case "InsUploadedFilesStatus"
                    sArray = sArray & "InsUploadedFilesStatus" & ","
                Case "InsHoldedClaimBillStatus"
                    sArray = sArray & "InsHoldedClaimBillStatus" & ","
                Case "InsSubmittedClaimBIlls"
                    sArray = sArray & "InsSubmittedClaimBIlls" & ","
                Case "InsEclaimSubBillsDetails"
                    sArray = sArray & "InsEclaimSubBillsDetails" & ","
                Case "InsResubFilesStatus"
                    sArray = sArray & "InsResubFilesStatus" & ","
                Case "InsReimbursmentStatus"
                    sArray = sArray & "InsReimbursmentStatus" & ","
                Case "EMRRejectionDetails"
                    sArray = sArray & "EMRRejectionDetails" & ","
                Case "EMRRejectionSummary"
                    sArray = sArray & "EMRRejectionSummary" & ","
                Case "SpecialityRejection"
                    sArray = sArray & "SpecialityRejection" & ","
                Case "ExpDoctorDetails"
                    sArray = sArray & "ExpDoctorDetails" & ","
                Case "ExpHospitalDetails"
                    sArray = sArray & "ExpHospitalDetails" & ","

            End Select

        Next
        DrawDashboardNew = sArray
    End Function
End Class
