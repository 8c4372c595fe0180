Imports System.Web.Services
Imports System.Web.Script.Services

Imports System.Text
Imports System.IO
Imports System.Data.SqlClient

Partial Class Insurance_InsDashBoard
    Inherits System.Web.UI.Page

    <WebMethod()>
    Public Shared Function LoadRejectionTrendDetailsChart(ByVal paramData As Dictionary(Of String, String)) As String
        Dim objGenFun As New GenFunction
        Dim objInsBLL As New Cylaza.Mediware.CAS.Domain.InsuranceBLL
        Dim dsINS As New DataTable
        Dim sb As New Text.StringBuilder
        Dim fromDate, ToDate As DateTime
        ' Each of these nine keys must be present. The dictionary indexer throws outside the Try,
        ' so a missing key reaches the caller unlogged instead of producing an empty string.
        Dim strFromDate As String = paramData("fromDate")
        Dim strToDate As String = paramData("toDate")
        Dim strType As String = paramData("type")
        Dim rejtype As String = paramData("rejtype")
        Dim module1 As String = paramData("module")
        Dim cust1 As String = paramData("customer")
        Dim denial As String = paramData("denial")
        Dim clinic As String = paramData("clinic")
        Dim Amountline As String = paramData("amounttype")
        Dim strRemType As String = ""
        Dim docode As String = ""
        ' DoCode is read from the request (query string, form, cookies or server variables), not
        ' from paramData. When it is absent, an empty code is passed to the trend query.
        If IsNothing(HttpContext.Current.Request("DoCode")) Then
            docode = ""
        Else
            docode = HttpContext.Current.Request("DoCode").ToString
        End If
        Try
            ' An empty date falls back to today in the dd/MM/yyyy form that ConvertToDate expects,
            ' so omitting both dates asks for a single day.
            If strFromDate = "" Then
                strFromDate = Format(Date.Now, "dd/MM/yyyy")
            End If
            If strToDate = "" Then
                strToDate = Format(Date.Now, "dd/MM/yyyy")
            End If
            objGenFun.ConvertToDate(strFromDate, fromDate, "dd/MM/yyyy")
            objGenFun.ConvertToDate(strToDate, ToDate, "dd/MM/yyyy")
            ' This runs after defaulting, so a lone from date later than today is rejected. The
            ' exception is caught below and the method returns an empty string, since nothing has
            ' been appended yet.
            If fromDate > ToDate Then
                Throw New Exception("From Date cannot be greater than To Date")
            End If
            ' Only the exact value "Remittance" selects "REM". Every other value, including empty,
            ' selects "BIL".
            If strType = "Remittance" Then
                strRemType = "REM"
            Else
                strRemType = "BIL"
            End If
            ' Turns a comma list into a quoted SQL-style list, with embedded quotes doubled first.
            ' For example, A,B becomes 'A','B' and O'N becomes 'O''N'. Empty or "All" becomes
            ' empty, which the query receives as no customer value.
            If cust1 <> "" And cust1 <> "All" Then
                cust1 = cust1.Replace("'", "''")
                cust1 = cust1.Replace(",", "','")
                cust1 = cust1.Insert(0, "'")
                Dim len As Integer = cust1.Length
                cust1 = cust1.Insert(len, "'")
            Else
                cust1 = ""
            End If
            ' Denial codes and clinics get the same quoting but have no "All" case. An empty value
            ' stays empty and a single value such as X becomes 'X'.
            If denial <> "" Then
                denial = denial.Replace("'", "''")
                denial = denial.Replace(",", "','")
                denial = denial.Insert(0, "'")
                Dim len As Integer = denial.Length
                denial = denial.Insert(len, "'")
            End If
            If clinic <> "" Then
                clinic = clinic.Replace("'", "''")
                clinic = clinic.Replace(",", "','")
                clinic = clinic.Insert(0, "'")
                Dim len As Integer = clinic.Length
                clinic = clinic.Insert(len, "'")
            End If

            ' rejtype picks the query. Any value other than "Initial" or "Final" leaves dsINS as
            ' the empty table created above, so the chart falls through to the single zero Total
            ' bar.
            If rejtype = "Initial" Then
                dsINS = objInsBLL.GetInitialRejctionTrenddetail(fromDate, ToDate, docode, strRemType, rejtype, module1, clinic, cust1, denial, Amountline)
            ElseIf rejtype = "Final" Then
                dsINS = objInsBLL.GetFinalRejctionTrenddetail(fromDate, ToDate, docode, strRemType, rejtype, module1, clinic, cust1, denial, Amountline)
            End If
            ' avg collects the sum of the rounded bar values and cnt counts the bars, for the Avg
            ' bar appended after the loop.
            Dim avg As Double = 0.0
            Dim cnt As Integer = 0
            Dim value As Double = 0.0
            ' numberSuffix makes the chart show each value as a percentage. The axis caption
            ' repeats the validated range in dd/MMM/yyyy form.
            sb.Append("<graph  xAxisName='From " & Format(fromDate, "dd/MMM/yyyy") & " To " & Format(ToDate, "dd/MMM/yyyy") & "' formatNumberScale='1' numberSuffix='%'  yAxisName='Rejection'  showValues='1' rotatevalues='0'  labelDisplay='Rotate' slantLabels='1' baseFontSize='9'  >")
            If dsINS.Rows.Count > 0 Then
                For Each dr As DataRow In dsINS.Rows
                    ' The percentage is turned into text, parsed, formatted to one decimal and
                    ' converted back to Double. For example, 12.34 becomes "12.3" and then 12.3,
                    ' so both the bar and the average use the rounded figure.
                    value = Format(Double.Parse(StrConv(dr("percentage"), vbProperCase)), "#0.0")
                    ' The bar label is the first three characters of the trimmed remdate. A
                    ' remdate shorter than three characters makes Substring throw, and the catch
                    ' then returns the XML built so far.
                    Dim txtDate As String = dr("remdate").ToString.Trim.Substring(0, 3)
                    ' Initial and Final bars differ only in colour. Both links carry rejtype and
                    ' the full trimmed remdate, so the drill-down opens that period's report for
                    ' the same rejection type.
                    If rejtype = "Initial" Then
                        sb.Append("<set color='FF4500' name='" & txtDate & "'  value='" & value & "' toolText='" & value & "%' showName='0' link='j-LoadingRejectionReasonReport-RejectionT-" + rejtype + "-" + dr("remdate").ToString.Trim + "' />")
                    ElseIf rejtype = "Final" Then
                        sb.Append("<set color='#2E86C1' name='" & txtDate & "'  value='" & value & "' toolText='" & value & "%' showName='0' link='j-LoadingRejectionReasonReport-RejectionT-" + rejtype + "-" + dr("remdate").ToString.Trim + "'  />")
                    End If
                    avg += value
                    cnt += 1
                Next
                Dim avgstr As String
                ' cnt is at least 1 here because this branch needs rows. For example, bars of
                ' 10.0, 20.0 and 25.0 sum to 55.0, and 55 / 3 = 18.333, which is shown as "18.3".
                avgstr = Format(avg / cnt, "#0.0")
                ' The Avg bar links to the all-codes rejection report and not to a single period.
                sb.Append("<set name='Avg'  value='" & avgstr & "' toolText='" & avgstr & "' showName='0' link='j-LoadingRejectionReasonReport-RejectionD-All' />")
                sb.Append("</graph>")
            Else
                ' With no rows, the graph has one zero Total bar and no link.
                sb.Append("<set name='Total'  value='0' toolText='0' showName='0' />")
                sb.Append("</graph>")
            End If
        Catch objExp As Exception
            ' The exception is only logged, so the caller gets whatever XML was built before the
            ' failure.
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & objExp.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, objExp, "", "")
        End Try

        Return sb.ToString
    End Function
    ''' <summary>
    ''' Builds a one-row HTML table where each result row becomes a column. Column 0 of the row is
    ''' the header and column 1 is the value, and a Total column sums the values. Returns the HTML
    ''' under "Table" and the number of result rows under "RowsCount".
    ''' </summary>
    <WebMethod()>
    Public Shared Function LoadNonRecoverableClaimSummery(paramData As Dictionary(Of String, String)) As Dictionary(Of String, String)
        Dim objGenFun As New GenFunction
        Dim objInsBLL As New Cylaza.Mediware.CAS.Domain.InsuranceBLL
        Dim dsINS As New DataTable

        Dim sb As New StringBuilder

        Dim FromDate As DateTime
        Dim ToDate As DateTime
        ' Each of these seven keys must be present, or the indexer throws before the Try.
        Dim strFromDate As String = paramData("fromDate")
        Dim strToDate As String = paramData("toDate")
        Dim strType As String = paramData("type")
        Dim module1 As String = paramData("module")
        Dim cust1 As String = paramData("customer")
        Dim denial As String = paramData("denial")
        Dim clinic As String = paramData("clinic")
        Dim strRemType As String = ""
        Dim dict As New Dictionary(Of String, String)
        Dim docode As String = ""
        ' TotalClm sums column 1 across rows. count starts at 1, so count - 1 gives the rows
        ' written.
        Dim TotalClm As Double = 0.0
        Dim count As Integer = 1
        If IsNothing(HttpContext.Current.Request("DoCode")) Then
            docode = ""
        Else
            docode = HttpContext.Current.Request("DoCode").ToString
        End If
        Try
            If strFromDate = "" Then
                strFromDate = Format(Date.Now, "dd/MM/yyyy")
            End If
            If strToDate = "" Then
                strToDate = Format(Date.Now, "dd/MM/yyyy")
            End If
            objGenFun.ConvertToDate(strFromDate, FromDate, "dd/MM/yyyy")
            objGenFun.ConvertToDate(strToDate, ToDate, "dd/MM/yyyy")
            If FromDate > ToDate Then
                Throw New Exception("From Date cannot be greater than To Date")
            End If
            If strType = "Remittance" Then
                strRemType = "REM"
            Else
                strRemType = "BIL"
            End If
            ' Customer, denial and clinic lists are quoted exactly as in the trend chart above:
            ' doubled quotes, then 'A','B' form, and "All" or empty becomes empty for customers.
            If cust1 <> "" And cust1 <> "All" Then
                cust1 = cust1.Replace("'", "''")
                cust1 = cust1.Replace(",", "','")
                cust1 = cust1.Insert(0, "'")
                Dim len As Integer = cust1.Length
                cust1 = cust1.Insert(len, "'")
            Else
                cust1 = ""
            End If
            If denial <> "" Then
                denial = denial.Replace("'", "''")
                denial = denial.Replace(",", "','")
                denial = denial.Insert(0, "'")
                Dim len As Integer = denial.Length
                denial = denial.Insert(len, "'")
            End If
            If clinic <> "" Then
                clinic = clinic.Replace("'", "''")
                clinic = clinic.Replace(",", "','")
                clinic = clinic.Insert(0, "'")
                Dim len As Integer = clinic.Length
                clinic = clinic.Insert(len, "'")
            End If
            dsINS = objInsBLL.GetNonRecoverableClaimSummery(FromDate, ToDate, docode, strRemType, module1, clinic, cust1, denial)
            ' A Nothing result leaves sb empty, so "Table" is an empty string and "RowsCount" is
            ' "0".
            If Not IsNothing(dsINS) Then
                If dsINS.Rows.Count > 0 Then
                    sb.Append("<div id='divNonRecoverableClaim' style='overflow: auto;max-height:210px;'><table id='tblclaim' class='gradienttable' width='100%' border='0' cellpadding='0' cellspacing='1' style='color:black !important;'>")
                    sb.Append("<thead><tr bgcolor='#e3e3e3'>")
                    ' The header loop and the value loop walk the rows in the same order, so each
                    ' value sits under its own header.
                    For j As Integer = 0 To dsINS.Rows.Count - 1
                        sb.Append("<th align='right'><p >" & dsINS.Rows(j)(0).ToString & "</p></th>")
                    Next
                    sb.Append("<th align='right'><p >Total</p></th>")
                    sb.Append("</tr></thead>")
                    sb.Append("<tr>")
                    For j As Integer = 0 To dsINS.Rows.Count - 1
                        ' data-month repeats the column-0 value on each cell for client-side use.
                        ' Double.Parse on column 1 throws for a non-numeric or null value, and the
                        ' catch then returns an empty dictionary because both Adds come later.
                        sb.Append("<td align='right' data-month='" & dsINS.Rows(j)(0).ToString & "'><p >" & dsINS.Rows(j)(1).ToString & "</p></td>")
                        TotalClm += Double.Parse(dsINS.Rows(j)(1))
                        If count > dsINS.Rows.Count Then
                            Exit For
                        End If
                        ' After the loop, count is one more than the row count. For example, 3
                        ' rows leave count at 4, so RowsCount is "3".
                        count = count + 1
                    Next
                    sb.Append("<td align='right'><p >" & TotalClm & "</p></td>")
                    sb.Append("</tr>")
                    sb.Append("</table></div>")
                Else
                    sb.Append("<div style='margin-top:10px' class='cssNoContent' style='' >Non Recoverable Claim Not Found.</div>")
                End If
            End If
            dict.Add("Table", sb.ToString())
            ' The Integer is converted to String implicitly to fit the dictionary's value type.
            dict.Add("RowsCount", count - 1)
        Catch objExp As Exception
            ' After a failure, the dictionary is returned with neither key, so callers must not
            ' assume "Table" or "RowsCount" exists.
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & objExp.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, objExp, "", "")
        End Try
        Return dict
    End Function
    ''' <summary>
    ''' Lists doctors whose registration expiry falls up to eight days from now, as an HTML table
    ''' with a serial number. Returns it with the row count in the same two-key shape as the claim
    ''' summary. Nothing here is inside a Try, so any exception reaches the caller.
    ''' </summary>
    <WebMethod()>
    Public Shared Function LoadExpiryDoctor() As Dictionary(Of String, String)
        Dim objDS As New DataTable
        Dim HtmlTextBoxText As New StringBuilder()
        Dim objGenFun As New GenFunction
        Dim objInsBLL As New Cylaza.Mediware.CAS.Domain.InsuranceBLL
        Dim dsINS As New DataTable

        Dim sb As New StringBuilder
        Dim sb1 As New StringBuilder
        Dim sbH As New StringBuilder
        Dim count As Integer = 1

        Dim TotalDays As Integer = 8

        ' The session check runs before any data is read.
        objGenFun.CheckSession()

        ' The cutoff is now plus eight days, time of day included. The caption prints it as
        ' dd-MM-yyyy.
        Dim expiryDate As Date = Date.Now.AddDays(8)

        dsINS = objInsBLL.GetDoctorExpiry(expiryDate)
        If Not IsNothing(dsINS) Then
            If dsINS.Rows.Count > 0 Then
                sb.Append("<div id='divExpItem' style='overflow: auto;max-height:210px;padding-bottom: 10px;'><table id='tblprocedures' class='gradienttable' width='100%' border='0' cellpadding='0' cellspacing='1' style='color:black !important;'>")
                sb.Append("<tr bgcolor='#e3e3e3'>")
                sb.Append("<td colspan='8'><p>Doctors Registration expired before  " & Format(expiryDate, "dd-MM-yyyy") & " </p></td>")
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

                ' Select with an empty filter and an empty sort returns every row in table order.
                For Each dr As DataRow In dsINS.Select("", "")
                    sb.Append("<tr>")
                    ' The serial number comes from count, so it runs 1, 2, 3 in row order.
                    sb.Append("<td align='right'><p style='height:25px;'>" & count & "</p></td>")
                    ' Each null column renders an empty cell, so every row keeps six cells aligned
                    ' with the headers. Only the name is trimmed and proper-cased.
                    If Not IsDBNull(dr("DOC_NAME")) Then
                        sb.Append("<td align='left'><p style='height:25px;'>" & StrConv(dr("DOC_NAME").ToString.Trim, vbProperCase) & "</p></td>")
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
                        ' Expiry dates are shown as dd/MM/yyyy, unlike the caption's dd-MM-yyyy.
                        sb.Append("<td align='left' style='padding-right: 1%;'><p style='height:25px;'>" & objGenFun.GetDateString(CDate(dr("ExpDate")), "dd/MM/yyyy") & "</p></td>")
                    Else
                        sb.Append("<td align='left' style='padding-right: 1%;'><p style='height:25px;'></p></td>")
                    End If
                    sb.Append("</tr>")

                    If count > dsINS.Rows.Count Then
                        Exit For
                    End If
                    ' count ends one past the row count, so RowsCount below equals the rows
                    ' listed. It is "0" when the "Not Expired" message is shown or dsINS is
                    ' Nothing.
                    count = count + 1
                Next

                sb.Append("</table></div>")
            Else
                sb.Append("<div style='margin-top:10px' class='cssNoContent' style='' >Not Expired</div>")
            End If
        End If
        Dim dict As New Dictionary(Of String, String)
        dict.Add("Table", sb.ToString())
        dict.Add("RowsCount", count - 1)

        Return dict
    End Function
    ''' <summary>
    ''' Same pattern as the doctor list, for hospital licences expiring within seven days of now and
    ''' limited to the hospital code returned by GetHospitalHOC.
    ''' </summary>
    <WebMethod()>
    Public Shared Function LoadExpiryHospital() As Dictionary(Of String, String)
        Dim objDS As New DataTable
        Dim HtmlTextBoxText As New StringBuilder()
        Dim objGenFun As New GenFunction
        Dim objInsBLL As New Cylaza.Mediware.CAS.Domain.InsuranceBLL
        Dim dsINS As New DataTable

        Dim sb As New StringBuilder
        Dim sb1 As New StringBuilder
        Dim sbH As New StringBuilder
        Dim count As Integer = 1

        Dim TotalDays As Integer = 7

        objGenFun.CheckSession()

        ' Here the window comes from TotalDays (7), so changing that value moves the cutoff and
        ' the caption together.
        Dim expiryDate As Date = Date.Now.AddDays(TotalDays)
        ' The hospital code is fetched first because the expiry query filters by it.
        Dim HOCode As String = objInsBLL.GetHospitalHOC()
        dsINS = objInsBLL.GetHospitalExpiry(expiryDate, HOCode)
        If Not IsNothing(dsINS) Then
            If dsINS.Rows.Count > 0 Then
                sb.Append("<div id='divExpItem' style='overflow: auto;max-height:210px;'><table id='tblprocedures' class='gradienttable' width='100%' border='0' cellpadding='0' cellspacing='1' style='color:black !important;'>")
                sb.Append("<tr bgcolor='#e3e3e3'>")
                sb.Append("<td colspan='8'><p>License Registration expired on or before " & Format(expiryDate, "dd-MM-yyyy") & " </p></td>")
                sb.Append("</tr>")
                sb.Append("<thead><tr bgcolor='#e3e3e3'>")
                sb.Append("<th align='right'><p style='height:25px;'>Sl#</p></th>")
                sb.Append("<th align='left'><p style='height:25px;'>Hospital</p></th>")
                sb.Append("<th align='left'><p style='height:25px;'>License</p></th>")
                sb.Append("<th align='left'><p style='height:25px;'>Expiry Date</p></th>")
                sb.Append("</tr></thead>")
                sb.Append("<tr>")

                For Each dr As DataRow In dsINS.Select("", "")
                    sb.Append("<tr>")
                    sb.Append("<td align='right'><p style='height:25px;'>" & count & "</p></td>")
                    If Not IsDBNull(dr("HOC_NAME")) Then
                        sb.Append("<td align='left'><p style='height:25px;'>" & StrConv(dr("HOC_NAME").ToString.Trim, vbProperCase) & "</p></td>")
                    Else
                        sb.Append("<td align='left' style='padding-right: 1%;'><p style='height:25px;'></p></td>")
                    End If
                    ' senderID fills the License column and is proper-cased like the hospital
                    ' name.
                    If Not IsDBNull(dr("senderID")) Then
                        sb.Append("<td align='left'><p style='height:25px;'>" & StrConv(dr("senderID").ToString.Trim, vbProperCase) & "</p></td>")
                    Else
                        sb.Append("<td align='left' style='padding-right: 1%;'><p style='height:25px;'></p></td>")
                    End If
                    If Not IsDBNull(dr("ExpDate")) Then
                        sb.Append("<td align='left' style='padding-right: 1%;'><p style='height:25px;'>" & objGenFun.GetDateString(CDate(dr("ExpDate")), "dd/MM/yyyy") & "</p></td>")
                    Else
                        sb.Append("<td align='left' style='padding-right: 1%;'><p style='height:25px;'></p></td>")
                    End If
                    sb.Append("</tr>")

                    If count > dsINS.Rows.Count Then
                        Exit For
                    End If
                    ' As in the doctor list, the final count minus one becomes RowsCount.
                    count = count + 1
                Next

                sb.Append("</table></div>")
            Else
                sb.Append("<div style='margin-top:10px' class='cssNoContent' style='' >Expiry Not Found.</div>")
            End If
        End If
        Dim dict As New Dictionary(Of String, String)
        dict.Add("Table", sb.ToString())
        dict.Add("RowsCount", count - 1)

        Return dict
    End Function

    ''' <summary>
    ''' Runs the client-side ShowError function with msg placed as-is inside a single-quoted script
    ''' argument. It always returns True.
    ''' </summary>
    Function setalert(ByVal msg As String) As Boolean
        objGenFun.RunScript(Me, "ShowError('Warning','" & msg & "')", True)
        Return True
    End Function


    ''' <summary>
    ''' Moves the dashboard one page forward. The page field is incremented and then written to
    ''' hidCurpage, so the next Previous click starts from the new page.
    ''' </summary>
    Protected Sub btnNext_ServerClick(sender As Object, e As EventArgs) Handles btnNext.ServerClick
        Dim objInsBLL As New Cylaza.Mediware.CAS.Domain.InsuranceBLL
        ' Only the first group row for the session's user and HO code is used. With no group, the
        ' counter still changes but nothing is redrawn.
        Dim dsGrp As DataTable = objInsBLL.GetGroupCodeForUser(Session("UserCode"), Session("HoCode"))
        nDashPgCount += 1
        hidCurpage.Value = nDashPgCount
        If (Not IsNothing(dsGrp) AndAlso dsGrp.Rows.Count > 0) Then
            DrawDashboard(dsGrp.Rows(0)("GRP_KEY"), "IN", nDashPgCount)
        End If
    End Sub

    Protected Sub btnPrev_ServerClick(sender As Object, e As EventArgs) Handles btnPrev.ServerClick
        Dim objInsBLL As New Cylaza.Mediware.CAS.Domain.InsuranceBLL
        Dim dsGrp As DataTable = objInsBLL.GetGroupCodeForUser(Session("UserCode"), Session("HoCode"))
        ' Previous starts from the page stored in hidCurpage, not from the field, and decrements
        ' it. The new value is not written back to hidCurpage here.
        nDashPgCount = hidCurpage.Value
        nDashPgCount = nDashPgCount - 1
        If (Not IsNothing(dsGrp) AndAlso dsGrp.Rows.Count > 0) Then
            DrawDashboard(dsGrp.Rows(0)("GRP_KEY"), "IN", nDashPgCount)
        End If
    End Sub

    ''' <summary>
    ''' Returns a comma-terminated list of dashboard widget IDs taken from the first group's "IN"
    ''' settings, in settings-row order. IDs outside the listed cases are skipped. For example, rows
    ''' InsSurgeryStatus, Other and ExpDoctorDetails give "InsSurgeryStatus,ExpDoctorDetails,".
    ''' </summary>
    <WebMethod()>
    Public Shared Function DrawDashboardNew(paramData As Dictionary(Of String, String)) As String
        Dim objGenFun As New GenFunction
        objGenFun.CheckSession()
        Dim dsGrp As DataTable
        Dim dsSettings As DataTable = Nothing
        ' The group comes from the session's UserCode and HoCode. If there is no group row,
        ' dsSettings stays Nothing and an empty string is returned.
        dsGrp = (New Cylaza.Mediware.CAS.Domain.InsuranceBLL).GetGroupCodeForUser(HttpContext.Current.Session("UserCode"), HttpContext.Current.Session("HoCode"))
        If (Not IsNothing(dsGrp) AndAlso dsGrp.Rows.Count > 0) Then
            dsSettings = (New Cylaza.Mediware.CAS.Domain.InsuranceBLL).GetDashboardSettings(dsGrp.Rows(0)("GRP_KEY"), "IN")
        End If

        Dim StrPFilterNew As String = ""

        If Not IsNothing(dsSettings) Then
            For i As Integer = 0 To dsSettings.Rows.Count - 1
                ' Each case appends its own ID followed by a comma, so the result always ends with
                ' a comma unless it is empty.
                Select Case dsSettings.Rows(i).Item("DBC_UNIQUEID")
                    Case "InsProcedureStatus"
                        StrPFilterNew = StrPFilterNew & "InsProcedureStatus" & ","
                    Case "InsSurgeryStatus"
                        StrPFilterNew = StrPFilterNew & "InsSurgeryStatus" & ","
                    Case "InsPreApprovalStatus"
                        StrPFilterNew = StrPFilterNew & "InsPreApprovalStatus" & ","
                    Case "InsUploadedFilesStatus"
                        StrPFilterNew = StrPFilterNew & "InsUploadedFilesStatus" & ","
                    Case "InsHoldedClaimBillStatus"
                        StrPFilterNew = StrPFilterNew & "InsHoldedClaimBillStatus" & ","
                    Case "InsSubmittedClaimBIlls"
                        StrPFilterNew = StrPFilterNew & "InsSubmittedClaimBIlls" & ","
                    Case "InsEclaimSubBillsDetails"
                        StrPFilterNew = StrPFilterNew & "InsEclaimSubBillsDetails" & ","
                    Case "InsResubFilesStatus"
                        StrPFilterNew = StrPFilterNew & "InsResubFilesStatus" & ","
                    Case "InsReimbursmentStatus"
                        StrPFilterNew = StrPFilterNew & "InsReimbursmentStatus" & ","
                    Case "EMRRejectionDetails"
                        StrPFilterNew = StrPFilterNew & "EMRRejectionDetails" & ","
                    Case "EMRRejectionSummary"
                        StrPFilterNew = StrPFilterNew & "EMRRejectionSummary" & ","
                    Case "SpecialityRejection"
                        StrPFilterNew = StrPFilterNew & "SpecialityRejection" & ","
                    Case "ExpDoctorDetails"
                        StrPFilterNew = StrPFilterNew & "ExpDoctorDetails" & ","
                    Case "ExpHospitalDetails"
                        StrPFilterNew = StrPFilterNew & "ExpHospitalDetails" & ","
                End Select
            Next
        End If

        Return StrPFilterNew
    End Function
End Class
