Imports Xunit

Public Class DashboardTests

    <Fact>
    Public Sub EightPanelsPageSixAtATimeWithNextAndPrev()
        ' Eight panels, so the first page shows the first six in the order given here.
        Site.Group("pager", "InsProcedureStatus", "InsSurgeryStatus", "InsPreApprovalStatus", "InsUploadedFilesStatus", "InsHoldedClaimBillStatus", "InsSubmittedClaimBIlls", "InsResubFilesStatus", "InsReimbursmentStatus")
        Dim objSite As Site = Site.SignIn("pager")
        Assert.Contains("Procedure Pre-Authorisation", objSite.Html)
        Assert.Contains("id='divInsSubmittedClaimBIlls'", objSite.Html)
        Assert.DoesNotContain("id='divInsResubFilesStatus'", objSite.Html)
        ' One loader is called per visible panel, in the group's order.
        Assert.Contains("LoadProcedureDetailsChart();LoadSurgeryDetailsChart();LoadPreapprovalDetailsChart();LoadFilesDetailsChart();LoadSubmissionRsbmissionDetailsChart();LoadRejectedDetailsChart();", objSite.Html)
        ' The paging buttons' container is displayed only because the panels exceed one page.
        Assert.Matches("id=""ctl00_DoctorContentPlaceHolder_divButtons""[^>]*display:block", objSite.Html)
        Assert.Contains("btnNext", objSite.Html)
        Assert.DoesNotContain("btnPrev", objSite.Html)

        ' Next shows the remaining two panels, and only Prev is offered from the last page.
        objSite.Postback("btnNext")
        Assert.Contains("id='divInsResubFilesStatus'", objSite.Html)
        Assert.Contains("id='divInsReimbursmentStatus'", objSite.Html)
        Assert.DoesNotContain("id='divInsProcedureStatus'", objSite.Html)
        Assert.Contains("LoadFilesResubDetailsChart();LoadReimbursment();", objSite.Html)
        Assert.Contains("btnPrev", objSite.Html)
        Assert.DoesNotContain("btnNext", objSite.Html)

        objSite.Postback("btnPrev")
        Assert.Contains("id='divInsProcedureStatus'", objSite.Html)
        Assert.DoesNotContain("id='divInsReimbursmentStatus'", objSite.Html)
    End Sub

    <Fact>
    Public Sub ThreePanelsShowNoPagingButtons()
        ' Three panels fit on a single page, so the button container is hidden and neither button
        ' is rendered.
        Site.Group("three", "InsProcedureStatus", "InsSurgeryStatus", "ExpDoctorDetails")
        Dim sHtml As String = Site.SignIn("three").Html
        Assert.Contains("id='divExpDoctorDetails'", sHtml)
        Assert.Matches("id=""ctl00_DoctorContentPlaceHolder_divButtons""[^>]*display:\s*none", sHtml)
        Assert.DoesNotContain("btnNext", sHtml)
        Assert.DoesNotContain("btnPrev", sHtml)
    End Sub

    <Fact>
    Public Sub ExpiredLicenceRegistersThePrompt()
        Site.Group("licence", "InsProcedureStatus")
        ' A licence expiring in three days raises no prompt; the row added next, which expired
        ' yesterday, does.
        Site.Db("INSERT INTO hospital_licence VALUES ('HO1', 'Main Hospital', 'S1', CURRENT_DATE + 3)")
        Assert.DoesNotContain("UserMsgBox('License", Site.SignIn("licence").Html)
        Site.Db("INSERT INTO hospital_licence VALUES ('HO1', 'Main Hospital', 'S2', CURRENT_DATE - 1)")
        Try
            Assert.Contains("UserMsgBox('License of Hospital Expired", Site.SignIn("licence").Html)
        Finally
            Site.Db("DELETE FROM hospital_licence")
        End Try
    End Sub

    <Fact>
    Public Sub WithoutSignInThePageGoesToSignIn()
        ' A fresh client carries no session cookie. HttpClient follows redirects by default, so
        ' the final URI is the sign-in page, and the body is its form.
        Dim objClient As New Net.Http.HttpClient
        Dim objAnswer As Net.Http.HttpResponseMessage = objClient.GetAsync(Site.Root & Site.Page).Result
        Assert.EndsWith("/Login.aspx", objAnswer.RequestMessage.RequestUri.AbsolutePath)
        Assert.Contains("name='UserCode'", objAnswer.Content.ReadAsStringAsync().Result)
    End Sub

    <Fact>
    Public Sub PageMethodsListTheGroupsPanels()
        Site.Group("lists", "InitialRejectionDetails", "InsProcedureStatus", "NonRecoverableClaimSummery", "FinalRejectionDetails", "ExpHospitalDetails")
        Dim objSite As Site = Site.SignIn("lists")
        ' DrawDashboardNew lists the group's non-rejection panels in group order, each followed by
        ' a comma. DrawDashboardIF lists the rejection panels, and a user with no group gets "".
        Assert.Equal("InsProcedureStatus,ExpHospitalDetails,", objSite.Method("DrawDashboardNew", New Dictionary(Of String, String)))
        Assert.Equal("InitialRejectionDetails,FinalRejectionDetails,", objSite.Method("DrawDashboardIF", New Dictionary(Of String, String)))
        Assert.Equal("", Site.SignIn("nogroup").Method("DrawDashboardIF", New Dictionary(Of String, String)))
    End Sub
End Class
