' Stand-in for the site's sign-in page, which is not part of this code: it records the user code and
' head-office code it is given, from its form or on a link (Login.aspx?UserCode=..&HoCode=..), in the
' session as UserCode and HoCode and goes to the dashboard. It checks no password.
Public Class SignInStub
    Implements IHttpHandler, System.Web.SessionState.IRequiresSessionState

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        If context.Request("UserCode") <> "" Then
            context.Session("UserCode") = context.Request("UserCode")
            context.Session("HoCode") = context.Request("HoCode")
            context.Response.Redirect("~/Insurance/InsDashBoard.aspx")
        Else
            context.Response.Write("<html><body><form method='post'>User code <input name='UserCode' /> Head office <input name='HoCode' /> <input type='submit' value='Sign in' /></form></body></html>")
        End If
    End Sub
End Class
