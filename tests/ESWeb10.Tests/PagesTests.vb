''' <summary>The pages behind the sign-in: frameset and menus, settings, password, agents, account requests.</summary>
<Collection("web")>
Public Class PagesTests
    ''' <summary>
    ''' The shared app of the "web" collection; tests read and change its store directly.
    ''' </summary>
    Private ReadOnly m_app As WebApp

    Public Sub New(app As WebApp)
        m_app = app
    End Sub

    <Fact>
    Public Sub FramesetPages_ShowTheUserAndTheMenusOfTheirRights()
        ' The admin's head page shows the user, the license and the system-menu panel. left_begin
        ' is requested with the frameset as its referrer.
        Dim b = m_app.Admin()
        Dim head = b.Get("main/head.aspx")
        Assert.Contains("Administrator@ [demo]", head)
        Assert.Contains("License：Unlimited", head)
        Assert.Contains("id=""pnlMenuSys""", head)
        Assert.Contains("待办事宜", b.Get("main/left_begin.aspx", m_app.BaseUrl & "main/frameset.aspx"))
        Assert.Contains("../sa/chgpwd.aspx", b.Get("main/left_me.aspx"))
        Assert.Contains("../sys/GlobalInfo.aspx", b.Get("main/left_sys.aspx"))

        ' A new account signed in with p1 sees neither the system panel nor the GlobalInfo link.
        Dim u As New Browser(m_app)
        u.SignIn(u.NewAccount(), "p1")
        Assert.DoesNotContain("id=""pnlMenuSys""", u.Get("main/head.aspx"))
        Assert.DoesNotContain("GlobalInfo", u.Get("main/left_sys.aspx"))
    End Sub

    <Fact>
    Public Sub Menu_OpenedWithoutAReferrer_ShowsTheTree()
        ' left_begin shows the same tree without a referrer.
        Assert.Contains("待办事宜", m_app.Admin().Get("main/left_begin.aspx"))
    End Sub

    <Fact>
    Public Sub TreePage_ListsTheTemplateClasses()
        ' Travel's fullName puts it under Finance, so asking for Finance lists both classes.
        m_app.Store("INSERT OR REPLACE INTO es_rtclass (id, name, fullName) VALUES (901, 'Finance', 'Finance'), (902, 'Travel', 'Finance\Travel')")
        Dim tree = m_app.Admin().Get("tree.aspx?sRtClass=Finance")
        Assert.Contains(">Finance</a>", tree)
        Assert.Contains(">Travel</a>", tree)
    End Sub

    <Fact>
    Public Sub TreePages_ListAClassWithAnApostrophe_AndTheClassUnderIt()
        ' The apostrophe is doubled for SQL. The tree may HTML-encode it as &#39;, so the match
        ' below accepts either form.
        m_app.Store("INSERT OR REPLACE INTO es_rtclass (id, name, fullName) VALUES (903, 'Director''s', 'Director''s'), (904, 'Visits', 'Director''s,Visits')")
        Try
            Dim b = m_app.Admin()
            Dim tree = b.Get("tree.aspx")
            Assert.Matches(">Director(&#39;|')s</a>", tree)
            Assert.Contains(">Visits</a>", tree)
            Assert.Contains(">Visits<", b.Get("sys/frmSelectTmp.aspx"))
        Finally
            ' Removes both classes even when an assert fails.
            m_app.Store("DELETE FROM es_rtclass WHERE id IN (903, 904)")
        End Try
    End Sub

    <Fact>
    Public Sub Framemain_DeepLinkOpensTheWorkItem()
        ' op=dowi turns repref, rcId and wiId into an editable main.aspx link with
        ' aepUrl=preMain.aspx.
        Dim page = m_app.Admin().Get("main/Framemain.aspx?op=dowi&repref=3&rcId=4&wiId=5")
        Assert.Contains("../Appfunc/main.aspx?repref=3&rcId=4&wiId=5&aepUrl=preMain.aspx&isReadOnly=0", page)
    End Sub

    <Fact>
    Public Sub GlobalInfo_SavesTheCompany()
        Dim b = m_app.Admin()
        ' The random suffix means the value read back can only come from this save.
        Dim name = "ACME " & Guid.NewGuid().ToString("N").Substring(0, 6)
        b.PostBack("sys/GlobalInfo.aspx", New Dictionary(Of String, String) From {
            {"txtName", name}, {"txtBankAccount", "12345"}, {"selDay", "5"}, {"selTime", "8"}, {"btnOk", "确定"}})
        Assert.Contains("value=""" & name & """", b.Get("sys/GlobalInfo.aspx"))
    End Sub

    <Fact>
    Public Sub Replacer_AgentSetThenSignInToWorkForTheClient()
        Dim agentBrowser As New Browser(m_app)
        Dim agent = agentBrowser.NewAccount()
        Dim agentId = CStr(m_app.Store("SELECT id FROM es_user WHERE login = @p0", agent))
        ' Sets the new account as the admin's agent: sphere 1, no template ids and no end date.
        m_app.Admin().PostBack("Sa/AgentSet.aspx", New Dictionary(Of String, String) From {
            {"hidIds", agentId}, {"hidNames", agent}, {"hidSphere", "1"}, {"hidAllTmpIds", ""},
            {"rdoDate", "rdoNoDate"}, {"txtBeginDate", "2026-01-01"}, {"btn_save", "保存"}})
        ' The list that the page's script reads its rows from (DelAgent, OpenSeleteTmps) and fills the saved fields again from.
        Dim page = m_app.Admin().Get("Sa/AgentSet.aspx")
        ' The saved agent is listed as a row whose id is "AG" followed by the agent's id.
        Assert.Contains("<tr id=""AG" & agentId & """", page)
        Assert.Contains("function OpenSeleteTmps(", page)

        ' Signing in as a replacer leads to selectReplacer. Administrator's option there has value
        ' 1, and opening the frameset with that conid shows the acting label.
        Assert.Contains("main/selectReplacer.aspx", agentBrowser.SignIn(agent, "p1", byReplacer:=True))
        Dim clientId = Regex.Match(agentBrowser.Get("main/selectReplacer.aspx"), "<option value=""(\d+)"">Administrator").Groups(1).Value
        Assert.Equal("1", clientId)
        Assert.Contains("代理 Administrator", agentBrowser.Get("main/frameset.aspx?conid=" & clientId))
    End Sub

    <Fact>
    Public Sub ChangePassword_RefusesAWrongOldOne_AndChangesIt()
        Dim b As New Browser(m_app)
        Dim login = b.NewAccount()
        b.SignIn(login, "p1")
        ' f builds the change form for a given old password, with p2 as the new one twice.
        Dim f = Function(old As String) New Dictionary(Of String, String) From {{"txtOldPwd", old}, {"txtNewPwd", "p2"}, {"txtNewPwd1", "p2"}, {"btnOk", "确定"}}
        Assert.NotEqual("密码已修改。", Browser.Status(b.PostBack("sa/chgPwd.aspx", f("wrong"))))
        Assert.Equal("密码已修改。", Browser.Status(b.PostBack("sa/chgPwd.aspx", f("p1"))))
        Assert.Contains("main/frameset.aspx", New Browser(m_app).SignIn(login, "p2"))
    End Sub

    <Fact>
    Public Sub ExpiredPassword_MustBeChangedBeforeSignIn()
        Dim b As New Browser(m_app)
        Dim login = b.NewAccount()
        ' A change date far in the past and a 30-day limit make the password expired.
        m_app.Store("UPDATE es_user SET pwdChanged = '2000-01-01 00:00:00' WHERE login = @p0", login)
        m_app.Store("UPDATE es_home SET pwdDays = 30")
        Try
            Dim page = b.SignIn(login, "p1")
            Assert.DoesNotContain("frameset.aspx", page)
            ' Sign-in sends the user to chgPwd with exp=1 and the login, not to the frameset.
            Assert.Contains("sa/chgPwd.aspx?exp=1&login=" & login, page)
            Dim url = "sa/chgPwd.aspx?exp=1&login=" & login
            Assert.Contains("密码已过期，请修改密码。", b.Get(url))
            Assert.Equal("密码已修改。", Browser.Status(b.PostBack(url, New Dictionary(Of String, String) From {
                {"txtOldPwd", "p1"}, {"txtNewPwd", "p3"}, {"txtNewPwd1", "p3"}, {"btnOk", "确定"}})))
            Assert.Contains("main/frameset.aspx", New Browser(m_app).SignIn(login, "p3"))
        Finally
            ' Puts pwdDays back to 0 even when an assert fails.
            m_app.Store("UPDATE es_home SET pwdDays = 0")
        End Try
    End Sub

    <Fact>
    Public Sub AccountRequests_MakeAccountsThatSignIn()
        Dim b As New Browser(m_app)
        Dim login = "r" & Guid.NewGuid().ToString("N").Substring(0, 8)
        m_app.Store("INSERT OR REPLACE INTO es_dept (id, name, no, superId) VALUES (951, 'Sales', 'S951', 0)")
        Dim f = New Dictionary(Of String, String) From {{"txtName", "Req " & login}, {"txtLogin", login}, {"txtPwd", "p1"}, {"btnSubmit", "提交"}}
        ' Without a department the request is not accepted.
        Assert.DoesNotContain("申请已提交。", b.PostBack("main/userreq.aspx", f))
        Assert.Contains(">Sales</a>", b.Get("sys/sysSelectDepts.aspx?noMulti=1"))
        ' The department's name and its hidden id 951 are both filled in, as the picker does.
        f("txtDept") = "Sales" : f("hidDeptId") = "951"
        Assert.Contains("申请已提交。", b.PostBack("main/userreq.aspx", f))
        ' The new account keeps the chosen department.
        Assert.Equal(951L, CLng(m_app.Store("SELECT deptId FROM es_user WHERE login = @p0", login)))
        Assert.Contains("main/frameset.aspx", New Browser(m_app).SignIn(login, "p1"))
        ' NewAccount also takes a password, here p4.
        Assert.Contains("main/frameset.aspx", New Browser(m_app).SignIn(b.NewAccount("p4"), "p4"))
    End Sub

    <Fact>
    Public Sub ImagesThatTheMenusAndTreesName_AreServed()
        Dim b = m_app.Admin()
        Dim pages = b.Get("main/left_begin.aspx", m_app.BaseUrl & "main/frameset.aspx") & b.Get("sys/sysDeptsSet.aspx") & b.Get("Sa/AgentSet.aspx")
        ' Collects every distinct image named under ../images/ in the three pages. Each must be
        ' served with an image/ media type.
        Dim names = Regex.Matches(pages, "\.\./images/([\w.-]+)").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).Distinct().ToList()
        Assert.Contains("dept.jpg", names)
        Using c As New HttpClient
            For Each n In names
                Assert.StartsWith("image/", c.GetAsync(m_app.BaseUrl & "images/" & n).Result.Content.Headers.ContentType.MediaType)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub RunWebStop_ReturnsWhenWhatItStartedHasEnded_SoAStartRightAfterWorks()
        ' After stop, both the port and port + 1 must refuse connections. The app is then started
        ' again, so the later tests in the collection still find it serving.
        Dim port = New Uri(m_app.BaseUrl).Port
        m_app.RunScript("stop")
        For Each p In {port, port + 1}
            Assert.ThrowsAny(Of Net.Sockets.SocketException)(Sub() Call New Net.Sockets.TcpClient("127.0.0.1", p).Close())
        Next
        m_app.RunScript("")
        Assert.Contains("txtUid", New Browser(m_app).Get("index.aspx"))
    End Sub
End Class
