' Builds chart XML for an insurance dashboard through three shared web methods, each taking a
' dictionary with "fromDate" and "toDate" strings in dd/MM/yyyy form. Each method defaults a blank
' date to today, converts both, rejects a reversed range and pulls DataTables from InsuranceBLL.
' It then writes a <graph> element whose <set> children carry one count per status in a fixed
' order. A set gets a link attribute only when its count is above zero. Failures inside the Try
' are logged through GenFunction, and the XML built so far is returned. RunScript is a separate
' page helper for registering client script.
#Region ""
#End Region
Imports System.Data
Imports Cylaza.Sysatro.CAS.Domain
Imports System.Web.UI
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Collections.Generic
Imports System.Web.Services
Imports System.IO
Imports System.Text

Partial Class Insurance_InsDashBoard
    Inherits System.Web.UI.Page

#Region "Global Declarations"

#End Region

#Region ""
    ''' <summary>
    ''' With addScriptTag True the code is wrapped in a jQuery document-ready handler, so it runs
    ''' after the page has loaded instead of where the block is emitted.
    ''' </summary>
    Private Sub RunScript(ByVal Script As String, Optional ByVal addScriptTag As Boolean = False)
        If addScriptTag = True Then Script = "$(document).ready(function() {   " & Script & "});"
        ' The key is the current time to the second followed by Rnd(1500), which with a positive
        ' argument yields the next pseudo-random Single below 1. ScriptManager skips a second
        ' block with the same type and key, so the random part makes a collision between calls in
        ' the same second unlikely. The final True makes ScriptManager add the <script> tags
        ' itself, so addScriptTag only controls the ready wrapper.
        ScriptManager.RegisterClientScriptBlock(Me, Me.GetType(), DateTime.Now.ToString("yyyyMMddHHmmss") & Rnd(1500), Script, True)

    End Sub
