''' <summary>
''' The work item pages: to do, done, in progress, the done list's condition, messages, notices and the process views.
''' The set-up makes two users, a template both may use, a process and its work items in the store.
''' </summary>
<Collection("web")>
Public Class WorkListTests
    Private ReadOnly m_app As WebApp
    Private ReadOnly m_a, m_b As Browser
    Private ReadOnly m_aId, m_bId, m_proc As Long
    ''' <summary>
    ''' Random per instance, e.g. "rt" followed by eight hex digits. xUnit builds a new instance for
    ''' each test, so every test gets its own template id. Every description carries this suffix, so
    ''' rows left in the shared store by other tests never match an assertion.
    ''' </summary>
    Private ReadOnly m_rt As String = "rt" & Guid.NewGuid().ToString("N").Substring(0, 8)

    ''' <summary>
    ''' Runs before each test. The accounts must exist before the other steps, because the rights
    ''' rows and the process's creator need their store ids.
    ''' </summary>
    Public Sub New(app As WebApp)
        m_app = app
        m_a = New Browser(app)
        m_b = New Browser(app)
        m_aId = SignIn(m_a)
        m_bId = SignIn(m_b)
        ' The name becomes "Expense " plus the id; ProcessViews_ScheduleTreesAndTemplates looks
        ' for exactly that text.
        app.Store("INSERT INTO es_rt (id, name, menuPath) VALUES (@p0, 'Expense ' || @p0, 'Finance')", m_rt)
        ' canDownLoad = 1 is what ShowRt_ListsTheDownloadableTemplate_ForItsScript relies on to
        ' find this template in the list.
        app.Store("INSERT INTO es_rtprop (rtId, canDownLoad) VALUES (@p0, 1)", m_rt)
        ' A single multi-row insert gives both users read and update rights on the template; @p0
        ' is reused in both rows.
        app.Store("INSERT INTO es_tmpacl (rtId, authType, userId, r, u) VALUES (@p0, 1, @p1, 1, 1), (@p0, 1, @p2, 1, 1)", m_rt, m_aId, m_bId)
        app.Store("INSERT INTO es_proc (rtId, rcId, name, creBy, creDate) VALUES (@p0, 'rc-' || @p0, 'Claim ' || @p0, @p1, datetime('now', 'localtime'))", m_rt, m_aId)
        ' Store returns the scalar as Object and it is converted to Long here. The template id is
        ' unique to this instance, so exactly one process row matches.
        m_proc = app.Store("SELECT id FROM es_proc WHERE rtId = @p0", m_rt)
    End Sub

    ''' <summary>
    ''' Creates a fresh account through the request page, signs in with it and loads the frameset,
    ''' the same sequence WebApp.Admin uses. Returns the account's store id. "p1" is NewAccount's
    ''' default password.
    ''' </summary>
    Private Function SignIn(b As Browser) As Long
        Dim login = b.NewAccount()
        b.SignIn(login, "p1")
        b.Get("main/frameset.aspx")
        ' NewAccount's random login makes this lookup match one row.
        Return m_app.Store("SELECT id FROM es_user WHERE login = @p0", login)
    End Function

    ''' <summary>A work item of the set-up's process; state 1 to do, 2 done (today).</summary>
    Private Function Wi(desc As String, userId As Long, state As Integer, Optional state1 As Integer = 0, Optional isFirst As Integer = 0,
                        Optional held As Integer = 0, Optional prev As Long = 0, Optional task As Integer = 1) As Long
        ' wftId is the task number and wftName is 'Step ' plus it, so task 2 gives "Step 2".
        ' comDate is set only for state 2; the CASE has no ELSE, so other states store NULL. creBy
        ' is always user a, and prevWiId is 0 when no previous item is given.
        m_app.Store("INSERT INTO es_wi (rtId, wftId, wftName, userId, state, rcId, procId, prevWiId, creBy, creDate, wiDesc, comDate, state1, isFirst, held) " &
                           "VALUES (@p0, @p1, 'Step ' || @p1, @p2, @p3, 'rc-' || @p0, @p4, @p5, @p6, datetime('now', 'localtime'), @p7, " &
                           "CASE WHEN @p3 = 2 THEN datetime('now', 'localtime') END, @p8, @p9, @p10)",
                           m_rt, task, userId, state, m_proc, prev, m_aId, desc, state1, isFirst, held)
        ' The item is found again by its description, so every description must be unique in the
        ' store. If two rows matched, ExecuteScalar would return whichever row comes first.
        Return m_app.Store("SELECT id FROM es_wi WHERE wiDesc = @p0", desc)
    End Function

    ''' <summary>The postback target of the link named text in the grid row that shows rowText.</summary>
    Private Shared Function Target(html As String, rowText As String, text As String) As String
        ' Singleline lets .*? run across line breaks, and the lazy match ends each row at its
        ' first </tr>.
        For Each row As Match In Regex.Matches(html, "<tr[^>]*>.*?</tr>", RegexOptions.Singleline)
            ' This is a plain substring test, so rowText must appear in one row only. That is why
            ' the callers pass descriptions that end in m_rt.
            If Not row.Value.Contains(rowText) Then Continue For
            ' The postback call's quotes come either raw or encoded as &#39;, hence the
            ' alternation. The capture stops at a quote or an ampersand and yields the control's
            ' event target. text is put into the pattern unescaped, so it must hold no regex
            ' metacharacters.
            Dim m = Regex.Match(row.Value, "__doPostBack\((?:'|&#39;)([^'&]+)(?:'|&#39;)[^>]*>" & text & "<")
            If m.Success Then Return m.Groups(1).Value
        Next
        ' The whole page goes into the failure message, so it shows what was rendered instead of
        ' the expected link.
        Throw New Xunit.Sdk.XunitException("no link " & text & " in the row of " & rowText & ": " & html)
    End Function

    ''' <summary>
    ''' Acts as a link click. It gets the page first so the view state is current, copies its hidden
    ''' fields, names the row's link as __EVENTTARGET and posts back to the same address. It returns
    ''' the answer page.
    ''' </summary>
    Private Shared Function Click(b As Browser, url As String, rowText As String, text As String) As String
        Dim html = b.Get(url)
        Dim f = Browser.HiddenFields(html)
        f("__EVENTTARGET") = Target(html, rowText, text)
        f("__EVENTARGUMENT") = ""
        Return b.Post(url, f)
    End Function

    ''' <summary>
    ''' Shorthand for a query with one parameter. It yields Nothing when no row matches, which the
    ''' tests use to check deletions.
    ''' </summary>
    Private Function Field(sql As String, id As Long) As Object
        Return m_app.Store(sql, id)
    End Function

    <Fact>
    Public Sub TodoList_ShowsTheUsersOwnItems()
        ' Three items: user a's open one, user b's open one and user a's done one. Only the first
        ' may appear on a's list.
        Wi("mine " & m_rt, m_aId, 1)
        Wi("theirs " & m_rt, m_bId, 1)
        Wi("done " & m_rt, m_aId, 2)
        Dim page = m_a.Get("main/todolist.aspx")
        Assert.Contains("mine " & m_rt, page)
        Assert.DoesNotContain("theirs " & m_rt, page)
        Assert.DoesNotContain("done " & m_rt, page)
        ' The other user's list does show its own item, so the list filters by the signed-in user
        ' and does not just hide rows.
        Assert.Contains("theirs " & m_rt, m_b.Get("main/todolist.aspx"))
    End Sub

    <Fact>
    Public Sub TodoList_ReleasesATakenItem_AndDeletesAFirstStep()
        ' state1 = 1 marks an item as taken and isFirst = 2 marks a first step. plain carries
        ' neither flag and serves as the control that must survive.
        Dim taken = Wi("taken " & m_rt, m_aId, 1, state1:=1)
        Dim first = Wi("first " & m_rt, m_aId, 1, isFirst:=2)
        Dim plain = Wi("plain " & m_rt, m_aId, 1)
        ' Releasing answers with a message-box script and sets state1 back to 0.
        Assert.Contains("MsgBox space(5) & ""释放工作项目""", Click(m_a, "main/todolist.aspx", "taken " & m_rt, "释放"))
        Assert.Equal(0L, Field("SELECT state1 FROM es_wi WHERE id = @p0", taken))
        ' Deleting the first step removes only that row; the check on the next lines shows plain
        ' is still there.
        Click(m_a, "main/todolist.aspx", "first " & m_rt, "删除")
        Assert.Null(Field("SELECT id FROM es_wi WHERE id = @p0", first))
        Assert.NotNull(Field("SELECT id FROM es_wi WHERE id = @p0", plain))
    End Sub

    <Fact>
    Public Sub TodoList_OpenCommandOpensTheCaseReadOnly()
        Dim w = Wi("open " & m_rt, m_aId, 1)
        ' The answer opens the case page by script, with the rcId that Wi stored ('rc-' plus the
        ' template id).
        Dim page = Click(m_a, "main/todolist.aspx", "open " & m_rt, "查看")
        Assert.Contains("window.open('../Appfunc/main.aspx?repref=&rcId=rc-" & m_rt, page)
    End Sub

    <Fact>
    Public Sub TodoList_SortsByAColumn()
        ' b is inserted before a, so ascending order by description differs from insertion order.
        Wi("b-" & m_rt, m_aId, 1)
        Wi("a-" & m_rt, m_aId, 1)
        Dim html = m_a.Get("main/todolist.aspx")
        Dim f = Browser.HiddenFields(html)
        ' The header row holds no row text for Target, so the column's link is found across the
        ' whole page by its header text.
        f("__EVENTTARGET") = Regex.Match(html, "__doPostBack\((?:'|&#39;)([^'&]+)(?:'|&#39;)[^>]*>工作说明<").Groups(1).Value
        f("__EVENTARGUMENT") = ""
        Dim page = m_a.Post("main/todolist.aspx", f)
        Assert.True(page.IndexOf("a-" & m_rt) < page.IndexOf("b-" & m_rt))
    End Sub

    <Fact>
    Public Sub TodoList_PagesByTheGridStylesPageSize()
        ' Two-digit numbers ("01" to "21") keep one description from being a substring of another.
        ' Without them, "1-" plus the suffix would also match inside "11-" plus the suffix.
        For i = 1 To 21
            Wi(i.ToString("00") & "-" & m_rt, m_aId, 1)
        Next
        Dim html = m_a.Get("main/todolist.aspx")
        ' With 21 rows and 20 per page, the first page shows up to "20" and the page-count label
        ' reads 2, since 21 / 20 rounded up is 2.
        Assert.Contains("20-" & m_rt, html)
        Assert.DoesNotContain("21-" & m_rt, html)
        Assert.Contains("<span id=""lblPageNum"">2</span>", html)
        Dim f = Browser.HiddenFields(html)
        ' The next-page button is posted as the event target, with its hidden state taken from the
        ' first page.
        f("__EVENTTARGET") = "btnNext"
        f("__EVENTARGUMENT") = ""
        html = m_a.Post("main/todolist.aspx", f)
        Assert.Contains("21-" & m_rt, html)
        Assert.DoesNotContain("20-" & m_rt, html)
    End Sub

    <Fact>
    Public Sub TodoList_ShowsItsRows_AfterAnEmptyList()
        ' The hidden fields are taken while the list is still empty, before the item exists. The
        ' later btnGo postback must query again and not reuse what the empty list had.
        Dim f = Browser.HiddenFields(m_a.Get("Main/todoViews.aspx"))
        Wi("late " & m_rt, m_aId, 1)
        f("__EVENTTARGET") = "btnGo"
        f("__EVENTARGUMENT") = ""
        Assert.Contains("late " & m_rt, m_a.Post("Main/todoViews.aspx", f))
    End Sub

    <Fact>
    Public Sub HaveDone_WithdrawsAnItemWhoseNextStepIsOpen_NotOneWhoseNextStepIsDone()
        ' Two done items of user a, each followed by a step of user b. The first successor is
        ' still open; the second is already done.
        Dim done = Wi("sent " & m_rt, m_aId, 2)
        Dim nextOpen = Wi("next " & m_rt, m_bId, 1, prev:=done)
        Dim done2 = Wi("sent2 " & m_rt, m_aId, 2)
        Wi("next2 " & m_rt, m_bId, 2, prev:=done2)
        Dim page = m_a.Get("Appfunc/havedone.aspx")
        Assert.Contains("sent " & m_rt, page)
        ' Withdrawing the first item puts it back to state 1 and deletes its open successor.
        Click(m_a, "Appfunc/havedone.aspx", "sent " & m_rt, "撤回")
        Assert.Equal(1L, Field("SELECT state FROM es_wi WHERE id = @p0", done))
        Assert.Null(Field("SELECT id FROM es_wi WHERE id = @p0", nextOpen))
        ' Withdrawing the second is refused because its successor is done, and done2 stays in
        ' state 2.
        Assert.Contains("本工作项目下一步已处理，不能撤回。", Click(m_a, "Appfunc/havedone.aspx", "sent2 " & m_rt, "撤回"))
        Assert.Equal(2L, Field("SELECT state FROM es_wi WHERE id = @p0", done2))
    End Sub

    <Fact>
    Public Sub HaveDone_WithdrawingTheOnlyItemOfTheLastPage_ShowsThePageBefore()
        ' The inner Wi runs first, and its id becomes the prev of the outer one. That gives 21
        ' done items of user a, so page 2 of the done list holds exactly one row.
        For i = 1 To 21
            Wi("next" & i.ToString("00") & "-" & m_rt, m_bId, 1, prev:=Wi("sent" & i.ToString("00") & "-" & m_rt, m_aId, 2))
        Next
        Dim html = m_a.Get("Appfunc/havedone.aspx")
        Dim f = Browser.HiddenFields(html)
        f("__EVENTTARGET") = "btnNext"
        f("__EVENTARGUMENT") = ""
        html = m_a.Post("Appfunc/havedone.aspx", f)
        ' On page 2 the first match is the only done item shown there.
        Dim last = Regex.Match(html, "sent\d\d-" & m_rt).Value
        f = Browser.HiddenFields(html)
        ' The hidden fields now come from page 2, so the withdraw postback keeps the current page
        ' index.
        f("__EVENTTARGET") = Target(html, last, "撤回")
        f("__EVENTARGUMENT") = ""
        html = m_a.Post("Appfunc/havedone.aspx", f)
        ' Once the last page is empty, the page before it is shown with 20 rows. The "<" after the
        ' name counts a description only where it ends a cell's text, not other places the text
        ' appears.
        Assert.Equal(20, Regex.Matches(html, "sent\d\d-" & m_rt & "<").Count)
    End Sub

    <Fact>
    Public Sub HaveDone_DeletesADoneFirstStepWithItsProcess()
        ' A done first step with an open step after it. Deleting the first step removes every item
        ' of the process and the process row itself.
        Dim first = Wi("start " & m_rt, m_aId, 2, isFirst:=2)
        Wi("then " & m_rt, m_bId, 1, prev:=first)
        Assert.Contains("操作成功。", Click(m_a, "Appfunc/havedone.aspx", "start " & m_rt, "删除"))
        Assert.Equal(0L, m_app.Store("SELECT count(*) FROM es_wi WHERE procId = @p0", m_proc))
        Assert.Null(m_app.Store("SELECT id FROM es_proc WHERE id = @p0", m_proc))
    End Sub

    <Fact>
    Public Sub DoWiCond_DateRangeFiltersTheDoneList()
        Wi("today " & m_rt, m_aId, 2)
        ' The range runs from ten days ago to yesterday, so an item done today falls outside it.
        Dim past = Date.Today.AddDays(-10).ToString("yyyy-MM-dd"), yesterday = Date.Today.AddDays(-1).ToString("yyyy-MM-dd")
        Dim page = m_a.PostBack("Appfunc/DoWiCond.aspx", New Dictionary(Of String, String) From {
            {"cond", "rboCond"}, {"txtStartDate", past}, {"txtEndDate", yesterday}, {"btnQry", "查询"}})
        Assert.DoesNotContain("today " & m_rt, page)
        ' A fresh GET still shows the start date in its box, so the chosen condition outlives the
        ' postback.
        Assert.Contains("value=""" & past & """", m_a.Get("Appfunc/DoWiCond.aspx"))
        ' rboAll drops the date range, and today's item comes back.
        page = m_a.PostBack("Appfunc/DoWiCond.aspx", New Dictionary(Of String, String) From {{"cond", "rboAll"}, {"btnQry", "查询"}})
        Assert.Contains("today " & m_rt, page)
    End Sub

    <Fact>
    Public Sub Doing_ListsHeldCases_AndChecksOneIn()
        ' held = 1 puts an item on the in-progress list; the free item has no hold and must not
        ' show.
        Dim held = Wi("held " & m_rt, m_aId, 1, held:=1)
        Wi("free " & m_rt, m_aId, 1)
        Dim page = m_a.Get("Appfunc/Doing.aspx")
        Assert.Contains("held " & m_rt, page)
        Assert.DoesNotContain("free " & m_rt, page)
        ' Checking the case back in clears held to 0.
        Assert.Contains("已回退检出。", Click(m_a, "Appfunc/Doing.aspx", "held " & m_rt, "回退检出"))
        Assert.Equal(0L, Field("SELECT held FROM es_wi WHERE id = @p0", held))
    End Sub

    <Fact>
    Public Sub Doing_RollsBackTheCheckedRows()
        Dim held1 = Wi("h1 " & m_rt, m_aId, 1, held:=1)
        Dim held2 = Wi("h2 " & m_rt, m_aId, 1, held:=1)
        Dim html = m_a.Get("Appfunc/Doing.aspx")
        Dim f = Browser.HiddenFields(html)
        f("__EVENTTARGET") = "btnRollBack"
        f("__EVENTARGUMENT") = ""
        ' The first check box whose name ends in "$chk" is ticked. The asserts expect it to belong
        ' to held1, so only held1 is cleared.
        f(Regex.Match(html, "name=""([^""]+\$chk)""").Groups(1).Value) = "on" ' the first row's check box
        Assert.Contains("选中1项，成功回退检出1项。", m_a.Post("Appfunc/Doing.aspx", f))
        Assert.Equal(0L, Field("SELECT held FROM es_wi WHERE id = @p0", held1))
        Assert.Equal(1L, Field("SELECT held FROM es_wi WHERE id = @p0", held2))
    End Sub

    <Fact>
    Public Sub Doing_CountsAllHeldItems_AndPagesThem()
        ' The record count label must show all 21, not only the rows of the current page.
        For i = 1 To 21 ' one more than the page size (20)
            Wi("p" & i & " " & m_rt, m_aId, 1, held:=1)
        Next
        Dim page = m_a.Get("Appfunc/Doing.aspx")
        Assert.Contains("共 <span id=""lblRecordNum"">21</span>", page)
        Assert.Matches("<span id=""lblPageNum"">2</span>", page)
    End Sub

    <Fact>
    Public Sub Doing_RollBackOfRowsThatAllFail_ShowsTheEnginesMessage()
        Dim held = Wi("fail-h " & m_rt, m_aId, 1, held:=1)
        Dim html = m_a.Get("Appfunc/Doing.aspx")
        Dim f = Browser.HiddenFields(html)
        f("__EVENTTARGET") = "btnRollBack"
        f("__EVENTARGUMENT") = ""
        f(Regex.Match(html, "name=""([^""]+\$chk)""").Groups(1).Value) = "on"
        ' The hold is cleared in the store after the page was loaded, so the posted rollback fails
        ' and the engine's own text is shown.
        m_app.Store("UPDATE es_wi SET held = 0 WHERE id = @p0", held)
        Assert.Contains("The case is not checked out", m_a.Post("Appfunc/Doing.aspx", f))
    End Sub

    <Fact>
    Public Sub Commands_OnAnItemThatIsGone_ShowTheEnginesMessage()
        Dim held = Wi("gone-h " & m_rt, m_aId, 1, held:=1)
        Dim done = Wi("gone-d " & m_rt, m_aId, 2)
        ' Runs the same steps for two pages: load, find the row's link, delete the row from the
        ' store, then post. Each page has its own expected engine message.
        For Each c In {New With {.url = "Appfunc/Doing.aspx", .row = "gone-h ", .link = "回退检出", .id = held, .msg = "The case is not checked out"},
                       New With {.url = "Appfunc/havedone.aspx", .row = "gone-d ", .link = "撤回", .id = done, .msg = "No such work item"}}
            Dim html = m_a.Get(c.url)
            Dim f = Browser.HiddenFields(html)
            f("__EVENTTARGET") = Target(html, c.row & m_rt, c.link)
            f("__EVENTARGUMENT") = ""
            m_app.Store("DELETE FROM es_wi WHERE id = @p0", c.id)
            Assert.Contains(c.msg, m_a.Post(c.url, f))
        Next
    End Sub

    <Fact>
    Public Sub Doing_SortIsKeptInTheHiddenField()
        ' Both items are held so they appear on this page. b is inserted first so that sorting has
        ' something to change.
        Wi("b-" & m_rt, m_aId, 1, held:=1)
        Wi("a-" & m_rt, m_aId, 1, held:=1)
        Dim html = m_a.Get("Appfunc/Doing.aspx")
        Dim f = Browser.HiddenFields(html)
        f("__EVENTTARGET") = Regex.Match(html, "__doPostBack\((?:'|&#39;)([^'&]+)(?:'|&#39;)[^>]*>工作说明<").Groups(1).Value
        f("__EVENTARGUMENT") = ""
        Dim page = m_a.Post("Appfunc/Doing.aspx", f)
        Assert.True(page.IndexOf("a-" & m_rt) < page.IndexOf("b-" & m_rt))
        ' The answer must carry the sort expression in ascending form, which the page keeps in a
        ' hidden field.
        Assert.Contains("工作说明 asc", page)
    End Sub

    <Fact>
    Public Sub CurrentMsg_InTheFrameset_PopsTheMessageOfAStepSentOn()
        ' The frameset embeds the message page that user b polls.
        Assert.Contains("src=""../Appfunc/currentMsg.aspx""", m_b.Get("main/frameset.aspx"))
        m_b.Get("Appfunc/currentMsg.aspx")
        Assert.Equal("11", m_b.LastHeaders.GetValues("Refresh").Single()) ' it comes back on its own past searchMsgTime (10)
        ' Sending a step on from user a to user b is what creates the message b should receive.
        SendOn("msg " & m_rt, m_bId)
        ' The wait matches the page's Refresh period, so the next request comes when the page
        ' would reload itself.
        Threading.Thread.Sleep(11000)
        ' The popup shows the sender's name with spaces as &nbsp;, so "User t1234abcd" becomes
        ' "User&nbsp;t1234abcd".
        Dim from = CStr(m_app.Store("SELECT name FROM es_user WHERE id = @p0", m_aId)).Replace(" ", "&nbsp;")
        Assert.Contains("popmsg(""您有1条新消息"",""" & from & ":&nbsp;Expense&nbsp;claim&nbsp;-&nbsp;Approve"")", m_b.Get("Appfunc/currentMsg.aspx"))
    End Sub

    <Fact>
    Public Sub NoticeList_ShowsPublishedNotices()
        ' state 1 marks the notice as published. A browser that never signed in is used to read
        ' it.
        m_app.Store("INSERT INTO es_notice (rcId, title, creTime, state) VALUES ('n1', @p0, datetime('now'), 1)", "Notice " & m_rt)
        Assert.Contains("Notice " & m_rt, New Browser(m_app).Get("Appfunc/noticeList.aspx"))
    End Sub

    <Fact>
    Public Sub ProcessViews_ScheduleTreesAndTemplates()
        ' A done first step and user b's open step at task 2. The tree's JSON must name the
        ' process and "Step 2".
        Dim first = Wi("s1 " & m_rt, m_aId, 2)
        Wi("s2 " & m_rt, m_bId, 1, prev:=first, task:=2)
        Dim json = m_a.Get("Appfunc/procStateTree1.aspx?wiId=" & first)
        Assert.Contains("""name"":""Claim " & m_rt & """", json)
        Assert.Contains("""wftName"":""Step 2""", json)
        ' An unknown work item id and a missing parameter both give an empty body.
        Assert.Equal("", m_a.Get("Appfunc/procStateTree1.aspx?wiId=999999"))
        Assert.Equal("", m_a.Get("Appfunc/procStateTree1.aspx"))
        Assert.Contains("procStateTree1.aspx?wiId=", m_a.Get("Appfunc/srcTree.aspx?wiId=" & first))

        Assert.Contains("NavigateUrl=""../main/todolist.aspx?tid1=2&amp;repref=" & m_rt & """", m_b.Get("Appfunc/getTreeWi.aspx?t=notGrp"))
        ' The xh-id header sent with the request must come back in the answer. An unknown tid
        ' answers with the text "empty".
        Dim prop = m_b.Post("Appfunc/getTreeProp.aspx", New Dictionary(Of String, String) From {{"tid", "2"}}, xhId:="7")
        Assert.Contains("""url"":""../main/todolist.aspx?tid1=2&repref=" & m_rt & """", prop)
        Assert.Equal("7", m_b.LastHeaders.GetValues("xh-id").First())
        Assert.Contains("""text"":""empty""", m_b.Post("Appfunc/getTreeProp.aspx", New Dictionary(Of String, String) From {{"tid", "99"}}, xhId:="8"))

        ' Both group-tree requests answer with an empty node list here.
        Assert.Equal("<TREENODES/>", m_a.Get("Appfunc/GetTreeGrp.aspx?flag=0&url=x"))
        Assert.Equal("<TREENODES/>", m_a.Get("Appfunc/GetTreeGrp.aspx?flag=1&rtId=" & m_rt & "&url=x"))

        ' The template page shows the template's name both as text and as an input's value.
        Dim rt = m_a.Get("Appfunc/ShowRt.aspx?sTid=" & m_rt)
        Assert.Contains("Expense " & m_rt, rt)
        Assert.Contains("value=""Expense " & m_rt & """", rt)
    End Sub

    <Fact>
    Public Sub Pages_WithoutASession_SayTheSessionHasEnded()
        ' A new browser has no cookies and so no session.
        Dim b As New Browser(m_app)
        For Each url In {"main/todolist.aspx", "Appfunc/havedone.aspx", "Appfunc/doing.aspx", "Appfunc/ShowRt.aspx"}
            Assert.Contains("会话已结束，请重新登录。", b.Get(url))
        Next
        ' The tree and property handlers do not answer with the session message: one gives an
        ' empty node list and the other isOk:false. Quotes are stripped so either JSON quoting
        ' matches.
        Assert.Equal("<TREENODES/>", b.Get("Appfunc/getTreeWi.aspx"))
        Assert.Contains("isOk:false", b.Post("Appfunc/getTreeProp.aspx", New Dictionary(Of String, String) From {{"tid", "1"}}, xhId:="1").Replace("""", ""))
    End Sub
    ''' <summary>
    ''' A case of templates/expense.sql (its title and department, and an item when given) with a work item of userId at
    ''' task on it, to do (1) or done today (2); returns the work item.
    ''' </summary>
    Private Function ExpCase(title As String, dept As String, userId As Long, state As Integer, Optional task As Integer = 1, Optional item As String = "") As Long
        ' The template script is run again on every call, including several calls within one test.
        m_app.Store(IO.File.ReadAllText(IO.Path.Combine(m_app.Root, "templates", "expense.sql")))
        m_app.Store("INSERT INTO es_case (rtId, userId, creTime, updTime) VALUES ('EXP', @p0, datetime('now', 'localtime'), datetime('now', 'localtime'))", userId)
        ' max(rcId) takes the case just inserted. Tests in one xUnit collection do not run in
        ' parallel, so no other insert can come in between.
        Dim rc = m_app.Store("SELECT max(rcId) FROM es_case")
        ' Table 1, row 1: field 1 holds the title and field 2 the department.
        m_app.Store("INSERT INTO es_casev (rcId, tabId, rn, fldId, v) VALUES (@p0, 1, 1, 1, @p1), (@p0, 1, 1, 2, @p2)", rc, title, dept)
        ' An item goes into table 2, row 1, field 5, with field 7 set to '10'.
        If item <> "" Then m_app.Store("INSERT INTO es_casev (rcId, tabId, rn, fldId, v) VALUES (@p0, 2, 1, 5, @p1), (@p0, 2, 1, 7, '10')", rc, item)
        ' The case id is stored as text, and the work item is bound to the EXP template at the
        ' given task.
        m_app.Store("INSERT INTO es_wi (rtId, wftId, wftName, userId, state, rcId, creBy, creDate, comDate) VALUES ('EXP', @p0, 'Fill', @p1, @p2, " &
                    "cast(@p3 AS TEXT), @p1, datetime('now', 'localtime'), CASE WHEN @p2 = 2 THEN datetime('now', 'localtime') END)", task, userId, state, rc)
        Return m_app.Store("SELECT max(id) FROM es_wi")
    End Function

    <Fact>
    Public Sub TaskList_ShowsTheTasksFormRows_WithBatchAndDetail()
        ' Five cases. Only user a's open cases at task 1 ("a" and "b") belong on the task-1 list.
        Dim t = "trip " & m_rt
        ExpCase(t & " a", "Sales", m_aId, 1)
        ExpCase(t & " b", "Finance", m_aId, 1, item:="Taxi " & m_rt)
        ExpCase(t & " next", "Sales", m_aId, 1, task:=2)
        ExpCase(t & " done", "Sales", m_aId, 2)
        ExpCase(t & " theirs", "Sales", m_bId, 1)
        Dim url = "main/todolist.aspx?tid1=1&repref=EXP"
        Dim page = m_a.Get(url)
        Assert.Contains(t & " a", page)
        Assert.Contains(t & " b", page)
        For Each other In {" next", " done", " theirs"}
            Assert.DoesNotContain(t & other, page)
        Next
        ' The list offers batch handling and a Department column. The detail item stays hidden
        ' until a row's detail link is clicked.
        Assert.Contains("id=""btnBatchDowi""", page)
        Assert.Contains("Finance</td>", page)
        Assert.DoesNotContain("Taxi " & m_rt, page)
        Assert.Contains("Taxi " & m_rt, Click(m_a, url, t & " b", "明细"))
        ' A rights row that hides the Department field for user a removes the column.
        m_app.Store("INSERT INTO es_tmpacl (rtId, userId, fldsHidden) VALUES ('EXP', @p0, 'Department')", m_aId)
        Assert.DoesNotContain("Finance</td>", m_a.Get(url))
    End Sub

    <Fact>
    Public Sub TaskList_SortsByAField()
        ExpCase("b-" & m_rt, "Sales", m_aId, 1)
        ExpCase("a-" & m_rt, "Sales", m_aId, 1)
        Dim url = "main/todolist.aspx?tid1=1&repref=EXP"
        Dim html = m_a.Get(url)
        ' Before sorting the rows follow insertion order, b then a; clicking the Title header
        ' reverses them.
        Assert.True(html.IndexOf("b-" & m_rt) < html.IndexOf("a-" & m_rt))
        Dim f = Browser.HiddenFields(html)
        f("__EVENTTARGET") = Regex.Match(html, "__doPostBack\((?:'|&#39;)([^'&]+)(?:'|&#39;)[^>]*>Title<").Groups(1).Value
        f("__EVENTARGUMENT") = ""
        Dim page = m_a.Post(url, f)
        Assert.True(page.IndexOf("a-" & m_rt) < page.IndexOf("b-" & m_rt))
    End Sub

    <Fact>
    Public Sub DoneTaskList_ShowsTheTasksDoneRows_WithinTheDates()
        ExpCase("done " & m_rt, "Sales", m_aId, 2)
        ExpCase("todo " & m_rt, "Sales", m_aId, 1)
        Dim page = m_a.Get("Appfunc/havedone.aspx?tid=1&repref=EXP")
        Assert.Contains("done " & m_rt, page)
        Assert.DoesNotContain("todo " & m_rt, page)
        ' The field filter on F2 (department) with the value Finance leaves out a Sales case.
        Assert.DoesNotContain("done " & m_rt, m_a.Get("Appfunc/havedone.aspx?tid=1&repref=EXP&fldId=F2_$&fldV=Finance_$"))
        Dim past = Date.Today.AddDays(-10).ToString("yyyy-MM-dd"), yesterday = Date.Today.AddDays(-1).ToString("yyyy-MM-dd")
        page = m_a.PostBack("Appfunc/DoWiCond.aspx", New Dictionary(Of String, String) From {
            {"cond", "rboCond"}, {"txtStartDate", past}, {"txtEndDate", yesterday}, {"btnQry", "查询"}})
        Assert.DoesNotContain("done " & m_rt, page)
    End Sub

    ''' <summary>A claim with two items (Train, Taxi) and a work item of user a in state on url's task list: a click on its
    ''' detail grid's Item header puts Taxi before Train (Train, Taxi order before).</summary>
    Private Sub AssertDetailSortsByItsHeader(url As String, state As Integer)
        ' The second item is added as row 2 of table 2 on the same case; its case id is taken from
        ' the work item.
        Dim wi = ExpCase("tour " & m_rt, "Sales", m_aId, state, item:="Train " & m_rt)
        m_app.Store("INSERT INTO es_casev (rcId, tabId, rn, fldId, v) SELECT rcId, 2, 2, 5, @p1 FROM es_wi WHERE id = @p0", wi, "Taxi " & m_rt)
        Dim detail = Click(m_a, url, "tour " & m_rt, "明细")
        Assert.True(detail.IndexOf("Train " & m_rt) < detail.IndexOf("Taxi " & m_rt))
        Dim f = Browser.HiddenFields(detail)
        ' Only the dbGrid2 table is searched, in the row holding ">Item<", which is its header.
        f("__EVENTTARGET") = Target(Regex.Match(detail, "id=""dbGrid2"".*?</table>", RegexOptions.Singleline).Value, ">Item<", "Item")
        f("__EVENTARGUMENT") = ""
        ' The postback goes to the list page, which renders the detail grid.
        Dim sorted = m_a.Post(url, f)
        Assert.Contains("Train " & m_rt, sorted)
        Assert.True(sorted.IndexOf("Taxi " & m_rt) < sorted.IndexOf("Train " & m_rt))
    End Sub

    <Fact>
    Public Sub DoneTaskList_SortsTheDetailGrid_ByItsColumnHeader()
        AssertDetailSortsByItsHeader("Appfunc/havedone.aspx?tid=1&repref=EXP", 2)
    End Sub

    <Fact>
    Public Sub TaskList_SortsTheDetailGrid_ByItsColumnHeader()
        AssertDetailSortsByItsHeader("Main/todoViews.aspx?tid1=1&repref=EXP", 1)
    End Sub

    <Fact>
    Public Sub GroupTree_OfTheIEMenusTaskNode_ListsTheTasksGroups_AndANodeFiltersTheList()
        ' An IE 8 user agent. The menu is requested with the frameset as referer.
        Dim ie As New Browser(m_app, "Mozilla/4.0 (compatible; MSIE 8.0; Windows NT 6.1; Trident/4.0)")
        Dim id = SignIn(ie)
        ExpCase("s " & m_rt, "Sales", id, 1)
        ExpCase("f " & m_rt, "Finance", id, 1)
        Dim menu = ie.Get("main/left_begin.aspx", m_app.BaseUrl & "main/frameset.aspx")
        Assert.DoesNotContain("grpNode", menu)
        ' The tree address loses its "../" and is HTML-decoded, since &amp; appears in the
        ' attribute.
        Dim tree = ie.Get(Web.HttpUtility.HtmlDecode(Regex.Match(menu, "treenodesrc=""\.\./([^""]+)""").Groups(1).Value))
        Assert.Contains("Text=""Finance""", tree)
        ' The Sales node's NavigateUrl must filter the list down to the Sales case.
        Dim nav = Web.HttpUtility.HtmlDecode(Regex.Match(tree, "Text=""Sales"" NavigateUrl=""\.\./([^""]+)""").Groups(1).Value)
        Dim page = ie.Get(nav)
        Assert.Contains("s " & m_rt, page)
        Assert.DoesNotContain("f " & m_rt, page)
    End Sub

    <Fact>
    Public Sub TodoList_ProcessOpensTheWorkItemsForm_WithoutARepref()
        ' The work item returned by ExpCase gets a description of its own, so Target can find its
        ' row.
        m_app.Store("UPDATE es_wi SET wiDesc = @p1 WHERE id = @p0", ExpCase("dowi " & m_rt, "Sales", m_aId, 1), "desc " & m_rt)
        ' The process command opens the work item's form with f1 holding the case title.
        Assert.Contains("name=""f1"" value=""dowi " & m_rt & """", Click(m_a, "main/todolist.aspx", "desc " & m_rt, "处理"))
    End Sub

    ''' <summary>A claim titled title with a work item of user a at Fill, opened as the to-do list does and saved: the dialog's address and page.</summary>
    Private Function SaveDialog(title As String) As (url As String, page As String)
        Dim wi = ExpCase(title, "Sales", m_aId, 1)
        Dim page = m_a.PostBack("Appfunc/main.aspx?repref=&wiId=" & wi & "&aepUrl=../Main/todoViews.aspx&tid1=0&isReadOnly=0",
                                New Dictionary(Of String, String) From {{"f1", title}, {"btnSave", "保存"}})
        ' The answer embeds the pre-save dialog by its src. That address is decoded and made
        ' relative to Appfunc.
        Dim url = "Appfunc/" & Web.HttpUtility.HtmlDecode(Regex.Match(page, "src=""(preSave[^""]+)""").Groups(1).Value)
        Return (url, m_a.Get(url))
    End Function

    <Fact>
    Public Sub SendOn_ThePickerListsTheUsersOfTheNextTasksDepartment()
        Dim d = SaveDialog("pick " & m_rt)
        ' The dialog carries the next step's arguments HTML-encoded. The department picker must
        ' list user a.
        Assert.Contains("&quot;&quot;,&quot;0&quot;,&quot;EXP&quot;", d.page)
        Assert.Contains("<option value=""" & m_aId & """>", m_a.Get("Appfunc/SelGrid.aspx?p=Dept&u=0&s=&r=EXP"))
    End Sub

    ''' <summary>A claim's step of user a saved through SaveDialog and sent on to userId: the dialog's answer.</summary>
    Private Function SendOn(title As String, userId As Long) As String
        Dim d = SaveDialog(title)
        Dim f = Browser.HiddenFields(d.page)
        ' The first user box of GridUser receives the target user's id, and hidMbHasNextTask = 1
        ' marks that a next task exists.
        f(Regex.Match(d.page, "name=""(GridUser\$\w+\$txtUser)""").Groups(1).Value) = CStr(userId)
        f("hidMbHasNextTask") = "1"
        f("__EVENTTARGET") = "btnSave"
        Return m_a.Post(d.url, f)
    End Function

    <Fact>
    Public Sub SendOn_FromTheTodoList_GoesBackToIt()
        ' The main frame is visited first, as it would be in the frameset.
        m_a.Get("main/Framemain.aspx") ' the frameset's main frame
        ' After the send, the answer hands control back to the to-do list page.
        Assert.Contains("parent.handleSaveResponse('../Main/todoViews.aspx?", SendOn("back " & m_rt, m_aId))
        Assert.Contains("<title>待办工作</title>", m_a.Get("Main/todoViews.aspx"))
    End Sub

    <Fact>
    Public Sub HaveDone_OpenTakesTheRowsTemplate_AndRedoOpensTheForm()
        m_app.Store("UPDATE es_wi SET wiDesc = @p1 WHERE id = @p0", ExpCase("redo " & m_rt, "Sales", m_aId, 2), "desc " & m_rt)
        ' The row's open link is taken from the done list and decoded, and its address carries the
        ' EXP template.
        Dim open = Web.HttpUtility.HtmlDecode(Regex.Match(m_a.Get("Appfunc/havedone.aspx"), "href=""(main\.aspx\?repref=EXP[^""]+)""[^>]*>打开<").Groups(1).Value)
        ' Opened this way, the form is read-only and its field is disabled. The redo command
        ' returns the editable form.
        Assert.Contains("value=""redo " & m_rt & """ disabled", m_a.Get("Appfunc/" & open))
        Assert.Contains("name=""f1"" value=""redo " & m_rt & """ />", Click(m_a, "Appfunc/havedone.aspx", "desc " & m_rt, "重做"))
    End Sub

    <Fact>
    Public Sub HaveDone_OffersTheChosenRowsHiddenCommands()
        Wi("cmds " & m_rt, m_aId, 2)
        ' The done list wires its row commands to a script that the page's script file defines.
        Assert.Contains("esRowCmds('dbGrid1', 'rowCmds')", m_a.Get("Appfunc/havedone.aspx"))
        Assert.Contains("function esRowCmds(gridId, barId)", m_a.Get("Appfunc/rowCmds.js"))
    End Sub

    <Fact>
    Public Sub HaveDone_DeletesTheProcess_ForAProcessAdministrator()
        Wi("proc " & m_rt, m_aId, 2)
        ' The flag is set before a new browser signs in, so that session is the one that sees it.
        m_app.Store("UPDATE es_user SET isProcAdmin = 1 WHERE id = @p0", m_aId)
        Dim b As New Browser(m_app)
        b.SignIn(CStr(m_app.Store("SELECT login FROM es_user WHERE id = @p0", m_aId)), "p1")
        b.Get("main/frameset.aspx")
        Click(b, "Appfunc/havedone.aspx", "proc " & m_rt, "删除流程")
        Assert.Null(m_app.Store("SELECT id FROM es_proc WHERE id = @p0", m_proc))
    End Sub

    <Fact>
    Public Sub TodoList_KeepsTheFirstRowsProcessLink_AfterAPostBack()
        Dim w = Wi("first-row " & m_rt, m_aId, 1)
        ' After a btnGo postback, the first row must still link to its process tree with its own
        ' work item id.
        Dim f = Browser.HiddenFields(m_a.Get("main/todolist.aspx"))
        f("__EVENTTARGET") = "btnGo"
        Assert.Contains("srcTree.aspx?wiId=" & w & """", m_a.Post("main/todolist.aspx", f))
    End Sub

    <Fact>
    Public Sub DoWiCond_ItsDateChoiceEnablesTheDateBoxes()
        ' The date choice must carry a click handler in the page.
        Assert.Contains("document.getElementById('rboCond').onclick", m_a.Get("Appfunc/DoWiCond.aspx"))
    End Sub

    <Fact>
    Public Sub GroupTree_OfAllTheTemplatesCases()
        ExpCase("grp " & m_rt, "Finance", m_aId, 1)
        ' The group tree over all EXP cases lists the Finance department.
        Assert.Contains("Text=""Finance""", m_a.Get("Appfunc/GetTreeGrp.aspx?flag=0&rtId=EXP&url=x"))
    End Sub

    <Fact>
    Public Sub ShowRt_ListsTheDownloadableTemplate_ForItsScript()
        Dim page = m_a.Get("Appfunc/ShowRt.aspx")
        Assert.Contains("function nodeClicked(a)", page)
        ' The template page's script handler and the set-up's template must both appear.
        Assert.Contains("onclick=""nodeClicked(this);"" value=""" & m_rt & """", page)
    End Sub

    <Fact>
    Public Sub TaskLists_OfAnUnknownTaskOrTemplate_ShowTheEnginesMessage()
        ' An unknown task and an unknown template each show the engine's message and not an error
        ' page.
        Assert.Contains("No such task: 99", m_a.Get("main/todolist.aspx?tid1=99&repref=EXP"))
        Assert.Contains("No such template", m_a.Get("Appfunc/havedone.aspx?tid=1&repref=NONE" & m_rt))
    End Sub
End Class
