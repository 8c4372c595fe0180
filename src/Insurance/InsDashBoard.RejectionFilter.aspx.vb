' Serves the insurance dashboard's rejection widgets. A shared web method reads the dashboard
' settings for the session user's group and reports which rejection widgets are enabled.
' Server-click handlers fill the clinic, customer and denial-category grids. One handler draws the
' rejection view for the session's group and then clicks a client button. Another redraws the
' whole dashboard and rebinds the three grids. Each handler resolves the group from the session's
' UserCode and HoCode, taking only the first row returned.
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.Services
Imports System.Data
Imports System.Web.Script.Serialization

Partial Class Insurance_InsDashBoard
    Inherits System.Web.UI.Page

#Region "Drawing Insurance Dashboard"

    ''' <summary>
    ''' Builds a comma-terminated list of enabled rejection widget ids. For example, settings rows
    ''' for InitialRejectionDetails and then FinalRejectionDetails give
    ''' "InitialRejectionDetails,FinalRejectionDetails,". Any other DBC_UNIQUEID is skipped, and a
    ''' repeated row is listed twice.
    ''' </summary>
    <WebMethod()>
    Public Shared Function DrawDashboardIF(ByVal paramData As Dictionary(Of String, String)) As String
        Dim dtSettings As New DataTable
        Dim dt1 As DataTable
        Dim objGenFun As New GenFunction()
        objGenFun.CheckSession()

        dt1 = New Cylaza.Sysatro.CAS.Domain.InsuranceBLL().GetGroupCodeForUser(HttpContext.Current.Session("UserCode"), HttpContext.Current.Session("HoCode"))
        If Not IsNothing(dt1) AndAlso dt1.Rows.Count > 0 Then
            dtSettings = New Cylaza.Sysatro.CAS.Domain.InsuranceBLL().GetDashboardSettings(dt1.Rows(0)("GRP_KEY"), "IN")
        End If

        Dim strTemp As String = ""
        ' When no group is found, dtSettings stays an empty table, so the loop never runs and an
        ' empty string is returned.
        For grl As Integer = 0 To dtSettings.Rows.Count - 1
            Select Case dtSettings.Rows(grl)("DBC_UNIQUEID")
                Case "InitialRejectionDetails"
                    strTemp = strTemp & "InitialRejectionDetails,"
                Case "FinalRejectionDetails"
                    strTemp = strTemp & "FinalRejectionDetails,"

            End Select
        Next

        Return strTemp
    End Function
    Protected Sub btnload_ServerClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnload.ServerClick
        Call BindClinic()
        Call BindCustomer()
        Call BindCategory()
    End Sub
    Private Sub BindClinic()
        Dim objBLL As New Cylaza.Sysatro.CAS.Domain.InsuranceBLL()
        Dim dt As New DataTable
        dt = objBLL.GetMultiHospital()
        ' When the query returns no rows, the grid is not rebound and is left as it was.
        If dt.Rows.Count > 0 Then
            grdClinic.DataSource = dt
            grdClinic.DataBind()
        End If
    End Sub
    Private Sub BindCustomer()
        Dim objBLL As New Cylaza.Sysatro.CAS.Domain.InsuranceBLL()
        Dim dt As New DataTable
        dt = objBLL.GetCustomer("", "", "")
        If dt.Rows.Count > 0 Then
            grdcustomer.DataSource = dt
            grdcustomer.DataBind()
        End If
    End Sub
    Private Sub BindCategory()
        Dim objBLL As New Cylaza.Sysatro.CAS.Domain.InsuranceBLL()
        Dim dt As New DataTable
        dt = objBLL.GetDenialCategory()
        If dt.Rows.Count > 0 Then
            grdrejcategory.DataSource = dt
            grdrejcategory.DataBind()
        End If
    End Sub


    Protected Sub btnIFRejShow_ServerClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnIFRejShow.ServerClick

        ' The group is looked up for the session's user; the posted hidden field can be changed.
        Dim dt1 As DataTable = New Cylaza.Sysatro.CAS.Domain.InsuranceBLL().GetGroupCodeForUser(Session("UserCode"), Session("HoCode"))
        ' Without a group nothing is drawn, but the client click below still runs.
        If Not IsNothing(dt1) AndAlso dt1.Rows.Count > 0 Then DrawDashboardIFRejection(dt1.Rows(0)("GRP_KEY"), "IN", 1)
        ' The client id comes from the control, so the selector holds on every host.
        RunScript("$('#" & btnIF.ClientID & "').click();", True)
    End Sub
    Protected Sub btnreload_ServerClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnreload.ServerClick
        objGenFun.CheckSession()
        ' The message is queued before the group lookup, so it appears even when no group is
        ' found.
        RunScript("$('#divLoadMessage').html('Refreshing....');", False)
        Dim dt1 As DataTable = New Cylaza.Sysatro.CAS.Domain.InsuranceBLL().GetGroupCodeForUser(Session("UserCode"), Session("HoCode"))
        If Not IsNothing(dt1) AndAlso dt1.Rows.Count > 0 Then
            ' The hidden field is refreshed from the session's group before the dashboard is
            ' drawn.
            hdngroupkey.Value = dt1.Rows(0)("GRP_KEY")
            DrawDashboard(dt1.Rows(0)("GRP_KEY"), "IN", nDashPgCount)
        End If
        Call BindClinic()
        Call BindCustomer()
        Call BindCategory()
    End Sub


#End Region
End Class