#End Region
    ''' <summary>
    ''' Returns a four-bar chart (Request, Process, Acknowledge, Return) whose values are column
    ''' sums over the rows GetReimbursmentRequests returns for the range, not row counts. Example:
    ''' REQ values 2, 0 and 5 across three rows give a Request set with value 7 and a link.
    ''' </summary>
    <WebMethod()>
    Public Shared Function LoadReimbursment(ByVal paramData As Dictionary(Of String, String)) As String
        Dim objGenFun As New GenFunction
        Dim strStartDt As Date
        Dim objDB As New InsuranceBLL
        Dim objDataVarify As New DataTable
        Dim sXml As New StringBuilder
        Dim strEndDt As Date
        Dim sFromDate As String
        ' Both keys must be present. The Dictionary indexer throws KeyNotFoundException for a
        ' missing key, and because this runs before the Try, that exception reaches the caller
        ' without being logged.
        sFromDate = paramData("fromDate")
        Dim sToDate As String
        sToDate = paramData("toDate")
        Try
            ' VB string equality treats Nothing as equal to "", so a null value defaults to today
            ' just like an empty one. Today is formatted in the same dd/MM/yyyy pattern that the
            ' conversion below is given.
            If sFromDate = "" Then sFromDate = Format(DateTime.Now, "dd/MM/yyyy")
            If sToDate = "" Then sToDate = Format(DateTime.Now, "dd/MM/yyyy")
            objGenFun.ConvertToDate(sFromDate, strStartDt, "dd/MM/yyyy")
            objGenFun.ConvertToDate(sToDate, strEndDt, "dd/MM/yyyy")
            ' Thrown inside the Try, so it is caught below and logged. The method then returns an
            ' empty string, because nothing has been appended yet.
            If strStartDt > strEndDt Then Throw New Exception("From Date cannot be greater than To Date")
            objDataVarify = objDB.GetReimbursmentRequests(strStartDt, strEndDt)
            ' The axis label writes the range with MMM, an abbreviated month name from the current
            ' culture. Everything after this append sits inside the graph element, so an exception
            ' from here on returns text with no closing </graph>.
            sXml.Append("<graph xAxisName='From " & Format(strStartDt, "dd/MMM/yyyy") & " To " & Format(strEndDt, "dd/MMM/yyyy") & "' yAxisName='Count' labelDisplay='wrap'  baseFontSize='9'  >")
            Dim objRequest As Object
            ' Compute with an empty filter sums the column over every row. With no rows, or only
            ' null values, the result is DBNull, which falls to the zero branch below. A missing
            ' REQ column throws and ends the method through the Catch.
            objRequest = objDataVarify.Compute("sum(REQ)", "")
            If IsNothing(objRequest) = False Then
                ' The > 0 test compares an Object late-bound, and AndAlso keeps it from running on
                ' DBNull. Both zero and DBNull produce an explicit value='0' set without a link,
                ' so the bar stays in the chart.
                If Not IsDBNull(objRequest) AndAlso objRequest > 0 Then

                    ' Only the positive branch carries the link attribute; the same sum-or-zero
                    ' pattern repeats for the other three columns.
                    sXml.Append("<set color='008ee4' name='Request'   value='" & objRequest & "' toolText='Request' showName='0' link='j-yourfun1-requestDashBoard' />")
                Else
                    sXml.Append("<set color='008ee4' name='Request'   value='0' toolText='Request' showName='0'   />")
                End If
            End If

            Dim objCheck As Object
            ' The chk column feeds the Process bar.
            objCheck = objDataVarify.Compute("sum(chk)", "")
            If IsNothing(objCheck) = False Then
                If Not IsDBNull(objCheck) AndAlso objCheck > 0 Then

                    sXml.Append("<set color='FFD700' name='Process'  value='" & objCheck & "' toolText='Process' showName='0' link='j-yourfun2-checkDashBoard'/>")
                Else
                    sXml.Append("<set color='FFD700' name='Process'  value='0' toolText='Process' showName='0'/>")
                End If
            End If
            Dim objAck As Object
            objAck = objDataVarify.Compute("sum(Ack)", "")
            If IsNothing(objAck) = False Then
                If Not IsDBNull(objAck) AndAlso objAck > 0 Then

                    sXml.Append("<set color='#BEF781' name='Acknowledge'  value='" & objAck & "' toolText='Acknowledge' showName='0'  link='j-yourfun3-AcknowledgeDashBoard' />")
                Else
                    sXml.Append("<set color='#BEF781' name='Acknowledge'  value='0' toolText='Acknowledge' showName='0'   />")
                End If
            End If
            Dim objReturn As Object
            ' The Ret column feeds the last bar. The order of these appends fixes the order of the
            ' sets in the XML.
            objReturn = objDataVarify.Compute("sum(Ret)", "")
            If IsNothing(objReturn) = False Then
                If Not IsDBNull(objReturn) AndAlso objReturn > 0 Then
                    sXml.Append("<set color='33CC33' name='Return'  value='" & objReturn & "' toolText='Return' showName='0'  link='j-yourfun4-returnDashBoard' />")
                Else
                    sXml.Append("<set color='33CC33' name='Return'  value='0' toolText='Return' showName='0'  />")
                End If
            End If

            ' The closing tag is written only when every step above succeeded.
            sXml.Append("</graph>")


        Catch ex As Exception
            ' The log line carries the method name, the message and the request's raw URL. The
            ' exception is swallowed, so the caller gets an ordinary string result rather than a
            ' fault.
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
        ' On success this is the full XML. After a failure it is either empty or unterminated
        ' text, depending on where the exception occurred.
        Return sXml.ToString()
    End Function
    <WebMethod()>
    Public Shared Function LoadProcedureChart(ByVal paramData As Dictionary(Of String, String)) As String
        Dim objGenFun As New GenFunction
        Dim strStartDt As Date
        Dim objDB As New InsuranceBLL
        Dim objDataVarify As New DataTable
        Dim objDataClosed As New DataTable
        Dim objDataAck As New DataTable
        Dim sXml As New StringBuilder
        Dim strEndDt As Date
        Dim sFromDate As String
        sFromDate = paramData("fromDate")
        Dim sToDate As String
        sToDate = paramData("toDate")
        Try
            If sFromDate = "" Then sFromDate = Format(DateTime.Now, "dd/MM/yyyy")
            If sToDate = "" Then sToDate = Format(DateTime.Now, "dd/MM/yyyy")
            objGenFun.ConvertToDate(sFromDate, strStartDt, "dd/MM/yyyy")
            objGenFun.ConvertToDate(sToDate, strEndDt, "dd/MM/yyyy")
            If strStartDt > strEndDt Then Throw New Exception("From Date cannot be greater than To Date")
            ' All three tables are fetched before any XML is written, so a failing fetch returns
            ' an empty string.
            objDataVarify = objDB.GetProcedureRequests(strStartDt, strEndDt, "ALL", "All", "", "", "", "", "S")
            objDataClosed = objDB.GetProcedureRequests(strStartDt, strEndDt, "PALL", "", "", "", "", "", "ALL")
            objDataAck = objDB.GetProcedureRequests(strStartDt, strEndDt, "Insprereq", "", "", "", "", "", "ALL")
            sXml.Append("<graph xAxisName='From " & Format(strStartDt, "dd/MMM/yyyy") & " To " & Format(strEndDt, "dd/MMM/yyyy") & "' yAxisName='Count' labelDisplay='wrap'  baseFontSize='9'  >")
            Dim RowVerify() As DataRow
            ' DataTable.Select returns a possibly empty array, not Nothing, so the IsNothing guard
            ' passes and Count decides between the linked set and the zero set. Example: four rows
            ' with INC_CLOSE 'N' give value='4' with a link.
            RowVerify = objDataClosed.Select("INC_CLOSE='N'")
            If IsNothing(RowVerify) = False Then
                If RowVerify.Count > 0 Then
                    sXml.Append("<set color='008ee4' name='Pending'   value='" & RowVerify.Count & "' toolText='Pending' showName='0' link='j-yourfunctionname3-pendingpDashBoard' />")
                Else
                    sXml.Append("<set color='008ee4' name='Pending'   value='0' toolText='Pending' showName='0'   />")
                End If
            End If
            Dim RowCheck() As DataRow
            ' Sent, Completed and the three external-query bars read objDataVarify, while Pending
            ' and Int.QueryAsked read objDataClosed.
            RowCheck = objDataVarify.Select("INC_CLOSE='S'")
            If IsNothing(RowCheck) = False Then
                If RowCheck.Count > 0 Then
                    sXml.Append("<set color='FFD700' name='Sent'  value='" & RowCheck.Count & "' toolText='Sent' showName='0' link='j-yourfunctionname-sentpDashBoard'/>")
                Else
                    sXml.Append("<set color='FFD700' name='Sent'  value='0' toolText='Sent' showName='0'/>")
                End If
            End If


            Dim RowClosed() As DataRow
            RowClosed = objDataVarify.Select("INC_CLOSE='Y'")
            If IsNothing(RowClosed) = False Then
                If RowClosed.Count > 0 Then
                    sXml.Append("<set color='CD524D' name='Completed'  value='" & RowClosed.Count & "' toolText='Completed' showName='0' link='j-yourfunctionname2-completedpDashBoard'  /> ")
                Else
                    sXml.Append("<set color='CD524D' name='Completed'  value='0' toolText='Completed' showName='0'   /> ")

                End If

            End If

            Dim RowResReq() As DataRow
            ' The 'I' code is counted from objDataClosed, the same table that feeds Pending.
            RowResReq = objDataClosed.Select("INC_CLOSE='I'")

            If IsNothing(RowResReq) = False Then
                If RowResReq.Count > 0 Then


                    ' name holds the short label and toolText the long form; the two differ only
                    ' for the query bars.
                    sXml.Append("<set color='#BEF781' name='Int.QueryAsked'  value='" & RowResReq.Count & "' toolText='Internal Query Asked' showName='0'  link='j-yourfunctionname4-InterQueryAskpDashBoard' />")
                Else
                    sXml.Append("<set color='#BEF781' name='Int.QueryAsked'  value='0' toolText='Internal Query Asked' showName='0'   />")

                End If
            End If
            Dim RowAck() As DataRow
            ' Only this bar uses the Insprereq table.
            RowAck = objDataAck.Select("INC_CLOSE='E'")

            If IsNothing(RowAck) = False Then
                If RowAck.Count > 0 Then


                    sXml.Append("<set color='33CC33' name='Int.QueryReplied'  value='" & RowAck.Count & "' toolText='Internal Query Replied' showName='0'  link='j-yourfunctionname5-InterQueryReppDashBoard' />")
                Else
                    sXml.Append("<set color='33CC33' name='Int.QueryReplied'  value='0' toolText='Internal Query Replied' showName='0'  />")

                End If
            End If
            Dim RowQuery() As DataRow
            RowQuery = objDataVarify.Select("INC_CLOSE='Q'")

            If IsNothing(RowQuery) = False Then
                If RowQuery.Count > 0 Then


                    sXml.Append("<set color='990033' name='Ext.QueryAsked'  value='" & RowQuery.Count & "' toolText='External Query Asked' showName='0'  link='j-yourfunctionname6-ExterQueryAskpDashBoard'/>")
                Else
                    sXml.Append("<set color='990033' name='Ext.QueryAsked'  value='0' toolText='External Query Asked' showName='0'  />")

                End If
            End If
            Dim RowQueryReply() As DataRow
            RowQueryReply = objDataVarify.Select("INC_CLOSE='D'")

            If IsNothing(RowQueryReply) = False Then
                If RowQueryReply.Count > 0 Then
                    sXml.Append("<set color='FF4500' name='Ext.QueryReplied'  value='" & RowQueryReply.Count & "' toolText='External Query Replied' showName='0'  link='j-yourfunctionname7-ExterQueryReppDashBoard' />")
                Else
                    sXml.Append("<set color='FF4500' name='Ext.QueryReplied'  value='0' toolText='External Query Replied' showName='0'   />")
                End If
            End If
            Dim RowQuerySub() As DataRow
            ' Each filter compares a single-character code. A missing INC_CLOSE column raises an
            ' evaluation error, which is caught and logged, and the graph is left unclosed.
            RowQuerySub = objDataVarify.Select("INC_CLOSE='W'")

            If IsNothing(RowQuerySub) = False Then
                If RowQuerySub.Count > 0 Then
                    sXml.Append("<set color='CCCCCC' name='Ext.QuerySubmitted'  value='" & RowQuerySub.Count & "' toolText='External Query Submitted' showName='0'  link='j-yourfunctionname8-ExterQuerySubDashBoard' />")
                Else
                    sXml.Append("<set color='CCCCCC' name='Ext.QuerySubmitted'  value='0' toolText='External Query Submitted' showName='0'   />")
                End If
            End If
            ' Reached only if every Select above succeeded.
            sXml.Append("</graph>")


        Catch ex As Exception
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
        ' Returns the same kinds of result as the reimbursement chart: full XML, empty, or
        ' unterminated.
        Return sXml.ToString()
    End Function


    ''' <summary>
    ''' Uses the same row-counting scheme over INS_STATUS, with two GetSurgeryRequests calls.
    ''' Pending, Int.QueryAsked and Int.QueryReplied count rows of the PAll table. Sent, Approved,
    ''' Rejected and the three external-query bars count rows of the All table. Here the dates are
    ''' passed as the sixth and seventh arguments rather than the first two.
    ''' </summary>
    <WebMethod()>
    Public Shared Function LoadSurgeryChart(ByVal paramData As Dictionary(Of String, String)) As String
        Dim objGenFun As New GenFunction
        Dim strStartDt As Date
        Dim objDB As New InsuranceBLL
        Dim objDatActi As New DataTable
        Dim objDataProc As New DataTable
        Dim sXml As New StringBuilder
        Dim strEndDt As Date
        Dim sFromDate As String
        sFromDate = paramData("fromDate")
        Dim sToDate As String
        sToDate = paramData("toDate")
        Try
            If sFromDate = "" Then sFromDate = Format(DateTime.Now, "dd/MM/yyyy")
            If sToDate = "" Then sToDate = Format(DateTime.Now, "dd/MM/yyyy")
            objGenFun.ConvertToDate(sFromDate, strStartDt, "dd/MM/yyyy")
            objGenFun.ConvertToDate(sToDate, strEndDt, "dd/MM/yyyy")
            If strStartDt > strEndDt Then Throw New Exception("From Date cannot be greater than To Date")
            objDatActi = objDB.GetSurgeryRequests("PAll", "", "", "", "", strStartDt, strEndDt, "", "")
            objDataProc = objDB.GetSurgeryRequests("All", "", "", "", "", strStartDt, strEndDt, "", "")
            ' plotSpacePercent='35' appears only on this chart, which has nine bars, more than the
            ' other two.
            sXml.Append("<graph xAxisName='From " & Format(strStartDt, "dd/MMM/yyyy") & " To " & Format(strEndDt, "dd/MMM/yyyy") & "' yAxisName='Count' labelDisplay='wrap' plotSpacePercent='35' baseFontSize='9' >")
            Dim RowPending() As DataRow
            ' Select returns an array even when no row matches, so Count is always defined here.
            RowPending = objDatActi.Select("INS_STATUS='P'")
            If IsNothing(RowPending) = False Then
                If RowPending.Count > 0 Then
                    sXml.Append("<set color='008ee4' name='Pending'  value='" & RowPending.Count & "' toolText='Pending' showName='0' link='j-LoadingSurgery-pendingSDashBoard' />")

                Else
                    ' This else branch writes RowPending.Count, which is 0 at this point. The
                    ' output therefore matches the literal '0' the other methods use, and the same
                    ' holds for every else branch below.
                    sXml.Append("<set color='008ee4' name='Pending'  value='" & RowPending.Count & "' toolText='Pending' showName='0' />")
                End If
            End If
            Dim RowSent() As DataRow
            RowSent = objDataProc.Select("INS_STATUS='S'")
            If IsNothing(RowSent) = False Then
                If RowSent.Count > 0 Then
                    sXml.Append("<set color='FFD700' name='Sent'  value='" & RowSent.Count & "' toolText='Sent' showName='0'  link='j-LoadingSurgery2-sentSDashBoard'/>")
                Else
                    sXml.Append("<set color='FFD700' name='Sent'  value='" & RowSent.Count & "' toolText='Sent' showName='0' />")
                End If
            End If
            Dim RowApp() As DataRow
            RowApp = objDataProc.Select("INS_STATUS='A'")
            If IsNothing(RowApp) = False Then
                If RowApp.Count > 0 Then
                    sXml.Append("<set color='CD524D' name='Approved'  value='" & RowApp.Count & "' toolText='Approved' showName='0' link='j-LoadingSurgery3-approvedSDashBoard' />")
                Else
                    sXml.Append("<set color='CD524D' name='Approved'  value='" & RowApp.Count & "' toolText='Approved' showName='0' />")
                End If
            End If
            Dim RowRej() As DataRow
            RowRej = objDataProc.Select("INS_STATUS='R'")
            If IsNothing(RowRej) = False Then
                If RowRej.Count > 0 Then
                    sXml.Append("<set color='FFA500' name='Rejected'  value='" & RowRej.Count & "' toolText='Rejected' showName='0' link='j-LoadingSurgery4-rejectedSDashBoard' />")
                Else
                    sXml.Append("<set color='FFA500' name='Rejected'  value='" & RowRej.Count & "' toolText='Rejected' showName='0' />")
                End If
            End If
            Dim RowResReq() As DataRow
            RowResReq = objDatActi.Select("INS_STATUS='I'")
            If IsNothing(RowResReq) = False Then
                If RowResReq.Count > 0 Then
                    sXml.Append("<set color='#BEF781' name='Int.QueryAsked'  value='" & RowResReq.Count & "' toolText='Internal Query Asked' showName='0'  link='j-LoadingSurgery5-IntQueryAskedSDashBoard'/>")
                Else
                    sXml.Append("<set color='#BEF781' name='Int.QueryAsked'  value='" & RowResReq.Count & "' toolText='Internal Query Asked' showName='0' />")
                End If
            End If
            Dim RowAck() As DataRow
            RowAck = objDatActi.Select("INS_STATUS='E'")
            If IsNothing(RowAck) = False Then
                If RowAck.Count > 0 Then
                    sXml.Append("<set color='33CC33' name='Int.QueryReplied'  value='" & RowAck.Count & "' toolText='Internal Query Replied' showName='0' link='j-LoadingSurgery6-IntQueryRepliedSDashBoard' />")
                Else
                    sXml.Append("<set color='33CC33' name='Int.QueryReplied'  value='" & RowAck.Count & "' toolText='Internal Query Replied' showName='0' />")
                End If
            End If
            Dim RowQuery() As DataRow
            ' Q, D and W are counted from objDataProc, like Sent, Approved and Rejected.
            RowQuery = objDataProc.Select("INS_STATUS='Q'")
            If IsNothing(RowQuery) = False Then
                If RowQuery.Count > 0 Then
                    sXml.Append("<set color='990033' name='Ext.QueryAsked'  value='" & RowQuery.Count & "' toolText='External Query Asked' showName='0' link='j-LoadingSurgery7-ExtQueryAskedSDashBoard' />")
                Else
                    sXml.Append("<set color='990033' name='Ext.QueryAsked'  value='" & RowQuery.Count & "' toolText='External Query Asked' showName='0' />")
                End If
            End If
            Dim RowQueryReply() As DataRow
            RowQueryReply = objDataProc.Select("INS_STATUS='D'")
            If IsNothing(RowQueryReply) = False Then
                If RowQueryReply.Count > 0 Then
                    sXml.Append("<set color='FF4500' name='Ext.QueryReplied'  value='" & RowQueryReply.Count & "' toolText='External Query Replied' showName='0' link='j-LoadingSurgery8-ExtQueryRepliedSDashBoard' />")
                Else
                    sXml.Append("<set color='FF4500' name='Ext.QueryReplied'  value='" & RowQueryReply.Count & "' toolText='External Query Replied' showName='0' />")
                End If
            End If
            Dim RowQuerySub() As DataRow
            RowQuerySub = objDataProc.Select("INS_STATUS='W'")
            If IsNothing(RowQuerySub) = False Then
                If RowQuerySub.Count > 0 Then
                    sXml.Append("<set color='CCCCCC' name='Ext.QuerySubmitted'  value='" & RowQuerySub.Count & "' toolText='External Query Submitted' showName='0'   link='j-LoadingSurgeryResub-ExtQuerySubmittedSDashBoard' />")
                Else
                    sXml.Append("<set color='CCCCCC' name='Ext.QuerySubmitted'  value='" & RowQuerySub.Count & "' toolText='External Query Submitted' showName='0' />")
                End If
            End If
            ' Written only after all nine sets have been appended without error.
            sXml.Append("</graph>")


        Catch ex As Exception
            ' A failed fetch or filter ends up here and is logged with the method name and URL;
            ' nothing is rethrown.
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
        ' An empty string means the failure came before the opening tag; text without </graph>
        ' means it came after.
        Return sXml.ToString()
    End Function
End Class
