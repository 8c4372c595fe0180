Imports System.IO
Imports Xunit

Public Class BrowserTests

    <Fact>
    Public Sub SignedInEveryPanelIsFilled()
        Site.Group("browser", "InsProcedureStatus", "InsHoldedClaimBillStatus", "EMRRejectionSummary", "InsReimbursmentStatus", "ExpDoctorDetails", "ExpHospitalDetails")
        ' The one row dated today with status 'S' is the only row behind the Sent bar of 1 that is
        ' asserted after the loop, and it is deleted once chromium has exited.
        Site.Db("INSERT INTO procedure_request VALUES ('B1', CURRENT_DATE, 'S')")
        Dim sProfile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
        ' Chromium opens the sign-in link as user "browser" of head office HO1. The link redirects
        ' to the dashboard. --virtual-time-budget gives the page scripts ten seconds of virtual
        ' time to fill the panels, and --dump-dom then prints the resulting DOM to standard
        ' output.
        Dim objStart As New ProcessStartInfo("chromium", "--headless --no-sandbox --disable-gpu --disable-quic --no-first-run --disable-background-networking --disable-component-update --disable-sync --user-data-dir=" & sProfile & " --virtual-time-budget=10000 --dump-dom """ & Site.Root & "/Login.aspx?UserCode=browser&HoCode=HO1""") With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        Dim objChromium As Process = Process.Start(objStart)
        ' Standard error is drained asynchronously so that a full error pipe cannot stall chromium
        ' while standard output is read to its end.
        objChromium.StandardError.ReadToEndAsync()
        Dim sDom As String = objChromium.StandardOutput.ReadToEnd()
        objChromium.WaitForExit()
        Site.Db("DELETE FROM procedure_request WHERE req_no = 'B1'")
        For Each sPanel As String In {"InsProcedureStatus", "InsHoldedClaimBillStatus", "EMRRejectionSummary", "InsReimbursmentStatus"}
            ' Each chart panel's div must open with a chart container that holds at least one bar.
            Assert.Matches("id=""div" & sPanel & """[^>]*><div class=""chart"">.*?class=""chart-bar""", sDom)
        Next
        Assert.Matches("title=""Sent""><div class=""chart-value"">1<", sDom)
        Assert.Matches("id=""divExpDoctorDetails""[^>]*><div", sDom)
        Assert.Matches("id=""divExpHospitalDetails""[^>]*><div[^>]*>Expiry Not Found.", sDom)
    End Sub
End Class
