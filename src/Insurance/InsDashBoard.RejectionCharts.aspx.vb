Imports Cylaza.Sysatro.CAS.Domain
Imports CylazaFx40.Sysatro.CAS.Domain
Imports System.IO
Imports System.Text
Imports System.Web
Imports System.Web.Services
Imports System.Web.Script.Serialization
Imports System.Web.UI.WebControls

Partial Class Insurance_InsDashBoard
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Page method that returns chart XML comparing the billed net amount with the paid co-pay and
    ''' the rejected amounts for the date range. It is filtered by the DoCode request value and by
    ''' bill or remittance mode. Date errors and data failures are logged inside the Try, and the
    ''' caller receives whatever XML was built before the failure.
    ''' </summary>
    <WebMethod()>
    Public Shared Function LoadEMRRejectionSummaryChart(paramData As Dictionary(Of String, String)) As String
        Dim _GenFun As New GenFunction
        Dim _InsuranceBLL As Cylaza.Sysatro.CAS.Domain.InsuranceBLL
        _InsuranceBLL = New Cylaza.Sysatro.CAS.Domain.InsuranceBLL
        Dim _DtReceived As New DataTable
        Dim _strSql As New StringBuilder
        Dim _dateTo As DateTime
        Dim _fromDate As String
        Dim DoCode As String = ""
        ' DoCode is read from the request itself, not from paramData. HttpRequest.Item looks
        ' through the query string, form, cookies and server variables, and an absent value
        ' becomes an empty string.
        If IsNothing(HttpContext.Current.Request.Item("DoCode")) Then
            DoCode = ""
        Else
            DoCode = HttpContext.Current.Request.Item("DoCode").ToString
        End If
        Dim _dateFrom As DateTime
        Dim _toDate As String
        Dim _type As String
        ' These dictionary reads sit outside the Try, so a missing fromDate, toDate or type key
        ' raises KeyNotFoundException to the caller instead of being logged.
        _fromDate = paramData("fromDate")
        _toDate = paramData("toDate")
        _type = paramData("type")
        Dim TotalAmount, rejection, total As Object
        Try
            If _fromDate = "" Then
                _fromDate = Format(DateTime.Now, "dd/MM/yyyy")
            End If
            If _toDate = "" Then
                _toDate = Format(DateTime.Now, "dd/MM/yyyy")
            End If
            _GenFun.ConvertToDate(_fromDate, _dateFrom, "dd/MM/yyyy")
            _GenFun.ConvertToDate(_toDate, _dateTo, "dd/MM/yyyy")
            If _dateFrom > _dateTo Then
                Throw New Exception("From Date cannot be greater than To Date")
            End If
            Dim Type As String
            ' Only the exact, case-sensitive text "Remittance" selects REM; any other value,
            ' including an empty string, selects BIL.
            If _type = "Remittance" Then
                Type = "REM"
            Else
                Type = "BIL"
            End If
            _DtReceived = _InsuranceBLL.GetEMRRejctionSummary(_dateFrom, _dateTo, DoCode, Type)
            ' The graph header is appended before the row check so the data branch and the
            ' all-zero branch share it, and the single closing tag after the If closes either one.
            _strSql.Append("<graph xAxisName='From " & Format(_dateFrom, "dd/MMM/yyyy") & " To " & Format(_dateTo, "dd/MMM/yyyy") & "' yAxisName='Amount' labelDisplay='wrap' plotSpacePercent='35' baseFontSize='9' >")

            If _DtReceived.Rows.Count > 0 Then
                ' An empty filter sums Netamount over every returned row.
                TotalAmount = _DtReceived.Compute("SUM(Netamount)", "")
                If Not IsNothing(TotalAmount) Then
                    ' Compute returns Object, so this comparison relies on late binding, and the
                    ' drill-down link is attached only when the amount is above zero.
                    If TotalAmount > 0 Then
                        _strSql.Append("<set color='FF4500' name='Total Billed'  value='" & TotalAmount & "' toolText='" & TotalAmount & "' showName='0' link='j-LoadingRejectionReasonReport-RejectionS-All' />")
                    Else
                        _strSql.Append("<set color='FF4500' name='Total Billed'  value='" & TotalAmount & "' toolText='" & TotalAmount & "' showName='0' />")
                    End If
                End If
                Dim COPAY As Object = _DtReceived.Compute("SUM(Copay)", "")
                ' SUM over rows whose Copay values are all null gives DBNull, which is written as
                ' an explicit zero bar instead of being compared.
                If Not IsDBNull(COPAY) Then
                    If COPAY > 0 Then
                        _strSql.Append("<set color='FFA500' name='Total paid'  value='" & COPAY & "' toolText='" & COPAY & "' showName='0' link='j-LoadingRejectionReasonReport-RejectionS-All' />")
                    Else
                        _strSql.Append("<set color='FFA500' name='Total paid'  value='" & COPAY & "' toolText='" & COPAY & "' showName='0' />")
                    End If
                Else
                    _strSql.Append("<set color='FFA500' name='Total paid'  value='0' toolText='0' showName='0' />")
                End If
                ' Rows are split by Copay: rejected amounts on rows with zero Copay go to Fully
                ' Rejected and the rest go to Partial Rejection. Example: rows (Rej 50, Copay 0)
                ' and (Rej 20, Copay 30) give Fully Rejected 50 and Partial Rejection 20.
                rejection = _DtReceived.Compute("SUM(Rej)", "Copay=0")
                If Not IsDBNull(rejection) Then
                    If rejection > 0 Then
                        _strSql.Append("<set color='990033' name='Fully Rejected'  value='" & rejection & "' toolText='" & rejection & "' showName='0' link='j-LoadingRejectionReasonReport-RejectionS-All' />")
                    Else
                        _strSql.Append("<set color='990033' name='Fully Rejected'  value='" & rejection & "' toolText='" & rejection & "' showName='0' />")
                    End If
                Else
                    _strSql.Append("<set color='990033' name='Fully Rejected'  value='0' toolText='0' showName='0' />")
                End If
                ' When no row has a non-zero Copay, Compute returns DBNull and the else branch
                ' draws a zero bar.
                total = _DtReceived.Compute("SUM(Rej)", "Copay<>0")
                If Not IsDBNull(total) Then
                    If total > 0 Then
                        _strSql.Append("<set color='#BEF781' name='Partial Rejection'  value='" & total & "' toolText='" & total & "' showName='0' link='j-LoadingRejectionReasonReport-RejectionS-All' />")
                    Else
                        _strSql.Append("<set color='#BEF781' name='Partial Rejection'  value='" & total & "' toolText='" & total & "' showName='0' />")
                    End If
                Else
                    _strSql.Append("<set color='#BEF781' name='Partial Rejection'  value='0' toolText='0' showName='0' />")
                End If
            Else
                ' With no rows, the four bar names still appear at zero so the client always gets
                ' the same bars.
                _strSql.Append("<set color='FF4500' name='Total Billed'  value='0' toolText='Total Billed' showName='0' />")
                _strSql.Append("<set color='FFA500' name='Total paid'  value='0' toolText='Total paid' showName='0' />")
                _strSql.Append("<set color='990033' name='Fully Rejected'  value='0' toolText='Fully Rejected' showName='0' />")
                _strSql.Append("<set color='#BEF781' name='Partial Rejection'  value='0' toolText='Partial Rejection' showName='0' />")
            End If
            _strSql.Append("</graph>")
        Catch ex As Exception
            _GenFun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " & HttpContext.Current.Request.RawUrl(), ex, "", "")
        End Try
        Return _strSql.ToString()
    End Function
    ''' <summary>
    ''' Page method that returns one bar per speciality row with its rejected amount, followed by a
    ''' Total bar. The type key again selects REM or BIL before GetSpecialityRejection is called.
    ''' </summary>
    <WebMethod()>
    Public Shared Function LoadSpecialityBasedRejectionChart(paramData As Dictionary(Of String, String)) As String
        Dim _GenFun As New GenFunction
        Dim _InsuranceBLL As Cylaza.Sysatro.CAS.Domain.InsuranceBLL
        _InsuranceBLL = New Cylaza.Sysatro.CAS.Domain.InsuranceBLL
        Dim _DtApprove As New DataTable
        Dim _strSql As New StringBuilder
        Dim _dateTo As DateTime
        Dim _fromDate As String
        Dim _dateFrom As DateTime
        Dim _toDate As String
        Dim _type As String
        _fromDate = paramData("fromDate")
        _toDate = paramData("toDate")
        _type = paramData("type")
        Try
            If _fromDate = "" Then
                _fromDate = Format(DateTime.Now, "dd/MM/yyyy")
            End If
            If _toDate = "" Then
                _toDate = Format(DateTime.Now, "dd/MM/yyyy")
            End If
            _GenFun.ConvertToDate(_fromDate, _dateFrom, "dd/MM/yyyy")
            _GenFun.ConvertToDate(_toDate, _dateTo, "dd/MM/yyyy")
            If _dateFrom > _dateTo Then
                Throw New Exception("From Date cannot be greater than To Date")
            End If
            Dim Type As String
            If _type = "Remittance" Then
                Type = "REM"
            Else
                Type = "BIL"
            End If

            _DtApprove = _InsuranceBLL.GetSpecialityRejection(_dateFrom, _dateTo, Type)
            ' showValues='0' hides the numbers on the bars, leaving them in the tooltips.
            _strSql.Append("<graph  xAxisName='From " & Format(_dateFrom, "dd/MMM/yyyy") & " To " & Format(_dateTo, "dd/MMM/yyyy") & "' formatNumberScale='1'  yAxisName='Rejection'  showValues='0' labelDisplay='Rotate' slantLabels='1' baseFontSize='9'  >")
            If _DtApprove.Rows.Count > 0 Then

                For Each ROW1 As DataRow In _DtApprove.Rows
                    ' Only the speciality description is HTML-encoded, because it is free text
                    ' placed inside a single-quoted attribute. The link carries sp_code so a click
                    ' can open that speciality's rejection report.
                    _strSql.Append("<set name='" & HttpUtility.HtmlEncode(ROW1("Spc_desc").ToString.Trim) & "'  value='" & ROW1("RejectedAmt").ToString.Trim & "' toolText='" & StrConv(ROW1("RejectedAmt"), VbStrConv.ProperCase) & "' showName='0' link='j-LoadingRejectionReasonReport-RejectionSP-" & ROW1("sp_code").ToString.Trim & "' />")
                Next

                ' The Total bar is the sum of RejectedAmt over every row, so it equals the sum of
                ' the bars drawn above it; for example, rows of 120 and 80 give Total 200.
                Dim total As Object = _DtApprove.Compute("SUM(RejectedAmt)", "")

                _strSql.Append("<set name='Total'  value='" & total & "' toolText='" & StrConv(total, VbStrConv.ProperCase) & "' showName='0' link='j-LoadingRejectionReasonReport-RejectionSP-All' />")
                _strSql.Append("</graph>")
            Else
                ' The no-data branch draws a single zero Total bar and closes the graph itself,
                ' since the closing tag is written inside each branch here.
                _strSql.Append("<set name='Total'  value='0' toolText='0' showName='0' />")
                _strSql.Append("</graph>")
            End If

        Catch ex As Exception
            _GenFun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " & HttpContext.Current.Request.RawUrl(), ex, "", "")
        End Try
        Return _strSql.ToString()
    End Function
    ''' <summary>
    ''' Page method that returns the rejected amount per denial code for the range, with a Total bar
    ''' at the end. It is narrowed by the rejtype, module, clinic, customer and denial keys plus the
    ''' DoCode request value.
    ''' </summary>
    <WebMethod()>
    Public Shared Function LoadRejectionDetailsChart(paramData As Dictionary(Of String, String)) As String
        Dim _GenFun As New GenFunction
        Dim _InsuranceBLL As Cylaza.Sysatro.CAS.Domain.InsuranceBLL
        _InsuranceBLL = New Cylaza.Sysatro.CAS.Domain.InsuranceBLL
        Dim _DtApprove As New DataTable
        Dim _strSql As New StringBuilder
        Dim _dateTo As DateTime
        Dim _fromDate As String
        Dim _dateFrom As DateTime
        Dim _toDate As String
        Dim rejType As String
        Dim _type As String
        Dim clinic As String
        Dim customer As String
        _fromDate = paramData("fromDate")
        _toDate = paramData("toDate")
        _type = paramData("type")
        ' The module key feeds clinic and the clinic key feeds client. Both go to
        ' GetRejctiondetail in separate argument positions, so the two must not be swapped.
        rejType = paramData("rejtype")
        clinic = paramData("module")
        customer = paramData("customer")
        Dim denial As String = paramData("denial")
        Dim client As String = paramData("clinic")
        Dim DoCode As String = ""
        If IsNothing(HttpContext.Current.Request.Item("DoCode")) Then
            DoCode = ""
        Else
            DoCode = HttpContext.Current.Request.Item("DoCode").ToString
        End If

        Try
            If _fromDate = "" Then
                _fromDate = Format(DateTime.Now, "dd/MM/yyyy")
            End If
            If _toDate = "" Then
                _toDate = Format(DateTime.Now, "dd/MM/yyyy")
            End If
            _GenFun.ConvertToDate(_fromDate, _dateFrom, "dd/MM/yyyy")
            _GenFun.ConvertToDate(_toDate, _dateTo, "dd/MM/yyyy")
            If _dateFrom > _dateTo Then
                Throw New Exception("From Date cannot be greater than To Date")
            End If
            Dim Type As String
            If _type = "Remittance" Then
                Type = "REM"
            Else
                Type = "BIL"
            End If

            ' A customer value of "All" or an empty one means no customer filter and is passed as
            ' an empty string.
            If (customer <> "" And customer <> "All") Then
                ' Turns a comma-separated list into a quoted list. Single quotes are doubled first
                ' so the quotes added around commas are not doubled too. Example: A,O'B becomes
                ' A,O''B, then A','O''B, and the two Inserts wrap it to 'A','O''B'.
                customer = customer.Replace("'", "''").Replace(",", "','")
                customer = customer.Insert(0, "'")
                Dim len As Integer = customer.Length
                customer = customer.Insert(len, "'")
            Else
                customer = ""
            End If
            ' Unlike customer, denial and client have no All case. Any non-empty value, including
            ' the text All, is quoted the same way, and an empty value stays empty.
            If denial <> "" Then
                denial = denial.Replace("'", "''").Replace(",", "','")
                denial = denial.Insert(0, "'")
                Dim len As Integer = denial.Length
                denial = denial.Insert(len, "'")
            End If
            If client <> "" Then
                client = client.Replace("'", "''").Replace(",", "','")
                client = client.Insert(0, "'")
                Dim len As Integer = client.Length
                client = client.Insert(len, "'")
            End If

            ' rejType is passed unchanged to the query and is also embedded in every drill-down
            ' link below.
            _DtApprove = _InsuranceBLL.GetRejctiondetail(_dateFrom, _dateTo, DoCode, Type, rejType, clinic, client, customer, denial)
            _strSql.Append("<graph  xAxisName='From " & Format(_dateFrom, "dd/MMM/yyyy") & " To " & Format(_dateTo, "dd/MMM/yyyy") & "' yAxisName='Rejection'  showValues='1' rotatevalues='1' placevaluesinside='0' labelDisplay='rotate' slantLabels='1' baseFontSize='9'  >")
            If _DtApprove.Rows.Count > 0 Then

                For Each ROW1 As DataRow In _DtApprove.Rows
                    Dim rejectedAmt As String = ROW1("RejectedAmt").ToString.Trim
                    Dim denialcode As String = ROW1("denialcode").ToString.Trim
                    ' MNEC, NCOV and CODE are drawn in the FF4500 colour, and every other denial
                    ' code uses 2E86C1. The match is on the trimmed code and is case-sensitive.
                    If ROW1("denialcode").ToString.Trim = "MNEC" Or ROW1("denialcode").ToString.Trim = "NCOV" Or ROW1("denialcode").ToString.Trim = "CODE" Then

                        _strSql.Append("<set color='FF4500' name='" & denialcode & "'   value='" & rejectedAmt & "' toolText='" & StrConv(ROW1("RejectedAmt"), VbStrConv.ProperCase) & "' showName='0'  link='j-LoadingRejectionReasonReport-RejectionIn-" & ROW1("denialcode").ToString.Trim & "-" & rejType & "' />")
                    Else

                        _strSql.Append("<set color='#2E86C1' name='" & denialcode & "'  value='" & rejectedAmt & "' toolText='" & StrConv(ROW1("RejectedAmt"), VbStrConv.ProperCase) & "' showName='0'  link='j-LoadingRejectionReasonReport-RejectionIn-" & ROW1("denialcode").ToString.Trim & "-" & rejType & "' />")
                    End If

                Next

                ' The total skips rows with a null denialcode, although those rows still get a bar
                ' above. For example, MNEC 100 plus a null-code row of 40 gives Total 100.
                Dim total As Object = _DtApprove.Compute("SUM(RejectedAmt)", "denialcode is not Null")

                ' The Total link uses All in place of a denial code so the report opens for every
                ' code with the same rejType.
                _strSql.Append("<set name='Total'  value='" & total & "' toolText='" & StrConv(total, VbStrConv.ProperCase) & "' showName='0' link='j-LoadingRejectionReasonReport-RejectionIn-All-" & rejType & " ' />")
                _strSql.Append("</graph>")
            Else
                _strSql.Append("<set name='Total'  value='0' toolText='0' showName='0' />")
                _strSql.Append("</graph>")
            End If

        Catch ex As Exception
            _GenFun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " & HttpContext.Current.Request.RawUrl(), ex, "", "")
        End Try
        Return _strSql.ToString()
    End Function

End Class
