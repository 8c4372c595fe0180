Imports System.Text.RegularExpressions

Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' The insurance queries behind the dashboard. Each returns the rows and columns its page
    ''' method reads; dates are Date and every value is bound as a parameter.
    ''' </summary>
    Public Class InsuranceBLL
        Private objDb As New ClassDbFunctions

        ''' <summary>
        ''' The dashboard group(s) of the user at that head office, as GRP_KEY.
        ''' </summary>
        Public Function GetGroupCodeForUser(ByVal sUserCode As String, ByVal sHoCode As String) As DataTable
            Return objDb.GetDataTable("SELECT grp_key AS ""GRP_KEY"" FROM user_dashboard_group WHERE user_code = @user AND ho_code = @hoc ORDER BY grp_key", "user", sUserCode, "hoc", sHoCode)
        End Function

        ''' <summary>
        ''' One row a panel of the group in the module, in display order.
        ''' </summary>
        Public Function GetDashboardSettings(ByVal GrpCode As Object, ByVal ModuleName As String) As DataTable
            Return objDb.GetDataTable("SELECT c.db_code AS ""DB_CODE"", c.dbc_uniqueid AS ""DBC_UNIQUEID"", c.dbc_displayname AS ""DBC_DISPLAYNAME"", c.dbc_dashboardnote AS ""DBC_DASHBOARDNOTE"", c.graphdimension AS ""GRAPHDIMENSION"", c.graphtype AS ""GRAPHTYPE"" FROM dashboard_group_panel g JOIN dashboard_catalogue c ON c.db_code = g.db_code WHERE g.grp_key = @grp AND c.module = @module ORDER BY g.display_order", "grp", CStr(GrpCode), "module", ModuleName)
        End Function

        ''' <summary>
        ''' This installation's head-office code, from the hospital settings row.
        ''' </summary>
        Public Function GetHospitalHOC() As String
            Return CStr(objDb.GetDataTable("SELECT ho_code FROM hospital_settings").Rows(0)(0))
        End Function

        ''' <summary>
        ''' A row per licence of the head office that had expired before the day of dDate.
        ''' </summary>
        Public Function GetHospitalExpiryalert(ByVal dDate As Date, ByVal sHoCode As String) As DataTable
            Return objDb.GetDataTable("SELECT hoc_name, sender_id, exp_date FROM hospital_licence WHERE hoc_code = @hoc AND exp_date < CAST(@date AS date)", "hoc", sHoCode, "date", dDate)
        End Function

        ''' <summary>
        ''' Licences of the head office expiring on or before the day of dDate.
        ''' </summary>
        Public Function GetHospitalExpiry(ByVal dDate As Date, ByVal sHoCode As String) As DataTable
            Return objDb.GetDataTable("SELECT hoc_name AS ""HOC_NAME"", sender_id AS ""senderID"", exp_date AS ""ExpDate"" FROM hospital_licence WHERE hoc_code = @hoc AND exp_date <= CAST(@date AS date) ORDER BY exp_date", "hoc", sHoCode, "date", dDate)
        End Function

        ''' <summary>
        ''' Doctors whose registration expires before the day of dDate.
        ''' </summary>
        Public Function GetDoctorExpiry(ByVal dDate As Date) As DataTable
            Return objDb.GetDataTable("SELECT d.doc_name AS ""DOC_NAME"", s.spc_desc AS ""SPC_DESC"", d.doc_regno AS ""DOC_REGNO"", d.doc_mobile AS ""DOC_MOBILE"", d.reg_exp_date AS ""ExpDate"" FROM doctor d LEFT JOIN speciality s ON s.sp_code = d.sp_code WHERE d.reg_exp_date < CAST(@date AS date) ORDER BY d.reg_exp_date", "date", dDate)
        End Function

        ''' <summary>
        ''' A row per reimbursement request in the range, with 1 in the column of the stage it is at.
        ''' </summary>
        Public Function GetReimbursmentRequests(ByVal dFrom As Date, ByVal dTo As Date) As DataTable
            Return objDb.GetDataTable("SELECT (stage = 'REQ')::int AS ""REQ"", (stage = 'CHK')::int AS ""chk"", (stage = 'ACK')::int AS ""Ack"", (stage = 'RET')::int AS ""Ret"" FROM reimbursement_request WHERE req_date BETWEEN @from AND @to", "from", dFrom, "to", dTo)
        End Function

        ' The queue and filter arguments of the three request lists below filter nothing: the page
        ' counts each status from the rows it gets, so every list holds all requests of the range.

        ''' <summary>
        ''' A row per procedure pre-authorisation in the range, with its status INC_CLOSE.
        ''' </summary>
        Public Function GetProcedureRequests(ByVal dFrom As Date, ByVal dTo As Date, ByVal ParamArray sQueueArgs() As String) As DataTable
            Return objDb.GetDataTable("SELECT req_no, inc_close AS ""INC_CLOSE"" FROM procedure_request WHERE req_date BETWEEN @from AND @to", "from", dFrom, "to", dTo)
        End Function

        ''' <summary>
        ''' A row per surgery request in the range, with its status INS_STATUS.
        ''' </summary>
        Public Function GetSurgeryRequests(ByVal sQueue As String, ByVal sFilter1 As String, ByVal sFilter2 As String, ByVal sFilter3 As String, ByVal sFilter4 As String, ByVal dFrom As Date, ByVal dTo As Date, ByVal sFilter5 As String, ByVal sFilter6 As String) As DataTable
            Return objDb.GetDataTable("SELECT req_no, ins_status AS ""INS_STATUS"" FROM surgery_request WHERE req_date BETWEEN @from AND @to", "from", dFrom, "to", dTo)
        End Function

        ''' <summary>
        ''' A row per pre-approval request in the range, with its status PREREQSTATUS.
        ''' </summary>
        Public Function GetInsurancePreRequestList(ByVal dFrom As Date, ByVal dTo As Date, ByVal sQueue As String, ByVal sFilter As String) As DataTable
            Return objDb.GetDataTable("SELECT req_no, prereq_status AS ""PREREQSTATUS"" FROM pre_request WHERE req_date BETWEEN @from AND @to", "from", dFrom, "to", dTo)
        End Function

        ''' <summary>
        ''' A row per claim file uploaded in the range; FSTATUS '1' marks a resubmission.
        ''' </summary>
        Public Function GetUploadedFilesEcliam(ByVal dFrom As Date, ByVal dTo As Date) As DataTable
            Return objDb.GetDataTable("SELECT file_name AS ""FILENAME"", fstatus AS ""FSTATUS"", netamt AS ""NETAMT"", rec_count AS ""REC_COUNT"" FROM eclaim_file WHERE upload_date BETWEEN @from AND @to", "from", dFrom, "to", dTo)
        End Function

        ''' <summary>
        ''' The same rows, for the resubmitted-files chart.
        ''' </summary>
        Public Function GetFileuploadedDetailsEcliam(ByVal dFrom As Date, ByVal dTo As Date) As DataTable
            Return GetUploadedFilesEcliam(dFrom, dTo)
        End Function

        ''' <summary>
        ''' A row per submitted claim file in the range: its bill count and submitted amount.
        ''' </summary>
        Public Function GetSubmFilesDetails(ByVal dFrom As Date, ByVal dTo As Date) As DataTable
            Return objDb.GetDataTable("SELECT rec_count AS ""BILLCOUNT"", netamt AS ""SubAmt"" FROM eclaim_file WHERE fstatus <> '1' AND upload_date BETWEEN @from AND @to", "from", dFrom, "to", dTo)
        End Function

        ''' <summary>
        ''' A row per bill held back from submission in the range, for the company and TPA where
        ''' given ("" or ALL: every one).
        ''' </summary>
        Public Function GetSubmissionEclaim(ByVal dFrom As Date, ByVal dTo As Date, ByVal sCompany As String, ByVal sTpaCode As String) As DataTable
            Return GetHeldBills(False, dFrom, dTo, sCompany, sTpaCode)
        End Function

        ''' <summary>
        ''' The same for bills held back from resubmission.
        ''' </summary>
        Public Function GetReSubmissionEclaim(ByVal dFrom As Date, ByVal dTo As Date, ByVal sCompany As String, ByVal sTpaCode As String) As DataTable
            Return GetHeldBills(True, dFrom, dTo, sCompany, sTpaCode)
        End Function

        Private Function GetHeldBills(ByVal bResubmission As Boolean, ByVal dFrom As Date, ByVal dTo As Date, ByVal sCompany As String, ByVal sTpaCode As String) As DataTable
            Return objDb.GetDataTable("SELECT bill_no FROM held_bill WHERE resubmission = @resub AND bill_date BETWEEN @from AND @to AND (upper(@company) IN ('', 'ALL') OR company_code = @company) AND (upper(@tpa) IN ('', 'ALL') OR tpa_code = @tpa)", "resub", bResubmission, "from", dFrom, "to", dTo, "company", sCompany, "tpa", sTpaCode)
        End Function

        ''' <summary>
        ''' A row per claim line billed in the range, with what its latest remittance rejected
        ''' (REJ) and paid (COPAY). The two filter arguments filter nothing here.
        ''' </summary>
        Public Function GetEClaimBIllSummary(ByVal dFrom As Date, ByVal dTo As Date, ByVal sFilter1 As String, ByVal sFilter2 As String) As DataTable
            Return objDb.GetDataTable("SELECT bill_no AS ""BILLNO"", rejected AS ""REJ"", paid AS ""COPAY"" FROM claim_remittance WHERE is_final AND bill_date BETWEEN @from AND @to", "from", dFrom, "to", dTo)
        End Function

        ''' <summary>
        ''' Rejected amount at the latest remittance, summed by denial code.
        ''' </summary>
        Public Function GetEMRRejctiondetail(ByVal dFrom As Date, ByVal dTo As Date, ByVal sDoCode As String, ByVal sType As String) As DataTable
            Return GetRejctiondetail(dFrom, dTo, sDoCode, sType, "Final", "", "", "", "")
        End Function

        ''' <summary>
        ''' A row per claim line with its latest remittance: billed, paid and rejected.
        ''' </summary>
        Public Function GetEMRRejctionSummary(ByVal dFrom As Date, ByVal dTo As Date, ByVal sDoCode As String, ByVal sType As String) As DataTable
            Return GetClaimRemittances("SELECT net_amount AS ""Netamount"", paid AS ""Copay"", rejected AS ""Rej"" FROM claim_remittance WHERE is_final AND {0}", dFrom, dTo, sDoCode, sType, "", "", "", "")
        End Function

        ''' <summary>
        ''' Rejected amount at the latest remittance, summed by the speciality of the doctor.
        ''' </summary>
        Public Function GetSpecialityRejection(ByVal dFrom As Date, ByVal dTo As Date, ByVal sType As String) As DataTable
            Return GetClaimRemittances("SELECT spc_desc AS ""Spc_desc"", sp_code, sum(rejected) AS ""RejectedAmt"" FROM claim_remittance WHERE is_final AND rejected > 0 AND {0} GROUP BY sp_code, spc_desc ORDER BY spc_desc", dFrom, dTo, "", sType, "", "", "", "")
        End Function

        ''' <summary>
        ''' Rejected amount summed by denial code, at the first remittance of each claim line
        ''' (sRejType "Initial") or at its latest ("Final").
        ''' </summary>
        Public Function GetRejctiondetail(ByVal dFrom As Date, ByVal dTo As Date, ByVal sDoCode As String, ByVal sType As String, ByVal sRejType As String, ByVal sModule As String, ByVal sClinics As String, ByVal sCustomers As String, ByVal sDenials As String) As DataTable
            Return GetClaimRemittances("SELECT denial_code AS ""denialcode"", sum(rejected) AS ""RejectedAmt"" FROM claim_remittance WHERE " & If(sRejType = "Initial", "is_initial", "is_final") & " AND rejected > 0 AND {0} GROUP BY denial_code ORDER BY denial_code", dFrom, dTo, sDoCode, sType, sModule, sClinics, sCustomers, sDenials)
        End Function

        ''' <summary>
        ''' By month, the rejected amount at the first remittance as a percentage of the billed
        ''' ("Claim Amount") or paid ("Credit Amount") amount.
        ''' </summary>
        Public Function GetInitialRejctionTrenddetail(ByVal dFrom As Date, ByVal dTo As Date, ByVal sDoCode As String, ByVal sType As String, ByVal sRejType As String, ByVal sModule As String, ByVal sClinics As String, ByVal sCustomers As String, ByVal sDenials As String, ByVal sAmountType As String) As DataTable
            Return GetRejectionTrend("is_initial", dFrom, dTo, sDoCode, sType, sModule, sClinics, sCustomers, sDenials, sAmountType)
        End Function

        ''' <summary>
        ''' The same at the latest remittance.
        ''' </summary>
        Public Function GetFinalRejctionTrenddetail(ByVal dFrom As Date, ByVal dTo As Date, ByVal sDoCode As String, ByVal sType As String, ByVal sRejType As String, ByVal sModule As String, ByVal sClinics As String, ByVal sCustomers As String, ByVal sDenials As String, ByVal sAmountType As String) As DataTable
            Return GetRejectionTrend("is_final", dFrom, dTo, sDoCode, sType, sModule, sClinics, sCustomers, sDenials, sAmountType)
        End Function

        Private Function GetRejectionTrend(ByVal sRemittance As String, ByVal dFrom As Date, ByVal dTo As Date, ByVal sDoCode As String, ByVal sType As String, ByVal sModule As String, ByVal sClinics As String, ByVal sCustomers As String, ByVal sDenials As String, ByVal sAmountType As String) As DataTable
            Dim sBase As String = If(sAmountType = "Credit Amount", "paid", "net_amount")
            Return GetClaimRemittances("SELECT to_char(min({1}), 'Mon YYYY') AS remdate, coalesce(round(100 * sum(rejected) / nullif(sum(" & sBase & "), 0), 1), 0) AS percentage FROM claim_remittance WHERE " & sRemittance & " AND {0} GROUP BY date_trunc('month', {1}) ORDER BY date_trunc('month', {1})", dFrom, dTo, sDoCode, sType, sModule, sClinics, sCustomers, sDenials)
        End Function

        ''' <summary>
        ''' By month (column 0), the amount still rejected after the latest remittance (column 1).
        ''' </summary>
        Public Function GetNonRecoverableClaimSummery(ByVal dFrom As Date, ByVal dTo As Date, ByVal sDoCode As String, ByVal sType As String, ByVal sModule As String, ByVal sClinics As String, ByVal sCustomers As String, ByVal sDenials As String) As DataTable
            Return GetClaimRemittances("SELECT to_char(min({1}), 'Mon YYYY') AS remdate, sum(rejected) AS amount FROM claim_remittance WHERE is_final AND rejected > 0 AND {0} GROUP BY date_trunc('month', {1}) ORDER BY date_trunc('month', {1})", dFrom, dTo, sDoCode, sType, sModule, sClinics, sCustomers, sDenials)
        End Function

        ''' <summary>
        ''' Runs a query on claim_remittance whose {0} is the shared filter and {1} the date that
        ''' sType names: "REM" the remittance date, else the bill date. The filter keeps that date
        ''' in the range, the doctor, the module (All, OP or IP) and the clinic, customer and denial
        ''' category lists where given ("" or All: every one).
        ''' </summary>
        Private Function GetClaimRemittances(ByVal sSql As String, ByVal dFrom As Date, ByVal dTo As Date, ByVal sDoCode As String, ByVal sType As String, ByVal sModule As String, ByVal sClinics As String, ByVal sCustomers As String, ByVal sDenials As String) As DataTable
            Dim sDate As String = If(sType = "REM", "rem_date", "bill_date")
            Dim sFilter As String = sDate & " BETWEEN @from AND @to AND (@doctor = '' OR doc_code = @doctor) AND (upper(@module) IN ('', 'ALL') OR module = @module) AND (cardinality(@clinics) = 0 OR mh_code = ANY(@clinics)) AND (cardinality(@customers) = 0 OR cu_code = ANY(@customers)) AND (cardinality(@denials) = 0 OR category = ANY(@denials))"
            Return objDb.GetDataTable(String.Format(sSql, sFilter, sDate), "from", dFrom, "to", dTo, "doctor", If(sDoCode, ""), "module", If(sModule, ""), "clinics", SplitQuotedList(sClinics), "customers", SplitQuotedList(sCustomers), "denials", SplitQuotedList(sDenials))
        End Function

        ''' <summary>
        ''' The page quotes the clinic, customer and denial lists for SQL IN ('A','B'); this splits
        ''' such a list back into its values (a doubled quote is one quote), "" into none.
        ''' </summary>
        Private Shared Function SplitQuotedList(ByVal sList As String) As String()
            Return (From m As Match In Regex.Matches(If(sList, ""), "'((?:[^']|'')*)'") Select m.Groups(1).Value.Replace("''", "'")).ToArray()
        End Function

        ''' <summary>
        ''' The clinics of this installation.
        ''' </summary>
        Public Function GetMultiHospital() As DataTable
            Return objDb.GetDataTable("SELECT mhcode, clinicname FROM multi_hospital ORDER BY clinicname")
        End Function

        ''' <summary>
        ''' The insurance customers; the three filter arguments filter nothing here.
        ''' </summary>
        Public Function GetCustomer(ByVal sFilter1 As String, ByVal sFilter2 As String, ByVal sFilter3 As String) As DataTable
            Return objDb.GetDataTable("SELECT cu_code, cuc_name FROM customer ORDER BY cuc_name")
        End Function

        ''' <summary>
        ''' The denial categories.
        ''' </summary>
        Public Function GetDenialCategory() As DataTable
            Return objDb.GetDataTable("SELECT DISTINCT category FROM denial ORDER BY category")
        End Function
    End Class
End Namespace

Namespace Cylaza.Sysatro.CAS.Domain

    ''' <summary>
    ''' The same insurance queries under the name that some of the page's files use.
    ''' </summary>
    Public Class InsuranceBLL
        Inherits Cylaza.Mediware.CAS.Domain.InsuranceBLL
    End Class
End Namespace
