' Through the started host (./run.sh test starts it), as a browser and the page's script call it.
' Each test reads SiteUrl (TestData) before it uses System.Web.
Public Class HostTests

    ''' <summary>
    ''' The patient number holds an apostrophe, so tests can see it URL-encoded in the sign-in
    ''' redirect and escaped in the page's script.
    ''' </summary>
    Private Const PagePath As String = "/EMR/OPConsultation.aspx?pt_no=10'01&VisitNo=77&DoCode=TDOC&CvSlNo=2&VisitDate=15/12/2026"

    ''' <summary>
    ''' With bFollow False, redirects come back as 302 answers whose Location header a test can
    ''' read. Each call makes its own cookie container, so a sign-in cookie stays with that one
    ''' client and a new client has no session.
    ''' </summary>
    Private Function Client(ByVal bFollow As Boolean) As HttpClient
        Return New HttpClient(New HttpClientHandler With {.AllowAutoRedirect = bFollow, .CookieContainer = New CookieContainer()}) With {.BaseAddress = New Uri(SiteUrl)}
    End Function

    ''' <summary>
    ''' Posts the sign-in form as a browser would. A client that follows redirects gets back the
    ''' page the sign-in leads to; otherwise the answer is the redirect itself.
    ''' </summary>
    Private Function SignIn(ByVal oClient As HttpClient, ByVal sSignInUrl As String) As HttpResponseMessage
        Return oClient.PostAsync(sSignInUrl, New FormUrlEncodedContent(New Dictionary(Of String, String) From {
            {"UserCode", "TDOC"}, {"UserName", "Dr O'Neil"}, {"HoCode", "H1"}})).Result
    End Function

    ''' <summary>
    ''' Posts oBody as JSON, as the page's script calls page and web-service methods, and returns
    ''' the value wrapped under "d". With no client given, a new one is made, so the call has no
    ''' session.
    ''' </summary>
    Private Function PostJson(ByVal sPath As String, ByVal oBody As Object, Optional ByVal oClient As HttpClient = Nothing) As Object
        If oClient Is Nothing Then oClient = Client(False)
        Dim oJson As New JavaScriptSerializer()
        Dim oResponse As HttpResponseMessage = oClient.PostAsync(sPath, New StringContent(oJson.Serialize(oBody), Text.Encoding.UTF8, "application/json")).Result
        Assert.Equal(HttpStatusCode.OK, oResponse.StatusCode)
        Return oJson.DeserializeObject(oResponse.Content.ReadAsStringAsync().Result)("d")
    End Function

    <Fact>
    Public Sub NobodySignedInIsSentToSignInAndBack()
        Dim oClient As HttpClient = Client(False)
        ' Today's site log, reached from the test output folder, is deleted first so the check
        ' below shows that the redirect logs nothing.
        Dim sSiteLog As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../build/site/App_Data/Logs", "EMR_" & Date.Now.ToString("yyyyMMdd") & ".log")
        If File.Exists(sSiteLog) Then File.Delete(sSiteLog)
        Dim oResponse As HttpResponseMessage = oClient.GetAsync(PagePath).Result
        Assert.Equal(HttpStatusCode.Found, oResponse.StatusCode)
        Assert.False(File.Exists(sSiteLog))
        Dim sSignIn As String = oResponse.Headers.Location.OriginalString
        ' The whole page path, query included, comes back URL-encoded as the return address.
        Assert.Equal("/Login.aspx?ReturnUrl=" & HttpUtility.UrlEncode(PagePath), sSignIn)
        oResponse = SignIn(oClient, sSignIn)
        Assert.Equal(PagePath, oResponse.Headers.Location.OriginalString)
        Assert.Equal(HttpStatusCode.OK, oClient.GetAsync(PagePath).Result.StatusCode)
    End Sub

    <Fact>
    Public Sub SignedInPageCarriesSessionAndRequestValues()
        Dim oClient As HttpClient = Client(True)
        ' Because this client follows redirects, the sign-in answer is the consultation page
        ' itself, built from the session values and the query.
        Dim sPage As String = SignIn(oClient, "/Login.aspx?ReturnUrl=" & HttpUtility.UrlEncode(PagePath)).Content.ReadAsStringAsync().Result
        Assert.Contains("paramData.HoCode = 'H1';", sPage)
        Assert.Contains("paramData.UserName = 'Dr O\u0027Neil';", sPage)
        Assert.Contains("paramData.VisitDate = '15/12/2026';", sPage)
        Assert.Contains("paramData.pt_no = '10\u002701';", sPage)
        Assert.Contains("paramData.CvSlNo = '2';", sPage)
        Assert.Contains("Summary.AddDummyTemplateToMenu('10\u002701');", sPage)
    End Sub

    <Fact>
    Public Sub PageMethodsAnswerThePagesScript()
        Const sPacsPath As String = "/EMR/OPConsultation.aspx/CallPacsLink"
        ' Leading zeros and a trailing space in the patient number show how each link format
        ' treats it: Format-4 sends it as a number, and Format-1 keeps the zeros.
        Dim oPacs As New Dictionary(Of String, Object) From {{"paramdata", New Dictionary(Of String, String) From {{"pt_no", "00555 "}}}}
        Dim oSignedIn As HttpClient = Client(False)
        SignIn(oSignedIn, "/Login.aspx")
        WithSettings("C", True, "http://localhost/pacs?", "Format-4",
                     Sub()
                         ' The link carries the PACS user and password: only a signed-in session gets it.
                         Assert.Equal("N", PostJson(sPacsPath, oPacs))
                         ' The ampersands between query parameters arrive HTML-encoded inside the
                         ' href.
                         Assert.Contains("href='http://localhost/pacs?PatientID=555&amp;Username=viewer&amp;Password=secret'  target='_blank'", PostJson(sPacsPath, oPacs, oSignedIn))
                     End Sub)
        WithSettings("C", True, "/viewer/", "Format-1",
                     Sub() Assert.StartsWith("<a href='/viewer/00555'  class='NewButton'", PostJson(sPacsPath, oPacs, oSignedIn)))
        ' With the PACS button off, the answer is "N" even for a signed-in session.
        WithSettings("C", False, "http://localhost/pacs?", "Format-4",
                     Sub() Assert.Equal("N", PostJson(sPacsPath, oPacs, oSignedIn)))
        AddUser("TDOC", "Test Doctor", "right")
        Dim oSign As New Dictionary(Of String, String) From {{"pt_no", "555"}, {"VisitNo", "77"}, {"DoCode", "TDOC"}, {"CvSlNo", "2"}, {"password", "right"}}
        ' SaveSign is posted with no session and still answers "Y" once the password matches the
        ' profile added above.
        Assert.Equal("Y", PostJson("/EMR/OPConsultation.aspx/SaveSign", New Dictionary(Of String, Object) From {{"paramData", oSign}}))
    End Sub

    <Fact>
    Public Sub PageDataHoldsTheVisitsErSections()
        AddErVisit(990005)
        Dim oParams = New Dictionary(Of String, String) From {{"HoCode", "H1"}, {"UserCode", "TDOC"}, {"UserName", "Dr"}, {"VisitDate", "01/12/2026"},
                                                              {"pt_no", "555"}, {"DoCode", "TDOC"}, {"VisitNo", "990005"}, {"CvSlNo", "2"}}
        Dim aSections() As Object = PostJson("/EMR/EMR.asmx/GetPageData", oParams)
        Assert.Equal(2, aSections.Length)
        Assert.Equal("ER Medications", aSections(0)("Title"))
        ' EntryDate and UserName come from the later of the two seeded medication rows.
        Assert.Equal("01/12/2026 09:30", aSections(0)("EntryDate"))
        Assert.Equal("Later Nurse", aSections(0)("UserName"))
        Assert.Contains("Checker Nurse", aSections(0)("Html"))
        Assert.Equal("ER Infusions", aSections(1)("Title"))
        Assert.Contains("Giver Nurse", aSections(1)("Html"))

        oParams("VisitNo") = "990006"
        ' A visit number with no ER rows gives an empty list, not an error.
        Assert.Empty(PostJson("/EMR/EMR.asmx/GetPageData", oParams))
    End Sub

End Class
