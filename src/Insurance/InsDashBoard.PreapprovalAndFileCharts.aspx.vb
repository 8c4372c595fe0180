' Builds the XML for three insurance dashboard charts, each served as a shared page web method
' that client script calls with a date range. Each method defaults empty dates to today, parses
' them as dd/MM/yyyy and rejects a reversed range. It then fetches a DataTable through
' InsuranceBLL and turns counts or sums from it into a graph element holding one set element per
' bar. In the pre-approval and files charts, a bar with a positive value carries a link attribute
' and a zero bar does not. Exceptions inside each Try block are logged through GenFunction, and
' the method still returns whatever XML it had built, which may be empty.
Imports System.Web.Services.WebService
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Collections.Generic
Imports System.Web.Script.Serialization
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web
Imports System.Data.Common
Imports System.Data
Imports System.Data.SqlClient
Imports System.Text
Imports Telerik.Web.UI
Imports Telerik.Web.UI.ChartRenderers
Imports System.Web.UI.DataVisualization.Charting
Imports System.Collections
Imports System.Object
Imports Excel = Microsoft.Office.Interop.Excel
Imports Cylaza.Sysatro.CAS.Domain
Imports System.Math
Imports System.Globalization.CultureInfo
Imports System.Transactions


Partial Class Insurance_InsDashBoard
    Inherits System.Web.UI.Page

