Imports System.IO
Imports System.Xml.Linq
Imports Xunit

''' <summary>
''' Rejection analysis, filter lists and expiry panels. The claims: B1 (doctor D1, OP, clinic M1,
''' customer C1) rejected in full at its first remittance and 40 of 100 at its latest; B2 (D2, IP,
''' M2, customer O'B) 50 of 200 at its only one; B3 (D1, OP, M1, O'B) paid in full; B4 (D2), a year later,
''' rejected in full.
''' </summary>
Public Class RejectionTests
    ''' <summary>
    ''' Reassigned by tests that switch to the "mainonly" group partway through.
    ''' </summary>
    Private objSite As Site

    ''' <summary>
    ''' The shared constructor runs once, before the first test, so these rows serve every test in
    ''' the class. The apostrophe in O'B and the ampersand in the speciality name check quoting and
    ''' escaping.
    ''' </summary>
    Shared Sub New()
        Site.Db("INSERT INTO speciality VALUES ('SP1', 'Cardiology'), ('SP2', 'Children''s Bones & Joints'); INSERT INTO doctor VALUES ('D1', 'ann lee', 'SP1', 'REG1', '0501', CURRENT_DATE + 3), ('D2', 'bo chan', 'SP2', 'REG2', '0502', CURRENT_DATE + 30)")
        Site.Db("INSERT INTO denial VALUES ('MNEC', 'Medical'), ('CODE', 'Coding'); INSERT INTO multi_hospital VALUES ('M1', 'North Clinic'), ('M2', 'South Clinic'); INSERT INTO customer VALUES ('C1', 'Alpha Insurance'), ('O''B', 'Beta Cover')")
        ' B1 has two remittances: 5 Feb rejects all 100 as MNEC, and 5 Mar pays 60 and rejects 40
        ' as MNEC.
        Site.Claim("B1", "2010-01-10", 100, "D1", "OP", "M1", "C1", "2010-02-05", 0, 100, "MNEC", "2010-03-05", 60, 40, "MNEC")
        Site.Claim("B2", "2010-01-20", 200, "D2", "IP", "M2", "O'B", "2010-02-10", 150, 50, "CODE")
        Site.Claim("B3", "2010-02-15", 50, "D1", "OP", "M1", "O'B", "2010-03-01", 50, 0, "")
        Site.Claim("B4", "2011-01-10", 70, "D2", "IP", "M2", "C1", "2011-02-05", 0, 70, "CODE")
        Site.Group("rejection", "InsProcedureStatus", "ExpDoctorDetails", "InitialRejectionDetails", "FinalRejectionDetails", "InitialRejectionTrendAnalysis", "NonRecoverableClaimSummery")
        Site.Group("mainonly", "InsProcedureStatus", "ExpHospitalDetails")
    End Sub

    ''' <summary>
    ''' xUnit creates a new instance per test, so each test starts signed in to the "rejection"
    ''' group.
    ''' </summary>
    Public Sub New()
        objSite = Site.SignIn("rejection")
    End Sub

    ''' <summary>
    ''' The range is Feb to Mar 2010, and every filter starts blank. More is read as key/value pairs
    ''' that override the defaults, so an odd count indexes past its end.
    ''' </summary>
    Private Function Params(ByVal sType As String, ByVal ParamArray More() As String) As Dictionary(Of String, String)
        Dim objParams As Dictionary(Of String, String) = Site.Range("01/02/2010", "31/03/2010")
        objParams("type") = sType
        For Each sKey As String In {"rejtype", "module", "customer", "denial", "clinic", "amounttype"}
            objParams(sKey) = ""
        Next
        For i As Integer = 0 To More.Length - 1 Step 2
            objParams(More(i)) = More(i + 1)
        Next
        Return objParams
    End Function

    <Fact>
    Public Sub EMRRejectionDetailsByDenialCodeAtTheLatestRemittance()
        ' On the Remittance basis each bill's latest remittance counts. B1 gives 40 MNEC, B2 50
        ' CODE and B3 nothing, so the total is 90.
        Dim sXml As String = objSite.Method("LoadEMRRejectionDetailsChart", Params("Remittance"))
        Assert.Equal({"50.00", "40.00", "90.00"}, {Site.Bar(sXml, "CODE"), Site.Bar(sXml, "MNEC"), Site.Bar(sXml, "Total")})
        ' The DoCode query value keeps only doctor D1, so only B1's 40 remains and no CODE bar is
        ' drawn.
        sXml = objSite.Method("LoadEMRRejectionDetailsChart", Params("Remittance"), "?DoCode=D1")
        Assert.Equal({"", "40.00"}, {Site.Bar(sXml, "CODE"), Site.Bar(sXml, "Total")})
        ' On the Bill basis the bill date decides. Only B3, dated 15 Feb, is in range, and it is
        ' fully paid, so the total is 0 and no MNEC bar appears.
        sXml = objSite.Method("LoadEMRRejectionDetailsChart", Params("Bill"))
        Assert.Equal("", Site.Bar(sXml, "MNEC"))
        Assert.Equal("0", Site.Bar(sXml, "Total"))
    End Sub

    <Fact>
    Public Sub EMRRejectionSummaryBilledPaidAndRejected()
        Dim sXml As String = objSite.Method("LoadEMRRejectionSummaryChart", Params("Remittance"))
        ' Billed is 100+200+50 = 350 and paid is 60+150+50 = 260. B1's full rejection is
        ' superseded by its latest remittance, so Fully Rejected is 0 and Partial Rejection is
        ' 40+50 = 90.
        Assert.Equal({"350.00", "260.00", "0", "90.00"}, {Site.Bar(sXml, "Total Billed"), Site.Bar(sXml, "Total paid"), Site.Bar(sXml, "Fully Rejected"), Site.Bar(sXml, "Partial Rejection")})
        ' D2's only bill in this range would be B2, dated in January, so the Bill basis finds
        ' nothing.
        sXml = objSite.Method("LoadEMRRejectionSummaryChart", Params("Bill"), "?DoCode=D2")
        Assert.Equal({"0", "0"}, {Site.Bar(sXml, "Total Billed"), Site.Bar(sXml, "Total paid")})
        ' In February 2011 only B4 counts, rejected in full for 70.
        sXml = objSite.Method("LoadEMRRejectionSummaryChart", Params("Remittance", "fromDate", "01/02/2011", "toDate", "28/02/2011"))
        Assert.Equal({"70.00", "0"}, {Site.Bar(sXml, "Fully Rejected"), Site.Bar(sXml, "Partial Rejection")})
    End Sub

    <Fact>
    Public Sub SpecialityRejectionBySpeciality()
        Dim sXml As String = objSite.Method("LoadSpecialityBasedRejectionChart", Params("Remittance"))
        Dim objChart As XElement = XElement.Parse(sXml)
        ' Names are read from parsed XML, so the apostrophe and ampersand must have survived
        ' escaping.
        Assert.Equal({"Cardiology", "Children's Bones & Joints", "Total"}, objChart.Elements("set").Select(Function(s) s.@name))
        Assert.Equal({"40.00", "50.00", "90.00"}, objChart.Elements("set").Select(Function(s) s.@value))
        ' Each speciality bar links to the reason report by its speciality code.
        Assert.Contains("link='j-LoadingRejectionReasonReport-RejectionSP-SP1'", sXml)
    End Sub

    <Fact>
    Public Sub RejectionDetailsInitialFinalAndTheirFilters()
        ' Initial takes each bill's first remittance: 100 MNEC from B1 and 50 CODE from B2. Final
        ' takes the latest: 40 and 50.
        Dim sXml As String = objSite.Method("LoadRejectionDetailsChart", Params("Remittance", "rejtype", "Initial"))
        Assert.Equal({"100.00", "50.00"}, {Site.Bar(sXml, "MNEC"), Site.Bar(sXml, "CODE")})
        sXml = objSite.Method("LoadRejectionDetailsChart", Params("Remittance", "rejtype", "Final"))
        Assert.Equal({"40.00", "50.00"}, {Site.Bar(sXml, "MNEC"), Site.Bar(sXml, "CODE")})
        ' Module OP drops B2, which is IP; clinic M2 drops B1; customer O'B drops B1.
        Assert.Equal("", Site.Bar(objSite.Method("LoadRejectionDetailsChart", Params("Remittance", "rejtype", "Final", "module", "OP")), "CODE"))
        Assert.Equal("", Site.Bar(objSite.Method("LoadRejectionDetailsChart", Params("Remittance", "rejtype", "Final", "clinic", "M2")), "MNEC"))
        Assert.Equal("", Site.Bar(objSite.Method("LoadRejectionDetailsChart", Params("Remittance", "rejtype", "Final", "customer", "O'B")), "MNEC"))
        ' "All" customers and comma lists of denial descriptions and clinic codes keep both bills,
        ' giving 40+50 = 90.
        sXml = objSite.Method("LoadRejectionDetailsChart", Params("Remittance", "rejtype", "Final", "customer", "All", "denial", "Medical,Coding", "clinic", "M1,M2"))
        Assert.Equal("90.00", Site.Bar(sXml, "Total"))
        ' The denial filter matches the description "Medical", not the code.
        Assert.Equal("", Site.Bar(objSite.Method("LoadRejectionDetailsChart", Params("Remittance", "rejtype", "Final", "denial", "Medical")), "CODE"))
    End Sub

    <Fact>
    Public Sub RejectionTrendPercentageByMonth()
        ' Initial, on claim amounts: February rejects 100+50 of 300 billed, which is 50%. March's
        ' only first remittance is B3's, with nothing rejected, which is 0. The average is
        ' (50+0)/2 = 25.0.
        Dim sXml As String = objSite.Method("LoadRejectionTrendDetailsChart", Params("Remittance", "rejtype", "Initial", "amounttype", "Claim Amount"))
        Assert.Equal({"50", "0", "25.0"}, {Site.Bar(sXml, "Feb"), Site.Bar(sXml, "Mar"), Site.Bar(sXml, "Avg")})
        ' Final, on credit amounts, divides rejected by paid. February has B2 at 50/150 = 33.3.
        ' March has B1 and B3 at 40/(60+50) = 36.4.
        sXml = objSite.Method("LoadRejectionTrendDetailsChart", Params("Remittance", "rejtype", "Final", "amounttype", "Credit Amount"))
        Assert.Equal({"33.3", "36.4"}, {Site.Bar(sXml, "Feb"), Site.Bar(sXml, "Mar")})
        Assert.Contains("link='j-LoadingRejectionReasonReport-RejectionT-Final-Mar 2010'", sXml)
    End Sub

    <Fact>
    Public Sub NonRecoverableClaimsByMonth()
        ' Non-recoverable amounts by month are 50.00 from B2 in February and 40.00 from B1 in
        ' March, totalling 90. On the Bill basis only the fully paid B3 is in range, so the empty
        ' message appears.
        Dim objAnswer As Dictionary(Of String, Object) = objSite.Method("LoadNonRecoverableClaimSummery", Params("Remittance"))
        Assert.Matches("Feb 2010.*Mar 2010.*>50.00<.*>40.00<.*>90<", CStr(objAnswer("Table")))
        Assert.Contains("Non Recoverable Claim Not Found.", CStr(objSite.Method("LoadNonRecoverableClaimSummery", Params("Bill"))("Table")))
    End Sub

    <Fact>
    Public Sub ExpiryTablesListWhatExpiresSoon()
        ' D1's registration expires in three days and is listed, with the name capitalised. D2's
        ' expires in thirty days and is left out.
        Dim sTable As String = objSite.Method("LoadExpiryDoctor", New Dictionary(Of String, String))("Table")
        Assert.Contains("Ann Lee", sTable)
        Assert.Contains("Cardiology", sTable)
        Assert.DoesNotContain("Bo Chan", sTable)
        ' The licence expiring in five days is listed and the one in thirty is not. Once the rows
        ' are deleted the table shows the empty message.
        Site.Db("INSERT INTO hospital_licence VALUES ('HO1', 'main hospital', 'SENDER1', CURRENT_DATE + 5), ('HO1', 'far hospital', 'SENDER2', CURRENT_DATE + 30)")
        Try
            sTable = objSite.Method("LoadExpiryHospital", New Dictionary(Of String, String))("Table")
            Assert.Contains("Main Hospital", sTable)
            Assert.DoesNotContain("Far Hospital", sTable)
        Finally
            Site.Db("DELETE FROM hospital_licence")
        End Try
        Assert.Contains("Expiry Not Found.", objSite.Method("LoadExpiryHospital", New Dictionary(Of String, String))("Table"))
    End Sub

    <Fact>
    Public Sub AnInvertedRangeAnswersEmptyAndIsLogged()
        For Each sChart As String In {"LoadEMRRejectionDetailsChart", "LoadEMRRejectionSummaryChart", "LoadSpecialityBasedRejectionChart", "LoadRejectionDetailsChart", "LoadRejectionTrendDetailsChart", "LoadNonRecoverableClaimSummery"}
            Dim nLog As Long = If(File.Exists(Site.LogFile), New FileInfo(Site.LogFile).Length, 0)
            ' Moving fromDate to 1 April inverts the range. XML charts answer "", and the
            ' non-recoverable summary answers an empty dictionary, which the late-bound Count
            ' checks.
            Dim objAnswer As Object = objSite.Method(sChart, Params("Remittance", "rejtype", "Initial", "fromDate", "01/04/2010"))
            Assert.True(objAnswer.Equals("") OrElse objAnswer.Count = 0)
            Assert.Contains("Method : " & sChart & " , Exception: From Date cannot be greater than To Date", File.ReadAllText(Site.LogFile).Substring(nLog))
        Next
    End Sub

    <Fact>
    Public Sub LoadAndReloadBindTheFilterLists()
        ' btnload binds the clinic, customer and denial lists.
        objSite.Postback("btnload")
        Assert.Contains("North Clinic", objSite.Html)
        Assert.Contains("Beta Cover", objSite.Html)
        Assert.Contains("Coding", objSite.Html)
        ' "mainonly" has no rejection panels, and its sign-in page binds no clinic list.
        objSite = Site.SignIn("mainonly")
        Assert.DoesNotContain("North Clinic", objSite.Html)
        ' btnreload shows the refreshing message, reruns the visible panels' loaders and binds the
        ' lists. Without rejection panels it does not trigger the rejection view.
        objSite.Postback("btnreload")
        Assert.Contains("$('#divLoadMessage').html('Refreshing....');", objSite.Html)
        Assert.Contains("LoadProcedureDetailsChart();LoadHospitalExpiry();", objSite.Html)
        Assert.Contains("North Clinic", objSite.Html)
        Assert.DoesNotContain("btnIF').click();", objSite.Html)
    End Sub

    <Fact>
    Public Sub ARejectionPanelInTheSliceSwitchesToTheRejectionView()
        ' Rejection panels are not drawn in the main slice. Because this group has some, the page
        ' clicks btnIF to switch views, and the customer list is already bound.
        Assert.Contains("id='divExpDoctorDetails'", objSite.Html)
        Assert.DoesNotContain("id='divInitialRejectionDetails'", objSite.Html)
        Assert.Contains("Alpha Insurance", objSite.Html)
        Assert.Contains("$('#ctl00_DoctorContentPlaceHolder_btnIF').click();", objSite.Html)
    End Sub

    <Fact>
    Public Sub SearchDrawsTheRejectionView()
        ' The hidden fields choose the basis and amount type shown in the headings. The from date
        ' defaults to today in dd/MM/yyyy.
        objSite.Postback("btnIFRejShow", "hdnbasedon", "Remittance", "hdnamounttype", "Credit Amount")
        Assert.Contains("Initial Rejection Based On Remittance </h1>", objSite.Html)
        Assert.Contains("Initial Rejection Trend Based On Remittance ( % Based On Credit Amount )", objSite.Html)
        Assert.Contains("LoadInitialRejectionDetailsChart();LoadFinalRejectionDetailsChart();LoadInitialRejectionTrendAnalysisChart();LoadNonRecoverableClaimSummery();", objSite.Html)
        Assert.Matches("name=""ctl00\$DoctorContentPlaceHolder\$txtfrm""[^>]*value=""" & DateTime.Now.ToString("dd/MM/yyyy", Globalization.CultureInfo.InstalledUICulture), objSite.Html)
        Assert.Contains("$('#ctl00_DoctorContentPlaceHolder_btnIF').click();", objSite.Html)
        Assert.DoesNotContain("id='divInsProcedureStatus'", objSite.Html)
        objSite.Postback("btnIFRejShow", "hdnbasedon", "Bill", "hdnamounttype", "Claim Amount")
        Assert.Contains("Final Rejection Based On Bill</h1>", objSite.Html)
        ' A posted hdngroupkey naming another group does not bring in that group's rejection
        ' panels.
        objSite = Site.SignIn("mainonly")
        objSite.Postback("btnIFRejShow", "hdngroupkey", "rejection", "hdnbasedon", "Bill")
        Assert.DoesNotContain("Final Rejection Based On Bill</h1>", objSite.Html)
    End Sub
End Class
