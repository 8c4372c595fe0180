Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web.Script.Serialization
Imports Npgsql
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The site as the README starts it, its database, and a signed-in browser session.
''' </summary>
Public Class Site
    Public Shared ReadOnly Root As String = "http://127.0.0.1:" & If(Environment.GetEnvironmentVariable("DASHBOARD_PORT"), "8080")
    Public Const Page As String = "/Insurance/InsDashBoard.aspx"
    Public Shared ReadOnly LogFile As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../src/App_Data/ErrorLog.txt"))
    Public Client As HttpClient
    Public Html As String

    ' The tests own the data tables: they are emptied once a run, before the first test.
    Shared Sub New()
        Db("TRUNCATE user_dashboard_group, dashboard_group_panel, hospital_licence, reimbursement_request, procedure_request, surgery_request, pre_request, eclaim_file, held_bill, remittance, claim_line, doctor, speciality, multi_hospital, customer, denial RESTART IDENTITY CASCADE")
    End Sub

    Public Shared Sub Db(ByVal sSql As String, ParamArray NamesAndValues() As Object)
        Using objCon As New NpgsqlConnection("Host=127.0.0.1;Database=insdashboard;Username=insdashboard;Password=insdashboard")
            objCon.Open()
            Using objCmd As New NpgsqlCommand(sSql, objCon)
                For i As Integer = 0 To NamesAndValues.Length - 1 Step 2
                    objCmd.Parameters.AddWithValue(CStr(NamesAndValues(i)), NamesAndValues(i + 1))
                Next
                objCmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Gives the user a dashboard group with the panels named, in that order.
    ''' </summary>
    Public Shared Sub Group(ByVal sUser As String, ByVal ParamArray Panels() As String)
        Db("INSERT INTO user_dashboard_group VALUES (@u, 'HO1', @u)", "u", sUser)
        For i As Integer = 0 To Panels.Length - 1
            Db("INSERT INTO dashboard_group_panel SELECT @u, db_code, @n FROM dashboard_catalogue WHERE dbc_uniqueid = @p", "u", sUser, "n", i, "p", Panels(i))
        Next
    End Sub

    ''' <summary>
    ''' A session signed in through the sign-in stand-in's link, on the dashboard it lands on.
    ''' </summary>
    Public Shared Function SignIn(ByVal sUser As String) As Site
        Dim objSite As New Site With {.Client = New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer})}
        objSite.Html = objSite.Client.GetStringAsync(Root & "/Login.aspx?UserCode=" & sUser & "&HoCode=HO1").Result
        Return objSite
    End Function

    ''' <summary>
    ''' Calls a page method as the browser does and returns its answer "d".
    ''' </summary>
    Public Function Method(ByVal sName As String, ByVal paramData As Object, Optional ByVal sQuery As String = "") As Object
        Dim objJson As New JavaScriptSerializer
        Dim objBody As New StringContent(objJson.Serialize(New With {paramData}), Encoding.UTF8, "application/json")
        Dim objAnswer As HttpResponseMessage = Client.PostAsync(Root & Page & "/" & sName & sQuery, objBody).Result
        Return objJson.Deserialize(Of Dictionary(Of String, Object))(objAnswer.Content.ReadAsStringAsync().Result)("d")
    End Function

    ''' <summary>
    ''' Posts the page's form back as a click on the server button whose id ends in sButton would,
    ''' with the fields given changed; Html becomes the answer.
    ''' </summary>
    Public Sub Postback(ByVal sButton As String, ParamArray Fields() As String)
        Dim objForm As New Dictionary(Of String, String)
        For Each m As Match In Regex.Matches(Html, "<input[^>]*type=""(?:hidden|text)""[^>]*>")
            Dim sName As Match = Regex.Match(m.Value, "name=""([^""]*)""")
            If sName.Success Then objForm(sName.Groups(1).Value) = WebUtility.HtmlDecode(Regex.Match(m.Value, "value=""([^""]*)""").Groups(1).Value)
        Next
        For i As Integer = 0 To Fields.Length - 1 Step 2
            objForm(objForm.Keys.First(Function(k) k.EndsWith("$" & Fields(i)))) = Fields(i + 1)
        Next
        objForm("__EVENTTARGET") = Regex.Match(Html, "name=""([^""]*\$" & sButton & ")""").Groups(1).Value
        Html = Client.PostAsync(Root & Page, New FormUrlEncodedContent(objForm)).Result.Content.ReadAsStringAsync().Result
    End Sub

    ''' <summary>
    ''' The value of the chart bar named sName in chart XML.
    ''' </summary>
    Public Shared Function Bar(ByVal sXml As String, ByVal sName As String) As String
        Return Regex.Match(sXml, "name='" & Regex.Escape(sName) & "'\s+value='([^']*)'").Groups(1).Value
    End Function

    Public Shared Function Range(ByVal sFrom As String, ByVal sTo As String) As Dictionary(Of String, String)
        Return New Dictionary(Of String, String) From {{"fromDate", sFrom}, {"toDate", sTo}}
    End Function

    ''' <summary>
    ''' Puts in a claim line and its remittances, first to latest, each as date, paid, rejected and
    ''' denial code.
    ''' </summary>
    Public Shared Sub Claim(ByVal sBill As String, ByVal sBillDate As String, ByVal nBilled As Decimal, ByVal sDoctor As String, ByVal sModule As String, ByVal sClinic As String, ByVal sCustomer As String, ParamArray Remittances() As Object)
        Db("INSERT INTO claim_line (bill_no, bill_date, net_amount, doc_code, module, mh_code, cu_code) VALUES (@b, @d::date, @n, @doc, @m, @c, @cu)", "b", sBill, "d", sBillDate, "n", nBilled, "doc", sDoctor, "m", sModule, "c", sClinic, "cu", sCustomer)
        For i As Integer = 0 To Remittances.Length - 1 Step 4
            Db("INSERT INTO remittance SELECT max(line_id), @no, @d::date, @p, @r, @den FROM claim_line", "no", i \ 4 + 1, "d", Remittances(i), "p", Remittances(i + 1), "r", Remittances(i + 2), "den", Remittances(i + 3))
        Next
    End Sub
End Class
