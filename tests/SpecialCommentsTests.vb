'The jobs of SpecialComments.aspx, run over HTTP against the site that start.sh started, each on a visit of its own.
Public Class SpecialCommentsTests
    Const Site As String = "http://127.0.0.1:8080"
    ''' <summary>
    ''' This is the script the page emits to lock a closed consultation, and the checks match this
    ''' exact text, double space included.
    ''' </summary>
    Const DisableAll As String = "$('input, select,  textarea').attr('disabled','disabled')"
    ''' <summary>
    ''' One cookie container per instance carries the session cookie from SignIn into later
    ''' requests.
    ''' </summary>
    ReadOnly Http As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer})
    ''' <summary>
    ''' A fresh visit number for each instance keeps each test's rows apart, since xUnit makes a new
    ''' instance for every test.
    ''' </summary>
    ReadOnly VisitNo As String = Guid.NewGuid().ToString("N")

    ''' <summary>
    ''' The default date is in dd/MM/yyyy form, and passing "" leaves VisitDate out of the URL.
    ''' </summary>
    Function Url(Optional sExtra As String = "&VisitDate=15/12/2026") As String
        Return Site & "/SpecialComments.aspx?DoCode=D1&pt_no=P1&VisitNo=" & VisitNo & sExtra
    End Function

    Function Open(sUrl As String) As String
        Return Http.GetStringAsync(sUrl).Result
    End Function

    Function SignIn(sUrl As String) As String
        ' The ReturnUrl is the path relative to Site, so once the redirect is followed the
        ' returned HTML is the target page.
        Return Open(Site & "/Login.aspx?UserCode=U1&ReturnUrl=" & WebUtility.UrlEncode(sUrl.Substring(Site.Length)))
    End Function

    Function Box(Optional sUrl As String = Nothing) As String
        ' This takes the first textarea's text up to the next '<' and decodes it, so "Kept &amp;
        ' shown" reads back as "Kept & shown".
        Return WebUtility.HtmlDecode(Regex.Match(Open(If(sUrl, Url())), "<textarea[^>]*>([^<]*)").Groups(1).Value)
    End Function

    Function Save(sComment As String, Optional sExtra As String = "&VisitDate=15/12/2026", Optional bAltS As Boolean = False) As String
        Dim sPage As String = SignIn(Url(sExtra))
        ' With bAltS the field name becomes __EVENTTARGET, which imitates a script postback
        ' instead of a button click.
        Dim oFields As New Dictionary(Of String, String) From {{"txtComp", sComment}, {If(bAltS, "__EVENTTARGET", "btSave"), "btSave"}}
        For Each sName In {"__VIEWSTATE", "__EVENTVALIDATION"}
            ' The hidden state fields come from the signed-in GET so the WebForms postback is
            ' accepted.
            oFields(sName) = Regex.Match(sPage, "id=""" & sName & """ value=""([^""]*)").Groups(1).Value
        Next
        Return Http.PostAsync(Url(sExtra), New FormUrlEncodedContent(oFields)).Result.Content.ReadAsStringAsync().Result
    End Function

    Function Sql(sSql As String) As Object
        Using cn As New NpgsqlConnection("Host=127.0.0.1;Database=emr;Username=emr;Password=emr")
            cn.Open()
            Dim cmd As New NpgsqlCommand(sSql, cn)
            ' @v is bound to this instance's visit number for every statement, even one that does
            ' not use it.
            cmd.Parameters.AddWithValue("v", VisitNo)
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Function Count() As Object
        Return Sql("SELECT count(*) FROM op_consult WHERE visit_sl_no = @v")
    End Function

    <Fact> Sub Job1_SignInBeforeThePage()
        ' An anonymous GET follows the redirect and ends on the login page.
        Assert.EndsWith("/Login.aspx", Http.GetAsync(Url()).Result.RequestMessage.RequestUri.AbsolutePath)
        Assert.Contains("id=""txtComp""", SignIn(Url()))
    End Sub

    <Fact> Sub Job2_OpenShowsThatDoctorsStoredComment()
        SignIn(Url())
        Assert.Equal("", Box())
        Sql("INSERT INTO op_consult (visit_sl_no, patient_no, doctor_code, visit_date, special_comments) VALUES (@v, 'P1', 'D1', '2026-12-15', 'Kept & shown')")
        Assert.Equal("Kept & shown", Box())
        ' The same visit under another doctor code matches no row, so the box is empty.
        Assert.Equal("", Box(Url().Replace("DoCode=D1", "DoCode=D2")))
        Assert.DoesNotContain(DisableAll, Open(Url()))
    End Sub

    <Fact> Sub Job3_FirstSaveCreatesTheConsultation()
        Assert.Contains("ShowSuccess();", Save("First note"))
        Assert.Equal("First note", Box())
        ' Joining visit_date and user_code as text shows the date parsed from 15/12/2026 and the
        ' signed-in user U1.
        Assert.Equal("2026-12-15 U1", Sql("SELECT visit_date || ' ' || user_code FROM op_consult WHERE visit_sl_no = @v"))
    End Sub

    <Fact> Sub Job4_SaveAgainReplacesTheComment()
        Save("First note")
        ' Passing "" drops VisitDate, yet the second save still succeeds and leaves a single row.
        Assert.Contains("ShowSuccess();", Save("Second note", ""))
        Assert.Equal("Second note", Box())
        Assert.Equal(1L, Count())
    End Sub

    <Fact> Sub Job5_EmptyCommentWarnsAndStoresNothing()
        Assert.Contains("ShowError('Warning','Enter Comment');", Save("  "))
        Assert.Equal(0L, Count())
    End Sub

    <Fact> Sub Job6_BadVisitDateFailsAndIsLogged()
        Assert.Contains("ShowError('Error','Failed to save Data');", Save("Note", "&VisitDate=2026-12-15"))
        Assert.Equal(0L, Count())
        ' The path climbs from the test output folder to the site's App_Data log.
        Assert.Contains(VisitNo, File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../src/App_Data/Error.log")))
    End Sub

    <Fact> Sub Job7_ClosedConsultationIsReadOnly()
        Save("Note")
        Sql("UPDATE op_consult SET closed = true WHERE visit_sl_no = @v")
        Assert.Contains(DisableAll, Open(Url()))
        Assert.Contains("ShowError('Error','Failed to save Data');", Save("Changed", ""))
        Assert.Equal("Note", Box())
    End Sub

    <Fact> Sub Job8_SinglePageClosesTheWindowAfterSave()
        ' A date that fails to parse stops the save, so no close script is sent even with
        ' SinglePage=Y.
        Assert.DoesNotContain("CloseWindow();", Save("Note", "&VisitDate=bad&SinglePage=Y"))
        Assert.Contains("CloseWindow();", Save("Note", "&VisitDate=15/12/2026&SinglePage=Y"))
        Assert.DoesNotContain("CloseWindow();", Save("Note"))
    End Sub

    <Fact> Sub Job9_AltSPostbackSaves()
        Assert.Contains("ShowSuccess();", Save("By keys", bAltS:=True))
        Assert.Equal("By keys", Box())
    End Sub
End Class
