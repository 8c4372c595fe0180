Imports System.IO
Imports System.Xml.Linq
Imports Xunit

Public Class ChartDataTests
    ''' <summary>
    ''' xUnit builds a new instance for every test, so each test signs in afresh as user "charts".
    ''' </summary>
    Private objSite As Site = Site.SignIn("charts")

    <Fact>
    Public Sub ReimbursmentSumsEachStageInTheRange()
        ' Range 1 Jan to 30 Apr 2001, given as dd/MM/yyyy, with both ends inclusive. R1 and R2
        ' give Request 2. R3, on the last day, gives Process 1. R4, on the first day, gives Return
        ' 1. R5 in May is outside, so Acknowledge reads 0.
        Site.Db("INSERT INTO reimbursement_request VALUES ('R1', '2001-03-01', 'REQ'), ('R2', '2001-03-02', 'REQ'), ('R3', '2001-04-30', 'CHK'), ('R4', '2001-01-01', 'RET'), ('R5', '2001-05-01', 'ACK')")
        Dim sXml As String = objSite.Method("LoadReimbursment", Site.Range("01/01/2001", "30/04/2001"))
        Assert.Equal({"2", "1", "0", "1"}, {Site.Bar(sXml, "Request"), Site.Bar(sXml, "Process"), Site.Bar(sXml, "Acknowledge"), Site.Bar(sXml, "Return")})
        Assert.EndsWith("</graph>", sXml)
    End Sub

    <Fact>
    Public Sub ProcedureCountsEachStatus()
        ' February 2002: N gives Pending 1, the two S rows give Sent 2, W gives Int.QueryReplied 1
        ' and E gives Ext.QuerySubmitted 1. P6 in March is excluded, and nothing maps to
        ' Completed.
        Site.Db("INSERT INTO procedure_request VALUES ('P1', '2002-02-01', 'N'), ('P2', '2002-02-01', 'S'), ('P3', '2002-02-03', 'S'), ('P4', '2002-02-01', 'W'), ('P5', '2002-02-01', 'E'), ('P6', '2002-03-01', 'N')")
        Dim sXml As String = objSite.Method("LoadProcedureChart", Site.Range("01/02/2002", "28/02/2002"))
        Assert.Equal({"1", "2", "0", "1", "1"}, {Site.Bar(sXml, "Pending"), Site.Bar(sXml, "Sent"), Site.Bar(sXml, "Completed"), Site.Bar(sXml, "Int.QueryReplied"), Site.Bar(sXml, "Ext.QuerySubmitted")})
    End Sub

    <Fact>
    Public Sub SurgeryCountsEachStatus()
        ' S5 on 31 January falls just before the range, so Approved counts only S2 and S3.
        Site.Db("INSERT INTO surgery_request VALUES ('S1', '2003-02-01', 'P'), ('S2', '2003-02-01', 'A'), ('S3', '2003-02-02', 'A'), ('S4', '2003-02-01', 'R'), ('S5', '2003-01-31', 'A')")
        Dim sXml As String = objSite.Method("LoadSurgeryChart", Site.Range("01/02/2003", "28/02/2003"))
        Assert.Equal({"1", "2", "1", "0"}, {Site.Bar(sXml, "Pending"), Site.Bar(sXml, "Approved"), Site.Bar(sXml, "Rejected"), Site.Bar(sXml, "Sent")})
    End Sub

    <Fact>
    Public Sub PreapprovalCountsEachStatus()
        ' Here Q maps to Ext.QueryAsked, D to Ext.QueryReplied and W to Ext.QuerySubmitted, while
        ' Approved stays 0 and Q5 in March is excluded.
        Site.Db("INSERT INTO pre_request VALUES ('Q1', '2004-02-01', 'N'), ('Q2', '2004-02-01', 'Q'), ('Q3', '2004-02-02', 'Q'), ('Q4', '2004-02-01', 'D'), ('Q5', '2004-03-01', 'N'), ('Q6', '2004-02-01', 'W')")
        Dim sXml As String = objSite.Method("LoadPreapprovalChart", Site.Range("01/02/2004", "28/02/2004"))
        Assert.Equal({"1", "2", "1", "0", "1"}, {Site.Bar(sXml, "Pending"), Site.Bar(sXml, "Ext.QueryAsked"), Site.Bar(sXml, "Ext.QueryReplied"), Site.Bar(sXml, "Approved"), Site.Bar(sXml, "Ext.QuerySubmitted")})
        Assert.Equal("graph", XElement.Parse(sXml).Name)
    End Sub

    <Fact>
    Public Sub FilesChartsSplitFirstSubmissionsFromResubmissions()
        ' The third column separates first submissions ('0') from resubmissions ('1'); the last
        ' two columns are amount and claim count.
        Site.Db("INSERT INTO eclaim_file VALUES ('F1', '2005-02-01', '0', 100, 3), ('F2', '2005-02-02', '0', 50, 2), ('F3', '2005-02-03', '1', 70, 4), ('F4', '2005-03-01', '0', 9, 9)")
        Dim sXml As String = objSite.Method("LoadFilesChart", Site.Range("01/02/2005", "28/02/2005"))
        ' First submissions F1 and F2 give 2 files, 100+50 = 150.00 and 3+2 = 5 claims. The Amount
        ' bar name begins with a space and is matched as it stands.
        Assert.Equal({"2", "150.00", "5"}, {Site.Bar(sXml, "No Of Files"), Site.Bar(sXml, " Amount"), Site.Bar(sXml, "No Of Claims")})
        sXml = objSite.Method("LoadResubFilesChart", Site.Range("01/02/2005", "28/02/2005"))
        ' Only F3 is a February resubmission, giving 1 file, 70.00 and 4 claims; F4 in March is
        ' excluded.
        Assert.Equal({"1", "70.00", "4"}, {Site.Bar(sXml, "Total Files"), Site.Bar(sXml, "ReSubmitted Amount"), Site.Bar(sXml, "No Of Claims")})
        sXml = objSite.Method("LoadReSubmissionBillsChart", Site.Range("01/02/2005", "28/02/2005"))
        ' The bills chart reports 5 bills and 150.00, which are the first-submission figures, not
        ' F3's.
        Assert.Equal({"5", "150.00"}, {Site.Bar(sXml, "Total Bills"), Site.Bar(sXml, "Submitted Amount")})
    End Sub

    <Fact>
    Public Sub FilesWithNoAmountOrClaimsKeepTheirBars()
        ' Rows whose amount and claim count are both zero must still yield all three set elements,
        ' so zero bars are not dropped.
        Site.Db("INSERT INTO eclaim_file VALUES ('Z1', '2008-02-01', '0', 0, 0), ('Z2', '2008-02-01', '1', 0, 0)")
        For Each sChart As String In {"LoadFilesChart", "LoadResubFilesChart"}
            Assert.Equal(3, XElement.Parse(objSite.Method(sChart, Site.Range("01/02/2008", "28/02/2008"))).Elements("set").Count)
        Next
    End Sub

    <Fact>
    Public Sub RejectedChartClassifiesEachBill()
        ' The first argument names the bill, so the two PAID calls are one bill. That bill's later
        ' remittance pays it in full. With PAID, REJECTED and PARTIAL this gives 3 bills, one per
        ' class, and LATER in March is excluded.
        Site.Claim("PAID", "2006-02-01", 100, "", "OP", "", "", "2006-02-10", 100, 0, "")
        Site.Claim("PAID", "2006-02-01", 50, "", "OP", "", "", "2006-02-10", 0, 50, "MNEC", "2006-02-20", 50, 0, "")
        Site.Claim("REJECTED", "2006-02-02", 80, "", "OP", "", "", "2006-02-10", 0, 80, "MNEC")
        Site.Claim("PARTIAL", "2006-02-03", 90, "", "OP", "", "", "2006-02-10", 60, 30, "CODE")
        Site.Claim("LATER", "2006-03-01", 90, "", "OP", "", "", "2006-03-10", 0, 90, "CODE")
        Dim sXml As String = objSite.Method("LoadRejectedChart", Site.Range("01/02/2006", "28/02/2006"))
        Assert.Equal({"3", "1", "1", "1"}, {Site.Bar(sXml, "Total Bills"), Site.Bar(sXml, "Fully paid"), Site.Bar(sXml, "Fully rejected"), Site.Bar(sXml, "partially paid")})
        Assert.Equal("graph", XElement.Parse(sXml).Name)
    End Sub

    <Fact>
    Public Sub HeldBillsFilterByCompanyAndTpa()
        ' The boolean separates submission holds (false) from resubmission holds (true).
        Site.Db("INSERT INTO held_bill VALUES ('H1', '2007-02-01', false, 'C1', 'T1'), ('H2', '2007-02-02', false, 'C2', 'T2'), ('H3', '2007-02-03', true, 'C1', 'T1'), ('H4', '2007-03-01', false, 'C1', 'T1')")
        Dim objParams As Dictionary(Of String, String) = Site.Range("01/02/2007", "28/02/2007")
        ' An empty Company with TpaCode "ALL" applies no filter: H1 and H2 give 2 submission
        ' holds, H3 gives 1 resubmission hold, and H4 in March is excluded.
        objParams("Company") = ""
        objParams("TpaCode") = "ALL"
        Dim sXml As String = objSite.Method("LoadSubmissionRsbmissionChart", objParams)
        Assert.Equal({"2", "1"}, {Site.Bar(sXml, "Submission Hold Bills"), Site.Bar(sXml, "Resubmission Hold Bills")})
        ' Restricting to C1 and T1 drops H2, leaving one of each.
        objParams("Company") = "C1"
        objParams("TpaCode") = "T1"
        sXml = objSite.Method("LoadSubmissionRsbmissionChart", objParams)
        Assert.Equal({"1", "1"}, {Site.Bar(sXml, "Submission Hold Bills"), Site.Bar(sXml, "Resubmission Hold Bills")})
    End Sub

    ' The branches every chart rests on: no rows, an empty date and an inverted range.
    Private Shared ReadOnly Charts() As String = {"LoadReimbursment", "LoadProcedureChart", "LoadSurgeryChart", "LoadPreapprovalChart", "LoadFilesChart", "LoadRejectedChart", "LoadSubmissionRsbmissionChart", "LoadReSubmissionBillsChart", "LoadResubFilesChart"}

    ''' <summary>
    ''' Supplies the Company and TpaCode entries, as empty strings, so one parameter set can be
    ''' passed to all nine charts in the shared loops.
    ''' </summary>
    Private Function Held(ByVal objParams As Dictionary(Of String, String)) As Dictionary(Of String, String)
        objParams("Company") = ""
        objParams("TpaCode") = ""
        Return objParams
    End Function

    <Fact>
    Public Sub NoRowsGiveTheZeroBars()
        For Each sChart As String In Charts
            ' 1990 holds no rows, so every chart must answer a graph whose sets all carry value
            ' '0'.
            Dim sXml As String = objSite.Method(sChart, Held(Site.Range("01/01/1990", "31/12/1990")))
            Assert.Matches("^<graph[^>]*>(<set [^>]*value='0'[^>]*/>\s*)+</graph>", sXml)
        Next
        ' The preapproval chart's empty answer also carries the 'No Data' tool text.
        Assert.Contains("toolText='No Data'", objSite.Method("LoadPreapprovalChart", Site.Range("01/01/1990", "31/12/1990")))
    End Sub

    <Fact>
    Public Sub AnEmptyDateIsToday()
        ' The row is dated today, so empty from and to dates must select today for Sent to read 1;
        ' Finally removes the row even when the assertion fails.
        Site.Db("INSERT INTO pre_request VALUES ('T1', CURRENT_DATE, 'S')")
        Try
            Assert.Equal("1", Site.Bar(objSite.Method("LoadPreapprovalChart", Site.Range("", "")), "Sent"))
        Finally
            Site.Db("DELETE FROM pre_request WHERE req_no = 'T1'")
        End Try
    End Sub

    <Fact>
    Public Sub AnInvertedRangeAnswersEmptyAndIsLogged()
        For Each sChart As String In Charts
            ' The log length is taken before the call, or 0 when no log exists, so only text
            ' appended by this call is searched.
            Dim nLog As Long = If(File.Exists(Site.LogFile), New FileInfo(Site.LogFile).Length, 0)
            ' 2 January is after 1 January in dd/MM/yyyy, so the range is inverted, and the chart
            ' answers an empty string rather than a graph.
            Assert.Equal("", objSite.Method(sChart, Held(Site.Range("02/01/2001", "01/01/2001"))))
            Assert.Contains("Method : " & sChart & " , Exception: From Date cannot be greater than To Date", File.ReadAllText(Site.LogFile).Substring(nLog))
        Next
    End Sub
End Class
