' Four web methods on the insurance dashboard page each build the XML for one chart: a graph
' element with set children that a client charting script draws. Each one reads its string
' parameters, defaults empty dates to today, parses them in dd/MM/yyyy and rejects a from date
' that is later than the to date. It then queries InsuranceBLL for a DataTable and turns row
' counts or column aggregates into set values. A set gets a link attribute only when its value is
' positive. The methods share no state, and any exception is logged and the partly built XML is
' still returned.
Imports System.Data
Imports System.Text
Imports System.Web
Imports Cylaza.Sysatro.CAS.Domain

Partial Class Insurance_InsDashBoard
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' To load Submissions Bill Queue 
    '''</summary>

    <System.Web.Services.WebMethod()> _
    Public Shared Function LoadSubmissionRsbmissionChart(ByVal paramData As Dictionary(Of String, String)) As String


        Dim objGen As New GenFunction

        Dim fromDate As Date
        Dim toDate As Date
        Dim fromDt As String
        Dim toDt As String

        Dim Company As String
        Dim TpaCode As String
        Dim objBll As New InsuranceBLL
        Dim SubeClaimBills As New DataTable
        Dim resSubeClaimBills As New DataTable
        Dim strXml As New StringBuilder
        Dim rCount As Integer
        Dim resSubCount As Integer

        ' These reads happen before the Try, so a missing key raises KeyNotFoundException to the
        ' caller instead of being logged.
        fromDt = paramData.Item("fromDate")
        toDt = paramData.Item("toDate")
        Company = paramData.Item("Company")
        TpaCode = paramData.Item("TpaCode")

        Try
            ' In VB a Nothing string also equals "", so an absent value falls back to today's date
            ' in the same pattern that ConvertToDate parses below.
            If fromDt = "" Then
                fromDt = Format(Date.Now(), "dd/MM/yyyy")
            End If

            If toDt = "" Then
                toDt = Format(Date.Now(), "dd/MM/yyyy")
            End If

            objGen.ConvertToDate(fromDt, fromDate, "dd/MM/yyyy")
            objGen.ConvertToDate(toDt, toDate, "dd/MM/yyyy")

            ' If the start date is one day after the end date, this throws before anything is
            ' appended, the Catch logs it, and the method returns an empty string.
            If (fromDate > toDate) Then
                Throw New Exception("From Date cannot be greater than To Date")

            End If

            ' Only the number of rows returned is charted; the column contents are not read.
            SubeClaimBills = objBll.GetSubmissionEclaim(fromDate, toDate, Company, TpaCode)
            strXml.Append("<graph >")
            rCount = SubeClaimBills.Rows.Count
            If Not IsNothing(rCount) Then
                ' A zero count still draws a bar at 0 but leaves out the link, so clicking that
                ' bar opens nothing.
                If rCount > 0 Then
                    strXml.Append("<set color='FF4500' name='Submission Hold Bills'  value='" & rCount & "' toolText='Submission Hold Bills' showName='0' plotSpacePercent='10'  link='j-LoadingSubmittedHoldedData-HoldS' />")
                Else
                    strXml.Append("<set color='FF4500' name='Submission Hold Bills'  value='" & rCount & "' toolText='Submission Hold Bills' showName='0' plotSpacePercent='10' />")

                End If
            End If
            ' The same range, company and TPA filters give the second bar, which follows the same
            ' rule of adding a link only when the value is positive.
            resSubeClaimBills = objBll.GetReSubmissionEclaim(fromDate, toDate, Company, TpaCode)
            resSubCount = resSubeClaimBills.Rows.Count
            If Not IsNothing(resSubCount) Then
                If resSubCount > 0 Then
                    strXml.Append("<set color='BEF781' name='Resubmission Hold Bills'  value='" & resSubCount & "' toolText='Resubmission Hold Bills' showName='0' plotSpacePercent='10' link='j-LoadingReSubmittedHoldedData-HoldR' />")
                Else
                    strXml.Append("<set color='BEF781' name='Resubmission Hold Bills'  value='" & resSubCount & "' toolText='Resubmission Hold Bills' showName='0'  plotSpacePercent='10'/>")
                End If
            End If
            ' The closing tag is appended only on the success path; after an exception the caller
            ' may get an unterminated graph element.
            strXml.Append("</graph>")
        Catch ex As Exception
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

        Return strXml.ToString()
    End Function

    ''' <summary>
    ''' To load Submissions Bill Queue 
    '''</summary>

    <System.Web.Services.WebMethod()> _
    Public Shared Function LoadReSubmissionBillsChart(ByVal paramData As Dictionary(Of String, String)) As String
        Dim objGen As New GenFunction
        Dim fromDate As Date
        Dim toDate As Date
        Dim fromDt As String
        Dim toDt As String
        Dim objBll As New InsuranceBLL
        Dim objDt As New DataTable
        Dim strXml As New StringBuilder
        Dim total As Object
        Dim totSubGroup As Object
        Dim totTAmt As Object
        Dim subAmt As Object

        fromDt = paramData.Item("fromDate")
        toDt = paramData.Item("toDate")


        Try
            If fromDt = "" Then
                fromDt = Format(Date.Now(), "dd/MM/yyyy")
            End If

            If toDt = "" Then
                toDt = Format(Date.Now(), "dd/MM/yyyy")
            End If

            objGen.ConvertToDate(fromDt, fromDate, "dd/MM/yyyy")
            objGen.ConvertToDate(toDt, toDate, "dd/MM/yyyy")

            If (fromDate > toDate) Then
                Throw New Exception("From Date cannot be greater than To Date")

            End If

            ' The table is expected to hold BILLCOUNT and SubAmt columns, which are aggregated
            ' below with DataTable.Compute.
            objDt = objBll.GetSubmFilesDetails(fromDate, toDate)

            strXml.Append("<graph xAxisName='From " & Format(fromDate, "dd/MMM/yyyy") & " To " & Format(toDate, "dd/MMM/yyyy") & "' yAxisName='Count' labelDisplay='wrap' plotSpacePercent='35' baseFontSize='9' >")
            ' Or evaluates both sides, and either one is enough. With zero rows this block can
            ' still run, but the COUNT below is then 0, so nothing is appended here and the
            ' zero-row block at the end writes the sets.
            If objDt.ToString() <> Nothing Or objDt.Rows.Count > 0 Then
                ' COUNT counts only non-null BILLCOUNT values. The result is an Object, compared
                ' late-bound against 0.
                total = objDt.Compute("count(BILLCOUNT)", "")
                If (total > 0) Then
                    totTAmt = objDt.Compute("SUM(BILLCOUNT)", "")

                    ' When the summed bill count is not positive, the bar falls back to the count
                    ' without a link. For example, three rows that each have BILLCOUNT 0 give a
                    ' sum of 0, so the bar shows 3.
                    If totTAmt > 0 Then

                        strXml.Append("<set color='FF4500' name='Total Bills'  value='" & totTAmt & "' toolText='Total Bills' showName='0' link='j-LoadingRAFiles-RAFiles' />")
                    Else

                        strXml.Append("<set color='FF4500' name='Total Bills'  value='" & total & "' toolText='Total Bills' showName='0' />")
                    End If

                End If


                ' The number of non-null SubAmt values, used as the bar value when no positive sum
                ' is available.
                subAmt = objDt.Compute("count(SubAmt)", "")

                ' This is guarded by the BILLCOUNT count rather than by subAmt, so the amount bar
                ' appears only if the bill bar was built.
                If total > 0 Then
                    totSubGroup = objDt.Compute("sum(SubAmt)", "")
                    ' SUM over only null values returns DBNull, and AndAlso stops it from reaching
                    ' the numeric comparison. If every SubAmt is null, the else branch charts the
                    ' count, which is 0.
                    If Not IsDBNull(totSubGroup) AndAlso totSubGroup > 0 Then

                        strXml.Append("<set color='990033' name='Submitted Amount'  value='" & totSubGroup & "' toolText='Submitted Amount' showName='0' link='j-LoadingRAFiles-RAFiles'/>")

                        strXml.Append("</graph>")
                    Else


                        strXml.Append("<set color='990033' name='Submitted Amount'  value='" & subAmt & "' toolText='Submitted Amount' showName='0' />")

                        strXml.Append("</graph>")

                    End If
                End If

            End If


            ' With no rows, both bars are written at zero with no links and the graph is closed
            ' here.
            If objDt.Rows.Count = 0 Then
                strXml.Append("<set color='FF4500' name='Total Bills'  value='0' toolText='Total Bills' showName='0' />")


                strXml.Append("<set color='990033' name='Submitted Amount'  value='0' toolText='Credited Amount' showName='0' />")

                strXml.Append("</graph>")
            End If
        Catch ex As Exception
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

        Return strXml.ToString()


    End Function
    ''' <summary>
    ''' Resubmitted Files Details
    '''</summary>

    <System.Web.Services.WebMethod()> _
    Public Shared Function LoadResubFilesChart(ByVal paramData As Dictionary(Of String, String)) As String


        Dim objGen As New GenFunction
        Dim fromDate As Date
        Dim toDate As Date
        Dim fromDt As String
        Dim toDt As String

        Dim objBll As New InsuranceBLL

        Dim objDt As New DataTable
        Dim strXml As New StringBuilder

        fromDt = paramData.Item("fromDate")
        toDt = paramData.Item("toDate")

        Try
            If fromDt = "" Then
                fromDt = Format(Date.Now(), "dd/MM/yyyy")
            End If

            If toDt = "" Then
                toDt = Format(Date.Now(), "dd/MM/yyyy")
            End If

            objGen.ConvertToDate(fromDt, fromDate, "dd/MM/yyyy")
            objGen.ConvertToDate(toDt, toDate, "dd/MM/yyyy")

            If (fromDate > toDate) Then
                Throw New Exception("From Date cannot be greater than To Date")

            End If
            Dim total As Object
            Dim TotReAmt As Object
            Dim ResubAmt As Object
            Dim resbfiles As Object
            Dim TotClaims As Object
            ' The rows are expected to contain FILENAME, NETAMT, REC_COUNT and FSTATUS. Every
            ' aggregate below looks only at rows whose FSTATUS equals '1'.
            objDt = objBll.GetFileuploadedDetailsEcliam(fromDate, toDate)


            strXml.Append("<graph xAxisName='From " & Format(fromDate, "dd/MMM/yyyy") & " To " & Format(toDate, "dd/MMM/yyyy") & "' yAxisName='Count' labelDisplay='wrap' plotSpacePercent='35' baseFontSize='9' >")

            If objDt.Rows.Count > 0 Then
                ' This counts non-null FILENAME values among the matching rows. If rows exist but
                ' none match, the count is 0 and the Total Files bar shows 0 without a link.
                total = objDt.Compute("COUNT(FILENAME)", "FSTATUS='1'")
                If (total > 0) Then

                    strXml.Append("<set color='FF4500' name='Total Files'  value='" & total & "' toolText='Total Files' showName='0' link='j-LoadingRFiles-RFiles' />")

                Else
                    strXml.Append("<set color='FF4500' name='Total Files'  value='" & total & "' toolText='Total Files' showName='0' />")

                End If
                ' This count decides whether a sum is meaningful. With no non-null NETAMT in the
                ' matching rows, the bar shows that count, which is 0.
                ResubAmt = objDt.Compute("Count(NETAMT)", "FSTATUS='1'")
                If ResubAmt > 0 Then
                    TotReAmt = objDt.Compute("SUM(NETAMT)", "FSTATUS='1'")
                    ' A positive sum is needed for the link. A zero or negative total is still
                    ' shown, just without a link.
                    If (TotReAmt > 0) Then


                        strXml.Append("<set color='#BEF781' name='ReSubmitted Amount'  value='" & TotReAmt & "' toolText='ReSubmitted Amount' showName='0' link='j-LoadingRFiles-RFiles'/>")

                    Else
                        strXml.Append("<set color='#BEF781' name='ReSubmitted Amount'  value='" & TotReAmt & "' toolText='ReSubmitted Amount' showName='0' />")
                    End If

                Else

                    strXml.Append("<set color='#BEF781' name='ReSubmitted Amount'  value='" & ResubAmt & "' toolText='ReSubmitted Amount' showName='0' />")

                End If
                ' The claims bar follows the same count-then-sum pattern on REC_COUNT. Each branch
                ' appends the closing graph tag itself.
                resbfiles = objDt.Compute("Count(REC_COUNT)", "FSTATUS='1'")

                If resbfiles > 0 Then
                    TotClaims = objDt.Compute("SUM(REC_COUNT)", "FSTATUS='1'")
                    If (TotClaims > 0) Then

                        strXml.Append("<set color='FFDC00' name='No Of Claims'  value='" & TotClaims & "' toolText='No Of Claims' showName='0' link='j-LoadingRFiles-RFiles'/>")

                        strXml.Append("</graph>")
                    Else
                        strXml.Append("<set color='FFDC00' name='No Of Claims'  value='" & TotClaims & "' toolText='No Of Claims' showName='0' />")
                        strXml.Append("</graph>")
                    End If

                Else

                    strXml.Append("<set color='990033' name='No Of Claims'  value='" & resbfiles & "' toolText='No Of Claims' showName='0' />")

                    strXml.Append("</graph>")
                End If

            Else
                ' With an empty table, all three bars are written at zero with no links.
                strXml.Append("<set color='FF4500' name='Total Files'  value='0' toolText='Total Files' showName='0' />")

                strXml.Append("<set color='#BEF781' name='ReSubmitted Amount'  value='0' toolText='ReSubmitted Amount' showName='0' />")

                strXml.Append("<set color='990033' name='No Of Claims'  value='0' toolText='No Of Claims' showName='0' />")

                strXml.Append("</graph>")
            End If
        Catch ex As Exception
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

        Return strXml.ToString()

    End Function

    'For RemittanceRejectionDetails chart

    <System.Web.Services.WebMethod()> _
    Public Shared Function LoadEMRRejectionDetailsChart(ByVal paramData As Dictionary(Of String, String)) As String



        Dim objGen As New GenFunction
        Dim fromDate As Date
        Dim toDate As Date
        Dim fromDt As String
        Dim toDt As String

        Dim reason As String
        Dim objBll As New InsuranceBLL

        Dim objDt As New DataTable
        Dim strXml As New StringBuilder
        fromDt = paramData.Item("fromDate")
        toDt = paramData.Item("toDate")
        ' This value selects the record kind further down: exactly "Remittance" maps to REM, and
        ' any other value maps to BIL.
        Dim type As String = paramData.Item("type")
        reason = ""
        ' Request's default indexer searches the query string, form, cookies and server variables.
        ' An absent DoCode becomes an empty reason that is passed to the query.
        If IsNothing(HttpContext.Current.Request("DoCode")) Then
            reason = ""
        Else
            reason = HttpContext.Current.Request("DoCode").ToString()
        End If
        Try
            If fromDt = "" Then
                fromDt = Format(Date.Now(), "dd/MM/yyyy")
            End If

            If toDt = "" Then
                toDt = Format(Date.Now(), "dd/MM/yyyy")
            End If

            objGen.ConvertToDate(fromDt, fromDate, "dd/MM/yyyy")
            objGen.ConvertToDate(toDt, toDate, "dd/MM/yyyy")
            Dim DORemit As String
            If (fromDate > toDate) Then
                Throw New Exception("From Date cannot be greater than To Date")

            End If
            If type = "Remittance" Then
                DORemit = "REM"
            Else
                DORemit = "BIL"
            End If

            ' Each returned row is expected to supply a denialcode and a RejectedAmt.
            objDt = objBll.GetEMRRejctiondetail(fromDate, toDate, reason, DORemit)



            strXml.Append("<graph  xAxisName='From " & Format(fromDate, "dd/MMM/yyyy") & " To " & Format(toDate, "dd/MMM/yyyy") & "' formatNumberScale='1'  yAxisName='Rejection'  showValues='0' labelDisplay='Rotate' slantLabels='1' baseFontSize='9'  >")

            If objDt.Rows.Count > 0 Then
                ' Each row produces one bar, named and linked by its trimmed denial code, so the
                ' client can open the rejection report for that code.
                For Each dr As DataRow In objDt.Rows


                    strXml.Append("<set name='" & dr("denialcode").ToString.Trim & "'  value='" & dr("RejectedAmt").ToString.Trim() & "' toolText='" & StrConv(dr("RejectedAmt"), VbStrConv.ProperCase) & "' showName='0' link='j-LoadingRejectionReasonReport-RejectionD-" & dr("denialcode").ToString.Trim & "' />")

                Next

                ' Rows with a null denialcode are left out of the total. Their own bars have an
                ' empty name but still count in the row loop above.
                Dim totamt As Object = objDt.Compute("SUM(RejectedAmt)", "denialcode is not Null")

                ' The Total bar uses the fixed suffix All in its link, so the report opens
                ' unfiltered by denial code.
                strXml.Append("<set name='Total'  value='" & totamt & "' toolText='" & StrConv(totamt, VbStrConv.ProperCase) & "' showName='0' link='j-LoadingRejectionReasonReport-RejectionD-All' />")

                strXml.Append("</graph>")
            Else

                ' With no rows, only a zero Total bar is written.
                strXml.Append("<set name='Total'  value='0' toolText='0' showName='0' />")
                strXml.Append("</graph>")

            End If

        Catch ex As Exception
            ' The log entry combines the method name, the exception message and the request's raw
            ' URL. Because the exception is swallowed, the caller cannot tell a failure from an
            ' empty chart.
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

        Return strXml.ToString()

    End Function
End Class
