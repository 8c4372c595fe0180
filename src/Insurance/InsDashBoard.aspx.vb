' Code-behind for an insurance dashboard page. It declares the server controls bound to the
' markup, including filter dropdowns, paging buttons, result grids and hidden fields. On the first
' request it looks up the current user's group key from session values, keeps that key in a hidden
' field and draws the dashboard for it with a page count starting at 1. On every request,
' postbacks included, it calls the session check.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Cylaza.Sysatro.CAS.Domain

Partial Class Insurance_InsDashBoard
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Each protected WithEvents field matches a server control ID in the markup, so ASP.NET
    ''' assigns the control to it and its events can be handled here by name.
    ''' </summary>
    Protected WithEvents divDashBoard As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents DivEclaimUpload As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents hidCurpage As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents btnNext As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnPrev As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnIF As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnload As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnreload As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents divButtons As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents ddldaterange As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents hdnrange As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents ddlMonth As Global.System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents tdmonth As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents ddlQuarter As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents tdQuarter As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents txtfrm As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtto As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents ddlType As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddlbasedon As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddlbasedonamount As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents grdClinic As Global.System.Web.UI.WebControls.GridView
    Protected WithEvents divClinicGrid As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents grdcustomer As Global.System.Web.UI.WebControls.GridView
    Protected WithEvents divCustomer As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents grdrejcategory As Global.System.Web.UI.WebControls.GridView
    Protected WithEvents divrejcategory As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents btnIFRejShow As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents divfilter As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents UpdatePanel1 As Global.System.Web.UI.UpdatePanel
    Protected WithEvents hidden_button As Global.System.Web.UI.WebControls.Button
    Protected WithEvents hdn_banner As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdn_value As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdn_url As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnpath As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnActionState As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Holds the group key from the first lookup row. Postbacks skip the lookup, so they rely on
    ''' this value coming back with the posted form.
    ''' </summary>
    Protected WithEvents hdngroupkey As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnType As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnfrm As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnto As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdndenialcode As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdncustcode As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnmhcodes As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnbasedon As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnmodules As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnamounttype As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnbtnClick As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btn_addnewrequest As Global.System.Web.UI.WebControls.Button
    Protected WithEvents litData As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents MsgButton As Global.System.Web.UI.WebControls.Button

    ''' <summary>
    ''' Helper instances are created with each page instance, so every request gets new ones.
    ''' </summary>
    Dim objGenFun As New GenFunction
    Dim Classobj As New ClassDbFunctions
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Only the first GET does the group lookup and draws the dashboard. Postbacks skip both
        ' and keep only the trailing session check.
        If Not IsPostBack Then
            objGenFun.CheckSession()
            RunScript("$('#divLoadMessage').html('Refreshing....');", False)

            Dim objBLL As New InsuranceBLL
            ' Both session values pass through CStr before the call, so the lookup gets strings
            ' for the user code and the HoCode value.
            Dim dt As DataTable = objBLL.GetGroupCodeForUser(CStr(Session("UserCode")), CStr(Session("HoCode")))
            ' A null table or one with no rows leaves the hidden key unset and draws nothing, so
            ' the page shows no dashboard.
            If Not IsNothing(dt) Then
                If dt.Rows.Count > 0 Then
                    ' Only the first row is read. Any further rows for the same user are ignored.
                    hdngroupkey.Value = CStr(dt.Rows(0)("GRP_KEY"))
                    ' The raw GRP_KEY cell is passed, not the string stored above, together with
                    ' the literal "IN" and the current page count, which is 1 on a new page.
                    DrawDashboard(dt.Rows(0)("GRP_KEY"), "IN", nDashPgCount)
                End If
            End If
        End If

        ' Sits outside the postback check, so it runs on every request. On the first load it is
        ' called a second time, after the dashboard is drawn.
        objGenFun.CheckSession()
    End Sub

    ''' <summary>
    ''' Field initializers run when the page object is built, before Page_Load, so declaring it
    ''' below its use is fine. Each request builds a new page object, so the count starts at 1
    ''' again.
    ''' </summary>
    Dim nDashPgCount As Integer = 1
End Class
