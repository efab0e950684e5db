' The insurance business layer that the dashboard's page methods read. Each member runs one query
' on PostgreSQL (tables in db/schema.sql) through the connection string named CAS in the config
' file, with every value passed as a parameter, and returns the columns its caller reads. A blank
' string argument, or "All", means no filter on that field.
Namespace Cylaza.Sysatro.CAS.Domain

    Public Class InsuranceBLL

        Private Const RequestColumns As String = " FROM ins_request WHERE req_type = @p0 AND req_date BETWEEN @p1 AND @p2" &
            " AND (@p3 = '' OR company_code = @p3) AND (@p4 = '' OR tpa_code = @p4) AND (@p5 = '' OR doctor_code = @p5)" &
            " AND (@p6 = '' OR dept_code = @p6) AND (@p7 = '' OR patient_code = @p7) ORDER BY req_date, req_id"

        Private Const RejectionFilter As String = " FROM rejection WHERE rej_date BETWEEN @p0 AND @p1" &
            " AND (@p2 = '' OR business_type = @p2) AND source = @p3 AND (@p4 = '' OR module_code = @p4)" &
            " AND (cardinality(@p5) = 0 OR clinic_code = ANY(@p5)) AND (cardinality(@p6) = 0 OR customer_code = ANY(@p6))" &
            " AND (cardinality(@p7) = 0 OR denial_code = ANY(@p7))"

        ''' <summary>
        ''' Runs the query with the values as parameters @p0, @p1, ... and returns the rows.
        ''' </summary>
        Private Function Query(ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
            Dim table As New DataTable
            Using connection As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("CAS").ConnectionString)
                Using command As New NpgsqlCommand(sql, connection)
                    For i As Integer = 0 To values.Length - 1
                        command.Parameters.AddWithValue("p" & i, If(values(i), DBNull.Value))
                    Next
                    Using adapter As New NpgsqlDataAdapter(command)
                        adapter.Fill(table)
                    End Using
                End Using
            End Using
            Return table
        End Function

        Private Function Filter(ByVal value As String) As String
            If value Is Nothing OrElse value.ToUpperInvariant() = "ALL" Then
                Return ""
            End If
            Return value
        End Function

        ''' <summary>
        ''' Turns a list the page has already quoted ('A','B') back into its values.
        ''' </summary>
        Private Function QuotedList(ByVal quoted As String) As String()
            If quoted Is Nothing OrElse quoted.Length < 2 Then
                Return New String() {}
            End If
            Return quoted.Substring(1, quoted.Length - 2).Split(New String() {"','"}, StringSplitOptions.None).Select(Function(v) v.Replace("''", "'")).ToArray()
        End Function

        Private Function Requests(ByVal requestType As String, ByVal statusColumn As String, ByVal fromDate As Date, ByVal toDate As Date, ByVal companyCode As String, ByVal tpaCode As String, ByVal doctorCode As String, ByVal departmentCode As String, ByVal patientCode As String) As DataTable
            Return Query("SELECT req_id, req_date, status AS " & statusColumn & RequestColumns, requestType, fromDate, toDate, Filter(companyCode), Filter(tpaCode), Filter(doctorCode), Filter(departmentCode), Filter(patientCode))
        End Function

        ''' <summary>
        ''' One row per reimbursement request, with 1 in the column of its status (REQ, chk, Ack, Ret).
        ''' </summary>
        Public Function GetReimbursmentRequests(ByVal fromDate As Date, ByVal toDate As Date) As DataTable
            Return Query("SELECT (status = 'R')::int AS REQ, (status = 'C')::int AS chk, (status = 'A')::int AS Ack, (status = 'T')::int AS Ret" & RequestColumns, "REIMB", fromDate, toDate, "", "", "", "", "")
        End Function

        ''' <summary>
        ''' Procedure requests with their INC_CLOSE status. listType and stage name the list the page
        ''' asks for; every list holds all requests in the range and the page counts each status from one.
        ''' </summary>
        Public Function GetProcedureRequests(ByVal fromDate As Date, ByVal toDate As Date, ByVal listType As String, ByVal companyCode As String, ByVal tpaCode As String, ByVal doctorCode As String, ByVal departmentCode As String, ByVal patientCode As String, ByVal stage As String) As DataTable
            Return Requests("PROC", "INC_CLOSE", fromDate, toDate, companyCode, tpaCode, doctorCode, departmentCode, patientCode)
        End Function

        ''' <summary>
        ''' Surgery requests with their INS_STATUS, listed as GetProcedureRequests lists them.
        ''' </summary>
        Public Function GetSurgeryRequests(ByVal listType As String, ByVal companyCode As String, ByVal tpaCode As String, ByVal doctorCode As String, ByVal departmentCode As String, ByVal fromDate As Date, ByVal toDate As Date, ByVal patientCode As String, ByVal stage As String) As DataTable
            Return Requests("SURG", "INS_STATUS", fromDate, toDate, companyCode, tpaCode, doctorCode, departmentCode, patientCode)
        End Function

        ''' <summary>
        ''' Pre-approval requests with their PREREQSTATUS; the page always asks for the whole list (PALL).
        ''' </summary>
        Public Function GetInsurancePreRequestList(ByVal fromDate As Date, ByVal toDate As Date, ByVal listType As String, ByVal companyCode As String) As DataTable
            Return Requests("PRE", "PREREQSTATUS", fromDate, toDate, companyCode, "", "", "", "")
        End Function

        ''' <summary>
        ''' Uploaded e-claim files (FILENAME, NETAMT, REC_COUNT, FSTATUS).
        ''' </summary>
        Public Function GetUploadedFilesEcliam(ByVal fromDate As Date, ByVal toDate As Date) As DataTable
            Return Query("SELECT file_name AS FILENAME, net_amt AS NETAMT, rec_count AS REC_COUNT, fstatus AS FSTATUS FROM eclaim_file WHERE upload_date BETWEEN @p0 AND @p1 ORDER BY upload_date, file_id", fromDate, toDate)
        End Function

        Public Function GetFileuploadedDetailsEcliam(ByVal fromDate As Date, ByVal toDate As Date) As DataTable
            Return GetUploadedFilesEcliam(fromDate, toDate)
        End Function

        ''' <summary>
        ''' One row per bill line (BILLNO, REJ, COPAY).
        ''' </summary>
        Public Function GetEClaimBIllSummary(ByVal fromDate As Date, ByVal toDate As Date, ByVal companyCode As String, ByVal tpaCode As String) As DataTable
            Return Query("SELECT bill_no AS BILLNO, rej AS REJ, copay AS COPAY FROM bill_line WHERE bill_date BETWEEN @p0 AND @p1 AND (@p2 = '' OR company_code = @p2) AND (@p3 = '' OR tpa_code = @p3) ORDER BY bill_no, line_no", fromDate, toDate, Filter(companyCode), Filter(tpaCode))
        End Function

        Private Function HeldClaims(ByVal resubmission As Boolean, ByVal fromDate As Date, ByVal toDate As Date, ByVal companyCode As String, ByVal tpaCode As String) As DataTable
            Return Query("SELECT claim_no, claim_date FROM held_claim WHERE resubmission = @p0 AND claim_date BETWEEN @p1 AND @p2 AND (@p3 = '' OR company_code = @p3) AND (@p4 = '' OR tpa_code = @p4) ORDER BY claim_date", resubmission, fromDate, toDate, Filter(companyCode), Filter(tpaCode))
        End Function

        ''' <summary>
        ''' One row per claim held back from submission.
        ''' </summary>
        Public Function GetSubmissionEclaim(ByVal fromDate As Date, ByVal toDate As Date, ByVal companyCode As String, ByVal tpaCode As String) As DataTable
            Return HeldClaims(False, fromDate, toDate, companyCode, tpaCode)
        End Function

        ''' <summary>
        ''' One row per claim held back from resubmission.
        ''' </summary>
        Public Function GetReSubmissionEclaim(ByVal fromDate As Date, ByVal toDate As Date, ByVal companyCode As String, ByVal tpaCode As String) As DataTable
            Return HeldClaims(True, fromDate, toDate, companyCode, tpaCode)
        End Function

        ''' <summary>
        ''' Submitted files with their bill count (BILLCOUNT) and amount (SubAmt).
        ''' </summary>
        Public Function GetSubmFilesDetails(ByVal fromDate As Date, ByVal toDate As Date) As DataTable
            Return Query("SELECT file_name, rec_count AS BILLCOUNT, net_amt AS SubAmt FROM eclaim_file WHERE upload_date BETWEEN @p0 AND @p1 ORDER BY upload_date, file_id", fromDate, toDate)
        End Function

        ''' <summary>
        ''' Rejected amount per denial code (denialcode, RejectedAmt) from one source, REM or BIL.
        ''' </summary>
        Public Function GetEMRRejctiondetail(ByVal fromDate As Date, ByVal toDate As Date, ByVal doctorCode As String, ByVal source As String) As DataTable
            Return Query("SELECT denial_code AS denialcode, SUM(rejected_amt) AS RejectedAmt FROM rejection WHERE rej_date BETWEEN @p0 AND @p1 AND (@p2 = '' OR doctor_code = @p2) AND source = @p3 GROUP BY denial_code ORDER BY denial_code", fromDate, toDate, Filter(doctorCode), source)
        End Function

        Private Function Setting(ByVal name As String) As String
            Dim table As DataTable = Query("SELECT setting_value FROM setting WHERE setting_name = @p0", name)
            Return If(table.Rows.Count > 0, table.Rows(0)(0).ToString(), "")
        End Function

        Public Function GetCurrencyNot() As String
            Return Setting("CURRENCY")
        End Function

        Public Function GetHospitalHOC() As String
            Return Setting("HOC")
        End Function

        ''' <summary>
        ''' Rejected share of the claimed amount per month (percentage, remdate as 'Mon YYYY') at one
        ''' rejection stage. The category and amount type the page passes are not filters here.
        ''' </summary>
        Private Function RejectionTrend(ByVal stage As String, ByVal fromDate As Date, ByVal toDate As Date, ByVal businessType As String, ByVal source As String, ByVal moduleCode As String, ByVal clinics As String, ByVal customers As String, ByVal denials As String) As DataTable
            Return Query("SELECT COALESCE(ROUND(100 * SUM(rejected_amt) / NULLIF(SUM(claim_amt), 0), 2), 0) AS percentage, to_char(date_trunc('month', rej_date), 'Mon YYYY') AS remdate" &
                RejectionFilter & " AND rej_stage = @p8 GROUP BY date_trunc('month', rej_date) ORDER BY date_trunc('month', rej_date)",
                fromDate, toDate, Filter(businessType), source, Filter(moduleCode), QuotedList(clinics), QuotedList(customers), QuotedList(denials), stage)
        End Function

        Public Function GetInitialRejctionTrenddetail(ByVal fromDate As Date, ByVal toDate As Date, ByVal businessType As String, ByVal source As String, ByVal category As String, ByVal moduleCode As String, ByVal clinics As String, ByVal customers As String, ByVal denials As String, ByVal amountType As String) As DataTable
            Return RejectionTrend("I", fromDate, toDate, businessType, source, moduleCode, clinics, customers, denials)
        End Function

        Public Function GetFinalRejctionTrenddetail(ByVal fromDate As Date, ByVal toDate As Date, ByVal businessType As String, ByVal source As String, ByVal category As String, ByVal moduleCode As String, ByVal clinics As String, ByVal customers As String, ByVal denials As String, ByVal amountType As String) As DataTable
            Return RejectionTrend("F", fromDate, toDate, businessType, source, moduleCode, clinics, customers, denials)
        End Function

        ''' <summary>
        ''' Amount finally rejected per month: column 0 the month ('Mon YYYY'), column 1 the amount.
        ''' </summary>
        Public Function GetNonRecoverableClaimSummery(ByVal fromDate As Date, ByVal toDate As Date, ByVal businessType As String, ByVal source As String, ByVal moduleCode As String, ByVal clinics As String, ByVal customers As String, ByVal denials As String) As DataTable
            Return Query("SELECT to_char(date_trunc('month', rej_date), 'Mon YYYY') AS month, SUM(rejected_amt) AS amount" &
                RejectionFilter & " AND rej_stage = 'F' GROUP BY date_trunc('month', rej_date) ORDER BY date_trunc('month', rej_date)",
                fromDate, toDate, Filter(businessType), source, Filter(moduleCode), QuotedList(clinics), QuotedList(customers), QuotedList(denials))
        End Function

        ''' <summary>
        ''' Doctors whose registration expires by the date.
        ''' </summary>
        Public Function GetDoctorExpiry(ByVal expiryDate As Date) As DataTable
            Return Query("SELECT doc_name AS DOC_NAME, spc_desc AS SPC_DESC, doc_regno AS DOC_REGNO, doc_mobile AS DOC_MOBILE, exp_date AS ExpDate FROM doctor WHERE exp_date <= @p0 ORDER BY exp_date, doc_name", expiryDate)
        End Function

        ''' <summary>
        ''' Licences of the hospital (all hospitals for a blank code) that expire by the date.
        ''' </summary>
        Public Function GetHospitalExpiry(ByVal expiryDate As Date, ByVal hospitalCode As String) As DataTable
            Return Query("SELECT hoc_name AS HOC_NAME, sender_id AS senderID, exp_date AS ExpDate FROM hospital WHERE exp_date <= @p0 AND (@p1 = '' OR hoc_code = @p1) ORDER BY exp_date, sender_id", expiryDate, Filter(hospitalCode))
        End Function

        Public Function GetGroupCodeForUser(ByVal userCode As String, ByVal hoCode As String) As DataTable
            Return Query("SELECT grp_key AS GRP_KEY FROM app_user WHERE user_code = @p0 AND ho_code = @p1", userCode, hoCode)
        End Function

        ''' <summary>
        ''' The group's widgets (DBC_UNIQUEID) on one module's dashboard, in display order.
        ''' </summary>
        Public Function GetDashboardSettings(ByVal groupKey As String, ByVal moduleCode As String) As DataTable
            Return Query("SELECT dbc_uniqueid AS DBC_UNIQUEID FROM dashboard_setting WHERE grp_key = @p0 AND module_code = @p1 ORDER BY display_order", groupKey, moduleCode)
        End Function

    End Class

End Namespace
