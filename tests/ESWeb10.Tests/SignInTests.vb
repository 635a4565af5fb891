''' <summary>index.aspx, main/Login.aspx, RequestUrl/customLogin.aspx and leave.aspx.</summary>
<Collection("web")>
Public Class SignInTests
    Private ReadOnly m_app As WebApp

    Public Sub New(app As WebApp)
        m_app = app
    End Sub

    <Fact>
    Public Sub SignInForm_OffersServerAndDatabase_AndRemembersTheUser()
        Dim b As New Browser(m_app)
        Dim page = b.Get("index.aspx")
        ' The sign-in form comes with the server and database filled in.
        Assert.Contains("value=""127.0.0.1"" name=""txtServerName""", page)
        Assert.Contains("value=""demo"" name=""txtDB""", page)
        b.SignIn("admin", "admin")
        ' After a sign-in, the form offers the same user name again.
        Assert.Contains("value=""admin"" name=""txtUid""", b.Get("index.aspx"))
    End Sub

    <Fact>
    Public Sub SignInPage_HoldsTheVerifyCodeCheck_ThatItsButtonsCall()
        Dim page = New Browser(m_app).Get("index.aspx")
        Assert.Contains("function onCheckVfCode()", page)
        ' The page's script checks the verify code only when btnSubmit sent the form.
        Assert.Contains("e.submitter.id == 'btnSubmit'", page)
    End Sub

    <Fact>
    Public Sub SignInPage_ShowsANoticesTitleAsText()
        Dim tag = Guid.NewGuid().ToString("N").Substring(0, 6)
        ' The random tag finds this notice among others; the title holds "<" and "&", which the
        ' page must encode.
        m_app.Store("INSERT INTO es_notice (rcId, title, creTime, state) VALUES ('n1', @p0, datetime('now'), 1)", "Costs < 5% & rising " & tag)
        Assert.Contains("Costs &lt; 5% &amp; rising " & tag, New Browser(m_app).Get("index.aspx"))
    End Sub

    <Fact>
    Public Sub PaidEdition_SignIn_OpensTheFramesetWithTheUser()
        Dim b As New Browser(m_app)
        Assert.Contains("window.top.location.href='main/frameset.aspx'", b.SignIn("admin", "admin"))
        ' The frameset's title names the user and the database.
        Assert.Contains("<title>Administrator@ [demo]</title>", b.Get("main/frameset.aspx"))
    End Sub

    <Fact>
    Public Sub WrongPassword_IsRefused_AndCountedTowardsTheLock()
        Dim login = New Browser(m_app).NewAccount()
        ' Allows two wrong passwords before the account locks; the Finally sets the limit back to
        ' 0.
        m_app.Store("UPDATE es_home SET maxErrPwdTimes = 2")
        Try
            Dim b As New Browser(m_app)
            Dim page = b.Get("index.aspx")
            ' After two wrong attempts, even the right password p1 is refused, and each answer
            ' shows a status message.
            For Each pwd In {"bad", "bad", "p1"}
                Dim f = Browser.HiddenFields(page)
                f("txtServerName") = "127.0.0.1" : f("txtDB") = "demo" : f("txtUid") = login : f("txtPwd") = pwd : f("btnSubmit") = "登录"
                page = b.Post("index.aspx", f)
                Assert.DoesNotContain("main/frameset.aspx", page)
                Assert.NotEqual("", Browser.Status(page))
            Next
            ' A fresh browser is refused too, so the lock belongs to the account, not to the
            ' browser.
            Assert.DoesNotContain("main/frameset.aspx", New Browser(m_app).SignIn(login, "p1"))
        Finally
            m_app.Store("UPDATE es_home SET maxErrPwdTimes = 0")
        End Try
    End Sub

    <Fact>
    Public Sub FreeEdition_IsRefused()
        ' Edition 1 is refused at sign-in; the Finally restores edition 2, which the other tests
        ' use.
        m_app.Store("UPDATE es_home SET edition = 1")
        Try
            Dim page = New Browser(m_app).SignIn("admin", "admin")
            Assert.DoesNotContain("frameset.aspx", page)
            Assert.Equal("登录失败。", Browser.Status(page))
        Finally
            m_app.Store("UPDATE es_home SET edition = 2")
        End Try
    End Sub

    <Fact>
    Public Sub LoginPage_PostFromAnotherSite_SignsIn()
        Dim b As New Browser(m_app)
        ' The third argument is the referrer. A form posted from another site's page still signs
        ' the user in.
        Dim page = b.Post("main/Login.aspx", New Dictionary(Of String, String) From {{"txtUser", "admin"}, {"txtPwd", "admin"}}, "http://portal.example/a.aspx")
        Assert.Contains("window.top.location.href='frameset.aspx'", page)
        Assert.Contains("Administrator@", b.Get("main/frameset.aspx"))
    End Sub

    <Fact>
    Public Sub LoginPage_SingleSignOn_OnlyFromAListedReferrer()
        ' An account that is used below with its uid alone, and no password.
        Dim login = New Browser(m_app).NewAccount("")
        Dim b As New Browser(m_app)
        ' The uid alone signs in only when the referrer is a listed one; a referrer on another
        ' host gets 来源不正确.
        Assert.Contains("来源不正确", b.Get("main/Login.aspx?uid=" & login, "http://other.example/portal.aspx"))
        Assert.Contains("frameset.aspx", b.Get("main/Login.aspx?uid=" & login, "http://127.0.0.1/portal.aspx?from=1"))
        Assert.Contains("User " & login, b.Get("main/frameset.aspx"))
    End Sub

    <Fact>
    Public Sub CustomLogin_AnswersJson_WithTheRequestsId()
        Dim b As New Browser(m_app)
        Dim f = Function(pwd As String) New Dictionary(Of String, String) From {{"uLogin", "admin"}, {"uPwd", pwd}, {"uDB", "demo"}}
        ' The answer is a JSON string (its quotes are escaped), and it echoes the request's xh-id
        ' in a response header.
        Dim refused = b.Post("RequestUrl/customLogin.aspx", f("bad"), xhId:="41")
        Assert.Contains("\""isOk\"":false", refused)
        Assert.Equal("41", String.Join("", b.LastHeaders.GetValues("xh-id")))
        ' The right password answers exactly {"isOk":true}, escaped the same way, and opens the
        ' session used by the frameset.
        Assert.Equal("{\""isOk\"":true}", b.Post("RequestUrl/customLogin.aspx", f("admin"), xhId:="42"))
        Assert.Contains("Administrator@", b.Get("main/frameset.aspx"))
    End Sub

    <Fact>
    Public Sub Leave_EndsTheServerSession()
        Dim b As New Browser(m_app)
        b.SignIn("admin", "admin")
        b.Get("main/frameset.aspx")
        ' Counts the sessions still open (no endTime) just before leaving.
        Dim open = CLng(m_app.Store("SELECT count(*) FROM es_session WHERE endTime IS NULL"))
        b.Post("leave.aspx", New Dictionary(Of String, String) From {{"useBy", "checkout"}})
        ' Leaving sets the end time of exactly one session, and the menu then no longer offers the
        ' change-password page.
        Assert.Equal(open - 1, CLng(m_app.Store("SELECT count(*) FROM es_session WHERE endTime IS NULL")))
        Assert.DoesNotContain("chgpwd.aspx", b.Get("main/left_me.aspx"))
    End Sub
End Class