#Region "Methods"

	''' <summary>
	''' paramData must contain the fromDate and toDate keys. Reading a missing key throws
	''' KeyNotFoundException before the Try block, so that error escapes the logging below.
	''' </summary>
	<WebMethod()> _
	Public Shared Function LoadPreapprovalChart(ByVal paramData As Dictionary(Of String, String)) As String
		Dim objGen As New GenFunction
		Dim objIBLL As New InsuranceBLL
		Dim preApprovalb As New DataTable
		Dim sb As New System.Text.StringBuilder
		Dim fromDate, toDate As Date
		Dim fromDateS As String = paramData("fromDate")
		Dim toDateS As String = paramData("toDate")
		Dim dtpreApprovalb As DataRow()
		Dim dtpreApprovalbPreAuth As DataRow()
		Dim dtpreApprovalbReject As DataRow()
		Dim dtpreApprovalbOthers As DataRow()
		Dim dtpreApprovalbApp As DataRow()
		Dim dtpreApprovalbSent As DataRow()
		Dim dtpreApprovalbInternalQueryA As DataRow()
		Dim dtpreApprovalbInternalReply As DataRow()
		Dim dtpreApprovalbInternalQueryPend As DataRow()

		Try

			' An empty date falls back to today's date in the same dd/MM/yyyy pattern used for
			' parsing, so two empty inputs give a one-day range of today.
			If fromDateS = "" Then
				fromDateS = Format(DateTime.Now, "dd/MM/yyyy")
			End If
			If toDateS = "" Then
				toDateS = Format(DateTime.Now, "dd/MM/yyyy")
			End If

			' Nothing else assigns fromDate and toDate, so the comparison and the query below
			' depend on these calls leaving the parsed values in them.
			objGen.ConvertToDate(fromDateS, fromDate, "dd/MM/yyyy")
			objGen.ConvertToDate(toDateS, toDate, "dd/MM/yyyy")

			' This exception is caught by the method's own handler and logged. The method then
			' returns an empty string, because nothing has been appended to sb yet.
			If fromDate > toDate Then
				Throw New Exception("From Date cannot be greater than To Date")
			End If

			' The result is split in memory below by its single-letter PREREQSTATUS code rather
			' than by separate queries.
			preApprovalb = objIBLL.GetInsurancePreRequestList(fromDate, toDate, "PALL", "")

			If preApprovalb.Rows.Count > 0 Then

				' The x-axis caption shows the range in dd/MMM/yyyy form, and each set element
				' appended next becomes one bar, in the order appended.
				sb.Append("<graph   xAxisName='From " + Format(fromDate, "dd/MMM/yyyy") + " To " + Format(toDate, "dd/MMM/yyyy") + "' yAxisName='Count' labelDisplay='wrap' plotSpacePercent='35' baseFontSize='9' >")


				' Each status block counts the rows with one PREREQSTATUS code and appends one
				' bar. Only a positive count gets the link attribute, so a bar with value 0 offers
				' nothing to click. For example, 4 rows with 'N' give value='4' plus the pending
				' link.
				dtpreApprovalbPreAuth = preApprovalb.Select("PREREQSTATUS='N'")
				If IsNothing(dtpreApprovalbPreAuth) = False Then
					If dtpreApprovalbPreAuth.Count > 0 Then
						sb.Append("<set color='008ee4' name='Pending'    value='" & dtpreApprovalbPreAuth.Count & "' toolText='Pending' showName='0'   link='j-LoadingPreaproval-pendingPrDashBoard'  />")
					Else
						sb.Append("<set color='008ee4' name='Pending'  value='" & dtpreApprovalbPreAuth.Count & "' toolText='Pending' showName='0'   />")
					End If
				End If

				dtpreApprovalbSent = preApprovalb.Select("PREREQSTATUS='S'")
				If IsNothing(dtpreApprovalbSent) = False Then
					If dtpreApprovalbSent.Count > 0 Then
						sb.Append("<set color='FFD700' name='Sent'    value='" & dtpreApprovalbSent.Count & "' toolText='Sent' showName='0' rotateNames='0' link='j-LoadingPreaproval2-sentPrDashBoard' />")
					Else
						sb.Append("<set color='FFD700' name='Sent'   value='" & dtpreApprovalbSent.Count & "' toolText='Sent' showName='0'  formatNumberScale='0' rotatelabels='1' showvalues='0' />")
					End If
				End If


				dtpreApprovalbApp = preApprovalb.Select("PREREQSTATUS='A'")
				If IsNothing(dtpreApprovalbApp) = False Then
					If dtpreApprovalbApp.Count > 0 Then
						sb.Append("<set color='CD524D' name='Approved'    value='" & dtpreApprovalbApp.Count & "' toolText='Approved' showName='0' link='j-LoadingPreaproval3-approvedPrDashBoard' />")
					Else
						sb.Append("<set color='CD524D' name='Approved'    value='" & dtpreApprovalbApp.Count & "' toolText='Approved'  showName='0' />")
					End If
				End If


				dtpreApprovalbReject = preApprovalb.Select("PREREQSTATUS='R'")
				If IsNothing(dtpreApprovalbReject) = False Then
					If dtpreApprovalbReject.Count > 0 Then
						sb.Append("<set color='FFA500' name='Rejected'    value='" & dtpreApprovalbReject.Count & "' toolText='Rejected' showName='0' link='j-LoadingPreaproval4-rejectedPrDashBoard' />")
					Else
						sb.Append("<set color='FFA500' name='Rejected'    value='" & dtpreApprovalbReject.Count & "' toolText='Rejected'  showName='0' />")
					End If
				End If

				dtpreApprovalbInternalQueryA = preApprovalb.Select("PREREQSTATUS='I'")
				If IsNothing(dtpreApprovalbInternalQueryA) = False Then
					If dtpreApprovalbInternalQueryA.Count > 0 Then
						sb.Append("<set color='#BEF781' name='Int.QueryAsked'   value='" + dtpreApprovalbInternalQueryA.Count.ToString + "' toolText='Internal Query Asked' showName='0'  link='j-LoadingPreaproval5-InterQueryAskPrDashBoard'/>")
					Else
						sb.Append("<set color='#BEF781' name='Int.QueryAsked'    value='" & dtpreApprovalbInternalQueryA.Count & "'  toolText='Internal Query Asked' showName='0' />")
					End If
				End If

				dtpreApprovalbInternalReply = preApprovalb.Select("PREREQSTATUS='E'")
				If IsNothing(dtpreApprovalbInternalReply) = False Then
					If dtpreApprovalbInternalReply.Count > 0 Then
						sb.Append("<set color='33CC33' name='Int.QueryReplied'   value='" & dtpreApprovalbInternalReply.Count.ToString & "' toolText='Internal Query Replied' showName='0' link='j-LoadingPreaproval6-InterQueryRepPrDashBoard' />")
					Else
						sb.Append("<set color='33CC33' name='Int.QueryReplied'  value='" & dtpreApprovalbInternalReply.Count & "'  toolText='Internal Query Replied' showName='0' />")
					End If
				End If

				dtpreApprovalbInternalQueryPend = preApprovalb.Select("PREREQSTATUS='Q'")
				If IsNothing(dtpreApprovalbInternalQueryPend) = False Then
					If dtpreApprovalbInternalQueryPend.Count > 0 Then
						sb.Append("<set color='990033' name='Ext.QueryAsked'   value='" + dtpreApprovalbInternalQueryPend.Count.ToString + "' toolText='External Query Asked' showName='0' link='j-LoadingPreaproval7-ExterQueryAskPrDashBoard' />")
					Else
						sb.Append("<set color='990033' name='Ext.QueryAsked'   value='" + dtpreApprovalbInternalQueryPend.Count.ToString + "'  toolText='External Query Asked' showName='0' />")
					End If
				End If

				' Rows with status D are drawn as the Ext.QueryReplied bar.
				dtpreApprovalbOthers = preApprovalb.Select("PREREQSTATUS='D'")
				If IsNothing(dtpreApprovalbOthers) = False Then
					If dtpreApprovalbOthers.Count > 0 Then
						sb.Append("<set color='FF4500' name='Ext.QueryReplied'   value='" & dtpreApprovalbOthers.Count & "' toolText='External Query Replied' showName='0' link='j-LoadingPreaproval8-ExterQueryRepPrDashBoard' />")
					Else
						sb.Append("<set color='FF4500' name='Ext.QueryReplied' value='" & dtpreApprovalbOthers.Count & "'  toolText='External Query Replied' showName='0' />")
					End If
				End If


				' The first array variable is reused for status W. Rows whose PREREQSTATUS is none
				' of the nine codes used here appear in no bar.
				dtpreApprovalb = preApprovalb.Select("PREREQSTATUS='W'")
				If IsNothing(dtpreApprovalb) = False Then
					If dtpreApprovalb.Count > 0 Then
						sb.Append("<set color='CCCCCC' name='Ext.QuerySubmitted'   value='" + dtpreApprovalb.Count.ToString + "' toolText='External Query Submitted' showName='0' link='j-LoadingPreaproval9-ExterQuerySubmittedPrDashBoard' />")
					Else
						sb.Append("<set color='CCCCCC' name='Ext.QuerySubmitted' value='" + dtpreApprovalb.Count.ToString + "'  toolText='External Query Submitted' showName='0' />")
					End If
				End If

				sb.Append("</graph>")
			Else
				sb.Append("<graph   xAxisName='From " + Format(fromDate, "dd/MMM/yyyy") + " To " + Format(toDate, "dd/MMM/yyyy") + "' yAxisName='Count' labelDisplay='wrap' plotSpacePercent='35' baseFontSize='9' >")
				sb.Append("<set  value='0'  toolText='No Data' showName='No Data' />")
				sb.Append("</graph>")
			End If
		Catch ex As Exception
			' Logs the method name, message and request URL. The XML already in sb is still
			' returned below, so a failure midway can yield a graph element with no closing tag.
			objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
		End Try
		Return sb.ToString
	End Function

	''' <summary>
	''' Charts uploaded files in the range, using only rows whose FSTATUS is not '1'. It draws three
	''' bars: file count, summed NETAMT and summed REC_COUNT. It needs the same fromDate and toDate
	''' keys as the other methods.
	''' </summary>
	<WebMethod()> _
	Public Shared Function LoadFilesChart(ByVal paramData As Dictionary(Of String, String)) As String
		Dim dsetWaiting As New DataTable
		Dim objGen As New GenFunction
		Dim objIBLL As New InsuranceBLL
		Dim sb As New System.Text.StringBuilder
		Dim fromDate, toDate As Date
		Dim fromDateS As String = paramData("fromDate")
		Dim toDateS As String = paramData("toDate")
		' These hold Compute results as Object, and the > 0 comparisons below rely on late binding
		' to convert them.
		Dim dtNotApprovedSize As Object
		Dim dtNotApprovedSizeS As Object
		Dim dtNotApprovedDataSum As Object

		Try

			If fromDateS = "" Then
				fromDateS = Format(DateTime.Now, "dd/MM/yyyy")
			End If
			If toDateS = "" Then
				toDateS = Format(DateTime.Now, "dd/MM/yyyy")
			End If

			objGen.ConvertToDate(fromDateS, fromDate, "dd/MM/yyyy")
			objGen.ConvertToDate(toDateS, toDate, "dd/MM/yyyy")

			If fromDate > toDate Then
				Throw New Exception("From Date cannot be greater than To Date")
			End If

			dsetWaiting = objIBLL.GetUploadedFilesEcliam(fromDate, toDate)
			' Unlike the pre-approval chart, the graph is opened before the row check, so both
			' branches only append sets and the closing tag.
			sb.Append("<graph xAxisName='From " + Format(fromDate, "dd/MMM/yyyy") + " To " + Format(toDate, "dd/MMM/yyyy") + "' yAxisName='Count' maxLabelHeight='50'>")
			If dsetWaiting.Rows.Count > 0 Then
				' Example: rows with FSTATUS '0', '2' and '1' give a count of 2 here, because the
				' filter excludes the '1' row.
				dtNotApprovedSize = dsetWaiting.Compute("Count(FIleName)", "FSTATUS<>'1'")
				If dtNotApprovedSize > 0 Then
					sb.Append("<set color='008ee4' name='No Of Files'  value='" & dtNotApprovedSize & "' toolText='No Of Files' showName='0'  link='j-LoadingFilesNotAttData-FilesData'  />")
				Else
					sb.Append("<set color='008ee4' name='No Of Files'  value='" & dtNotApprovedSize & "' toolText='No Of Files' showName='0'/>")
				End If

				' Counting NETAMT first guards the Sum, which yields DBNull when no values match.
				' When the count is 0, that count itself is written as the Amount value. For two
				' matching rows with NETAMT 100 and 50, the bar shows 150.
				dtNotApprovedSizeS = dsetWaiting.Compute("count(NETAMT)", "FSTATUS<>'1'")
				If dtNotApprovedSizeS > 0 Then
					dtNotApprovedDataSum = dsetWaiting.Compute("Sum(NETAMT)", "FSTATUS<>'1'")
					If dtNotApprovedDataSum > 0 Then
						sb.Append("<set color='FF4500' name=' Amount'  value='" & dtNotApprovedDataSum & "' toolText=' Amount' showName='0' link='j-LoadingFilesNotAttData-FilesData' />")
					Else
						sb.Append("<set color='FF4500' name=' Amount'  value='" & dtNotApprovedDataSum & "' toolText=' Amount' showName='0'  />")
					End If
				Else
					sb.Append("<set color='FF4500' name=' Amount'  value='" & dtNotApprovedSizeS & "' toolText=' Amount' showName='0'  />")
				End If

				' The claims bar follows the same count-then-sum pattern on REC_COUNT, and each of
				' its three branches closes the graph element itself.
				Dim dtNotApprovedSizeClaims As Object = dsetWaiting.Compute("count(REC_COUNT)", "FSTATUS<>'1'")
				If dtNotApprovedSizeClaims > 0 Then
					Dim dtNotApprovedSizeClaimsSum As Object = dsetWaiting.Compute("SUM(REC_COUNT)", "FSTATUS<>'1'")
					If dtNotApprovedSizeClaimsSum > 0 Then
						sb.Append("<set color='990033' name='No Of Claims'  value='" & dtNotApprovedSizeClaimsSum & "' toolText='No Of Claims' showName='0' link='j-LoadingFilesDataResub-Files' />")
						sb.Append("</graph>")
					Else
						sb.Append("<set color='990033' name='No Of Claims'  value='" & dtNotApprovedSizeClaimsSum & "' toolText='No Of Claims' showName='0' />")
						sb.Append("</graph>")
					End If
				Else
					sb.Append("<set color='990033' name='No Of Claims'  value='" & dtNotApprovedSizeClaims & "' toolText='No Of Claims' showName='0' />")
					sb.Append("</graph>")
				End If
			Else
				' With no rows at all, three zero-valued bars without links are written and the
				' graph is closed.
				sb.Append("<set color='008ee4' name='No Of Files'  value='0' toolText='Not ReSub' showName='0'/>")
				sb.Append("<set color='FFA500' name=' Amount'  value='0' toolText='ReSub' showName='0'  />")
				sb.Append("<set color='990033' name='No Of Claims'  value='0' toolText='No Of Claims' showName='0'  />")
				sb.Append("</graph>")
			End If

		Catch ex As Exception
			objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
		End Try
		Return sb.ToString

	End Function

	''' <summary>
	''' Classifies each distinct bill number in the range from its summary rows. It charts the total
	''' number of bills alongside how many are fully paid, fully rejected or partially paid; none of
	''' these bars carry links.
	''' </summary>
	<WebMethod()> _
	Public Shared Function LoadRejectedChart(ByVal paramData As Dictionary(Of String, String)) As String
		Dim objGen As New GenFunction
		Dim objIBLL As New InsuranceBLL
		Dim sb As New System.Text.StringBuilder
		Dim fromDate, toDate As Date
		Dim fromDateS As String = paramData("fromDate")
		Dim toDateS As String = paramData("toDate")
		Dim dtbFullyRejected As DataRow()
		Dim dtbApproved As DataRow()
		Dim dtbBillSummary As DataTable
		Dim dtbBillRows As DataTable
		Dim dtbPartiallyPaid As DataRow()
		Dim dtbmain As New DataTable
		Dim strStutus As String
		' dtbmain collects one billno/status row per classified bill, and the status bars are
		' counted from it after the loop.
		dtbmain.Columns.Add("billno")
		dtbmain.Columns.Add("status")

		Try

			If fromDateS = "" Then
				fromDateS = Format(DateTime.Now, "dd/MM/yyyy")
			End If
			If toDateS = "" Then
				toDateS = Format(DateTime.Now, "dd/MM/yyyy")
			End If

			objGen.ConvertToDate(fromDateS, fromDate, "dd/MM/yyyy")
			objGen.ConvertToDate(toDateS, toDate, "dd/MM/yyyy")

			If fromDate > toDate Then
				Throw New Exception("From Date cannot be greater than To Date")
			End If

			dtbBillSummary = objIBLL.GetEClaimBIllSummary(fromDate, toDate, "", "")


			' ToTable(True, "BILLNO") keeps only distinct bill numbers, so a bill spread over
			' several summary rows is classified once.
			Dim billNos As Object() = (From row As DataRow In dtbBillSummary.DefaultView.ToTable(True, "BILLNO").Rows Select row("BILLNO")).ToArray

			strStutus = ""

			Dim unrejectedRows As Integer = 0
			Dim unpaidRows As Integer = 0

			For k As Integer = 0 To billNos.Length - 1
				' Every value in billNos comes from this same table, so this Select always
				' matches at least one row and CopyToDataTable, which throws on an empty source,
				' gets input.
				dtbBillRows = dtbBillSummary.Select("BILLNO='" & billNos(k) & "'").CopyToDataTable

				Dim dtClaimNo As DataTable
				If Not dtbBillRows Is Nothing AndAlso dtbBillRows.Rows.Count > 0 Then
					Dim total As Integer = dtbBillRows.Rows.Count

					' Both counters are reset for each bill, so counts from the previous bill
					' never carry over.
					unrejectedRows = 0
					unpaidRows = 0
					' unrejectedRows counts the rows whose REJ is 0, and unpaidRows counts the
					' rows whose COPAY is 0. Each Count guard avoids calling CopyToDataTable on an
					' empty array, which throws.
					If dtbBillRows.Select("REJ=0").Count > 0 Then
						dtClaimNo = dtbBillRows.Select("REJ=0").CopyToDataTable
						unrejectedRows = dtClaimNo.Rows.Count
					End If
					If dtbBillRows.Select("COPAY=0").Count > 0 Then
						dtClaimNo = dtbBillRows.Select("COPAY=0").CopyToDataTable
						unpaidRows = dtClaimNo.Rows.Count
					End If
					' The fully paid test runs first, so a bill whose rows all have REJ=0 is fully
					' paid even if every COPAY is also 0. Example: REJ 0,0,0 gives fully paid. REJ
					' 0,7,0 with COPAY 0,0,0 gives fully rejected. REJ 0,7,0 with COPAY 0,4,0
					' gives partially paid.
					If total = unrejectedRows Then
						strStutus = "fully paid"
					ElseIf unpaidRows = total Then
						strStutus = "fully rejected"
					Else
						strStutus = "partially paid"
					End If

					Dim dr As DataRow = dtbmain.NewRow
					dr("billno") = billNos(k)
					dr("status") = strStutus
					dtbmain.Rows.Add(dr)

				End If

			Next

			' An empty summary leaves billNos empty and skips the loop, so the chart still has
			' four zero-valued bars rather than a No Data set.
			sb.Append("<graph xAxisName='From " + Format(fromDate, "dd/MMM/yyyy") + " To " + Format(toDate, "dd/MMM/yyyy") + "' yAxisName='Count' labelDisplay='wrap' plotSpacePercent='35' baseFontSize='9' >")


			' Total Bills is the number of distinct bill numbers, not the number of summary rows.
			Dim total1 As Integer = billNos.Count

			If Not IsNothing(total1) Then
				If total1 > 0 Then
					sb.Append("<set color='FF4500' name='Total Bills'  value='" & total1 & "' toolText='Total Bills' showName='0' />")
				Else
					sb.Append("<set color='FF4500' name='Total Bills'  value='" & total1 & "' toolText='Total Bills' showName='0' />")
				End If
			End If

			' The status text in each filter must match the text assigned in the loop, or that bar
			' will always count zero.
			dtbApproved = dtbmain.Select("status='fully paid'")
			If IsNothing(dtbApproved) = False Then
				If dtbApproved.Count > 0 Then
					sb.Append("<set color='FFA500' name='Fully paid'  value='" & dtbApproved.Count & "' toolText='Fully Bills' showName='0' />")
				Else
					sb.Append("<set color='FFA500' name='Fully paid'  value='" & dtbApproved.Count & "' toolText='Fully Bills' showName='0' />")
				End If
			Else
				sb.Append("<set color='FFA500' name='Fully paid'  value='" & dtbApproved.Count & "' toolText='Fully Bills' showName='0' />")
			End If

			dtbFullyRejected = dtbmain.Select("status='fully rejected'")
			If IsNothing(dtbFullyRejected) = False Then
				If dtbFullyRejected.Count > 0 Then
					sb.Append("<set color='990033' name='Fully rejected'  value='" & dtbFullyRejected.Count & "' toolText='Fully rejected' showName='0' />")
				Else
					sb.Append("<set color='990033' name='Fully rejected'  value='" & dtbFullyRejected.Count & "' toolText='Fully rejected' showName='0' />")
				End If
			Else
				sb.Append("<set color='990033' name='Fully rejected'  value='" & dtbFullyRejected.Count & "' toolText='Fully rejected' showName='0' />")
			End If

			dtbPartiallyPaid = dtbmain.Select("status='partially paid'")
			If IsNothing(dtbPartiallyPaid) = False Then
				If dtbPartiallyPaid.Count > 0 Then
					sb.Append("<set color='#BEF781' name='partially paid'  value='" & dtbPartiallyPaid.Count & "' toolText='partially paid' showName='0' />")
				Else
					sb.Append("<set color='#BEF781' name='partially paid'  value='" & dtbPartiallyPaid.Count & "' toolText='partially paid' showName='0' />")
				End If
			Else
				sb.Append("<set color='#BEF781' name='partially paid'  value='" & dtbPartiallyPaid.Count & "' toolText='partially paid' showName='0' />")
			End If
			sb.Append("</graph>")

		Catch ex As Exception
			' The graph element is opened only after the loop, so an exception during
			' classification leaves sb empty and the method returns an empty string.
			objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
		End Try


		Return sb.ToString

	End Function

#End Region

End Class
