Imports System.IO

''' <summary>
''' Queries of a template's cases (Appfunc/dataQuery.aspx): paging, sorting, hidden columns, detail grids, lock, unlock and
''' delete. The set-up loads templates/expense.sql (EXP, a claim with its items) and makes a second template of one table
''' with 25 cases.
''' </summary>
<Collection("web")>
Public Class QueryExportTests
    Private ReadOnly m_app As WebApp
    ''' <summary>
    ''' A template id made new for each test instance ("Q" plus eight hex digits), so this
    ''' instance's template and rows don't clash with others in the shared database; it also
    ''' prefixes every Part value, which lets the asserts match only this instance's cases.
    ''' </summary>
    Private ReadOnly m_rt As String = "Q" & Guid.NewGuid().ToString("N").Substring(0, 8)
    ''' <summary>
    ''' Admin browser, signed in only after all the set-up rows are stored.
    ''' </summary>
    Private ReadOnly m_b As Browser

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own template with 25 cases.
    ''' The test also gets a fresh load of expense.sql (EXP, whose tab 1 holds the claim's field 1
    ''' and tab 2 its items, fields 5 and 7).
    ''' </summary>
    Public Sub New(app As WebApp)
        m_app = app
        app.Store(File.ReadAllText(Path.Combine(app.Root, "templates", "expense.sql")))
        app.Store("INSERT INTO es_rt (id, name) VALUES (@p0, 'Stock ' || @p0)", m_rt)
        app.Store("INSERT INTO es_rtsheet (rtId, no, name) VALUES (@p0, 1, 'Stock')", m_rt)
        app.Store("INSERT INTO es_rttab (rtId, id, name, sheet, style) VALUES (@p0, 1, 'Stock', 1, 1)", m_rt)
        ' Two fields on tab 1: Part (id 1) at row 2, column 2 and Qty (id 2) at row 3, column 2.
        ' Their ids are the fldId values written to es_casev below.
        app.Store("INSERT INTO es_rtfld (rtId, id, tabId, name, baseType, r, c, stdName, required) VALUES (@p0, 1, 1, 'Part', 2, 2, 2, '', 0), (@p0, 2, 1, 'Qty', 1, 3, 2, '', 0)", m_rt)
        ' Case i gets Part "<rt>-partNN" and Qty 26 - i. The two-digit number keeps the text order
        ' equal to the number order, and the Qty runs the other way, for example part01 → 25 and
        ' part25 → 1, so an ascending Qty sort starts at part25.
        For i As Integer = 1 To 25
            Dim rc = NewCase(m_rt)
            app.Store("INSERT INTO es_casev (rcId, tabId, rn, fldId, v) VALUES (@p0, 1, 1, 1, @p1), (@p0, 1, 1, 2, @p2)", rc, m_rt & "-part" & i.ToString("00"), 26 - i)
        Next
        ' Gives user 1, the admin, the r, u and d rights on the template; without this row the
        ' query would not offer the edit and delete commands.
        app.Store("INSERT INTO es_tmpacl (rtId, authType, userId, r, u, d) VALUES (@p0, 1, 1, 1, 1, 1)", m_rt)
        m_b = app.Admin()
    End Sub

    ''' <summary>
    ''' Adds an empty case of template rt and returns its id. Taking max(rcId) right after the
    ''' insert assumes nothing else inserts in between, which the serial "web" collection provides.
    ''' </summary>
    Private Function NewCase(rt As String) As Long
        m_app.Store("INSERT INTO es_case (rtId, userId, creTime, updTime) VALUES (@p0, 1, datetime('now'), datetime('now'))", rt)
        Return m_app.Store("SELECT max(rcId) FROM es_case")
    End Function

    ''' <summary>
    ''' dataQuery.aspx takes no template in its URL. The rcFrame.aspx visit just before it, on the
    ''' same browser, picks the template (and any fldId/fldV filter) that the query then shows, so
    ''' the two calls must stay in this order.
    ''' </summary>
    Private Function Query(rt As String, Optional b As Browser = Nothing) As String
        b = If(b, m_b)
        b.Get("Appfunc/rcFrame.aspx?repref=" & rt & "&flag=TR")
        Return b.Get("Appfunc/dataQuery.aspx")
    End Function

    ''' <summary>Posts the page back through the control whose postback link matches pattern.</summary>
    Private Function Click(html As String, pattern As String, Optional within As String = Nothing) As String
        ' When within is given, for example one row from RowOf, only that text is searched, so the
        ' row's own link is taken instead of the first match on the page. The hidden fields still
        ' come from the whole page. An empty within (RowOf found nothing) fails the assert below.
        Dim m = Regex.Match(If(within, html), pattern, RegexOptions.Singleline)
        Assert.True(m.Success, "no " & pattern)
        ' The page's hidden fields carry the view state that the WebForms postback needs; without
        ' them the server would not know which grid and page the click belongs to.
        Dim f = Browser.HiddenFields(html)
        ' Group 1 of the pattern must capture the control's postback target, as PostBackOf does.
        f("__EVENTTARGET") = m.Groups(1).Value
        f("__EVENTARGUMENT") = ""
        ' Posts always go to dataQuery.aspx with the admin browser, so Click can't follow a page
        ' that another browser fetched.
        Return m_b.Post("Appfunc/dataQuery.aspx", f)
    End Function

    ''' <summary>
    ''' Captures the target of a __doPostBack call whose quote is raw or HTML-encoded, for example
    ''' __doPostBack(&amp;#39;grid$ctl05&amp;#39; gives grid$ctl05. Callers append text such as
    ''' [^&gt;]*&gt;下一页&lt; to tie the call to the link text in the same tag.
    ''' </summary>
    Private Const PostBackOf As String = "__doPostBack\((?:'|&#39;)([^'&]+)(?:'|&#39;)"

    <Fact>
    Public Sub Query_PagesAndSorts()
        ' The query's first page holds 20 rows: part01 to part20.
        Dim page = Query(m_rt)
        Assert.Contains(m_rt & "-part01", page)
        Assert.Contains(m_rt & "-part20", page)
        Assert.DoesNotContain(m_rt & "-part21", page)
        Assert.Matches(">\s*25\s*<", page)
        ' The next-page link (下一页) brings the last five cases, part21 to part25.
        Dim page2 = Click(page, PostBackOf & "[^>]*>下一页<")
        Assert.Contains(m_rt & "-part25", page2)
        Assert.DoesNotContain(m_rt & "-part01", page2)
        ' Sorted by Qty (26 less the part's number), then again: descending.
        Dim asc = Click(Query(m_rt), PostBackOf & "[^>]*>Qty")
        ' The trailing "<" makes each value match only as a whole cell. Ascending Qty puts part25
        ' (Qty 1) before part24 (Qty 2).
        Assert.True(asc.IndexOf(m_rt & "-part25<") < asc.IndexOf(m_rt & "-part24<"))
        ' A second click on the same header reverses the order: part01 (Qty 25) comes first, and
        ' part25 (Qty 1) moves to the second page.
        Dim desc = Click(asc, PostBackOf & "[^>]*>Qty")
        Assert.True(desc.IndexOf(m_rt & "-part01<") < desc.IndexOf(m_rt & "-part02<"))
        Assert.DoesNotContain(m_rt & "-part25<", desc)
    End Sub

    <Fact>
    Public Sub RcFrame_FromTheMenu_ShowsTheRecords_AndNewOpensAForm()
        ' The second argument is the referrer the request sends, here the frameset that holds the
        ' menu; the link in the menu is HTML-encoded, hence &amp;.
        Assert.Contains("rcFrame.aspx?repref=EXP&amp;flag=TRWC", m_b.Get("main/left_begin.aspx", m_app.BaseUrl & "main/frameset.aspx"))
        m_b.Get("Appfunc/rcFrame.aspx?repref=EXP&flag=TRWC")
        Dim head = m_b.Get("Appfunc/rcHead.aspx")
        ' The header runs clkMenu(4) at load: the records; 新建 runs clkMenu(1): a new form.
        Assert.Contains("clkMenu(4)</script>", head)
        Assert.Contains("value=""新建"" onclick=""clkMenu(1)""", head)
        Assert.Contains("(n == 1 ? 'main.aspx?repref=' + rep + '&aepUrl=rcFrame.aspx&isReadOnly=0' : 'dataQuery.aspx?repref=' + rep)", head)
        ' With the flag TR instead of TRWC, the header has no add button.
        m_b.Get("Appfunc/rcFrame.aspx?repref=EXP&flag=TR")
        Assert.DoesNotContain("btnAdd", m_b.Get("Appfunc/rcHead.aspx"))
        ' A user who may only read the template's cases is offered neither 修改 nor 删除.
        Dim reader As New Browser(m_app)
        Dim login = reader.NewAccount()
        ' Grants only the r right; the columns that are not named take their defaults.
        m_app.Store("INSERT INTO es_tmpacl (rtId, authType, userId, r) SELECT @p0, 1, id, 1 FROM es_user WHERE login = @p1", m_rt, login)
        reader.SignIn(login, "p1")
        Dim rows = Query(m_rt, reader)
        Assert.Contains(m_rt & "-part01", rows)
        Assert.DoesNotContain(">修改<", rows)
        Assert.DoesNotContain(">删除<", rows)
    End Sub

    <Fact>
    Public Sub Query_RowsLinkEditToTheForm_AskBeforeDeleteWithdrawRedo_AndOfferTheHiddenCommands()
        ' CaseInProcess adds a 26th case, which falls on the second page.
        Dim ids = CaseInProcess(m_rt & "-asks")
        Dim page = Query(m_rt)
        Dim first = RowOf(page, m_rt & "-part01")
        ' The first case inserted, which is part01's, has the lowest rcId of the template.
        Dim rc = m_app.Store("SELECT min(rcId) FROM es_case WHERE rtId = @p0", m_rt)
        ' The edit link opens that case's form, writable (isReadOnly=0), in a new window.
        Assert.Matches("href=""main\.aspx\?repref=" & m_rt & "&amp;rcId=" & rc & "&amp;flag=TR&amp;aepUrl=rcFrame\.aspx&amp;isReadOnly=0"" target=""_blank""[^>]*>修改<", first)
        ' Deleting asks a question in the browser first; the question text itself is not checked.
        Assert.Matches("onclick=""javascript:return confirm\(&quot;[^&]+&quot;\)""[^>]*>删除<", first)
        ' The lock cell is hidden for the page's script, which offers the chosen row's in the bar (rowCmds).
        Assert.Matches("<td menuId=""lock""[^>]*display:none;""><a id=""lock-0""", first)
        Assert.Contains("esRowCmds('dbGrid0', 'rowCmds')", page)
        ' Row of the in-process case on page two, where redo (重做) and withdraw (撤回) appear and
        ' also ask before posting.
        Dim sent = RowOf(Click(page, PostBackOf & "[^>]*>下一页<"), m_rt & "-asks")
        Assert.Matches("return confirm\(&quot;[^&]+&quot;\)""[^>]*>重做<", sent)
        Assert.Matches("return confirm\(&quot;[^&]+&quot;\)""[^>]*>撤回<", sent)
    End Sub

    <Fact>
    Public Sub Query_HidesTheFieldsTheUserMayNotSee()
        ' A second es_tmpacl row for the admin, which lists Qty as hidden; with both rows present
        ' the query still leaves the column out.
        m_app.Store("INSERT INTO es_tmpacl (rtId, userId, r, fldsHidden) VALUES (@p0, 1, 1, 'Qty')", m_rt)
        Dim page = Query(m_rt)
        Assert.Contains(m_rt & "-part01", page)
        ' The header cell would read exactly ">Qty<", so its absence shows the column is gone.
        Assert.DoesNotMatch(">Qty<", page)
    End Sub

    <Fact>
    Public Sub Query_ShowsTheSelectedCasesItems_InADetailGrid()
        Dim rc = NewCase("EXP")
        ' Tab 1 holds the claim's field 1; tab 2 holds two item rows (rn 1 and 2) with field 5's
        ' text and field 7's number.
        m_app.Store("INSERT INTO es_casev (rcId, tabId, rn, fldId, v) VALUES (@p0, 1, 1, 1, 'Trip ' || @p0), (@p0, 2, 1, 5, 'Train ' || @p0), (@p0, 2, 1, 7, 12.5), (@p0, 2, 2, 5, 'Taxi ' || @p0), (@p0, 2, 2, 7, 30)", rc)
        ' fldId=F1 with fldV limits the query to the case whose field 1 equals the value ("%20" is
        ' the space), so the case's row is the only one.
        m_b.Get("Appfunc/rcFrame.aspx?repref=EXP&flag=TR&fldId=F1&fldV=Trip%20" & rc)
        Dim page = m_b.Get("Appfunc/dataQuery.aspx")
        ' The detail command (明细) in that row adds a second grid, dbGrid2, listing the case's
        ' items.
        Dim detail = Click(page, PostBackOf & "[^>]*>明细<", RowOf(page, "Trip " & rc))
        Assert.Contains("id=""dbGrid2""", detail)
        Assert.Contains("Train " & rc, detail)
        Assert.Contains("Taxi " & rc, detail)
    End Sub

    <Fact>
    Public Sub Query_SortsTheDetailGrid_ByItsColumnHeader()
        Dim rc = NewCase("EXP")
        m_app.Store("INSERT INTO es_casev (rcId, tabId, rn, fldId, v) VALUES (@p0, 1, 1, 1, 'Tour ' || @p0), (@p0, 2, 1, 5, 'Train ' || @p0), (@p0, 2, 2, 5, 'Taxi ' || @p0)", rc)
        m_b.Get("Appfunc/rcFrame.aspx?repref=EXP&flag=TR&fldId=F1&fldV=Tour%20" & rc)
        Dim page = m_b.Get("Appfunc/dataQuery.aspx")
        Dim detail = Click(page, PostBackOf & "[^>]*>明细<", RowOf(page, "Tour " & rc))
        ' Before any sort, the items follow their row numbers: Train (rn 1) before Taxi (rn 2).
        Assert.True(detail.IndexOf("Train " & rc) < detail.IndexOf("Taxi " & rc))
        ' The header link is searched only inside dbGrid2's table (the lazy match stops at its
        ' first </table>), so the main grid's header can't be taken by mistake.
        Dim sorted = Click(detail, PostBackOf & "[^>]*>Item<", Regex.Match(detail, "id=""dbGrid2"".*?</table>", RegexOptions.Singleline).Value)
        Assert.Contains("Train " & rc, sorted)
        ' Sorted by the Item column, Taxi comes before Train alphabetically.
        Assert.True(sorted.IndexOf("Taxi " & rc) < sorted.IndexOf("Train " & rc))
    End Sub

    <Fact>
    Public Sub Query_LocksAndUnlocksACase()
        Dim rc = m_app.Store("SELECT min(rcId) FROM es_case WHERE rtId = @p0", m_rt)
        Dim page = Query(m_rt)
        ' lock-0 is the lock link of row 0, the part01 case with the template's lowest rcId. The
        ' confirm and the hidden cell are client-side only, so posting the target directly works.
        Click(page, "id=""lock-0"" href=""javascript:" & PostBackOf)
        Assert.Equal(1L, m_app.Store("SELECT locked FROM es_case WHERE rcId = @p0", rc))
        ' A fresh query, so the page reflects the lock. Its open-0 link unlocks the same row.
        Click(Query(m_rt), "id=""open-0"" href=""javascript:" & PostBackOf)
        Assert.Equal(0L, m_app.Store("SELECT locked FROM es_case WHERE rcId = @p0", rc))
    End Sub

    <Fact>
    Public Sub Query_RefusesToUnlock_ACaseLockedByAnother()
        Dim rc = m_app.Store("SELECT min(rcId) FROM es_case WHERE rtId = @p0", m_rt)
        ' Locks the case as another user (999), not the admin who queries.
        m_app.Store("UPDATE es_case SET locked = 1, lockBy = 999 WHERE rcId = @p0", rc)
        Dim page = Query(m_rt)
        ' A case locked by someone else offers no lock link for row 0.
        Assert.DoesNotContain("id=""lock-0""", page)
        ' The refusal page contains 24696, and the database keeps the lock.
        Assert.Contains("24696", Click(page, "id=""open-0"" href=""javascript:" & PostBackOf))
        Assert.Equal(1L, m_app.Store("SELECT locked FROM es_case WHERE rcId = @p0", rc))
    End Sub

    <Fact>
    Public Sub Query_DeletesACase()
        Dim rc = m_app.Store("SELECT min(rcId) FROM es_case WHERE rtId = @p0", m_rt)
        Dim page = Query(m_rt)
        ' Posting the row's delete link skips the browser's confirm and removes the case itself,
        ' not only its values.
        Dim after = Click(page, PostBackOf & "[^>]*>删除<", RowOf(page, m_rt & "-part01"))
        Assert.Equal(0L, m_app.Store("SELECT count(*) FROM es_case WHERE rcId = @p0", rc))
        Assert.DoesNotContain(m_rt & "-part01<", after)
    End Sub

    ''' <summary>A case of the second template with the admin's done step and the next one to do (isFirst: the first step).</summary>
    Private Function CaseInProcess(part As String, Optional isFirst As Integer = 0) As Long()
        ' The case gets only its Part value. Qty is left empty, and the case sorts after the 25
        ' others, onto page two.
        Dim rc = NewCase(m_rt)
        m_app.Store("INSERT INTO es_casev (rcId, tabId, rn, fldId, v) VALUES (@p0, 1, 1, 1, @p1)", rc, part)
        m_app.Store("INSERT INTO es_proc (rtId, rcId, name, creBy, creDate) VALUES (@p0, @p1, @p2, 1, datetime('now'))", m_rt, rc, part)
        ' max(id) after the insert relies on the serial collection, as in NewCase.
        Dim proc = m_app.Store("SELECT max(id) FROM es_proc")
        ' The done step: "Fill", for user 1, with state 2, completed by user 1. isFirst is passed
        ' through.
        m_app.Store("INSERT INTO es_wi (rtId, wftId, wftName, userId, state, rcId, procId, creBy, creDate, comDate, comBy, isFirst) VALUES (@p0, 1, 'Fill', 1, 2, @p1, @p2, 1, datetime('now'), datetime('now'), 1, @p3)", m_rt, rc, proc, isFirst)
        Dim done = m_app.Store("SELECT max(id) FROM es_wi")
        ' The next step: "Approve", for user 999, with state 1, chained to the done step by
        ' prevWiId. Withdrawing the done step must remove this item.
        m_app.Store("INSERT INTO es_wi (rtId, wftId, wftName, userId, state, rcId, procId, prevWiId, creBy, creDate) VALUES (@p0, 2, 'Approve', 999, 1, @p1, @p2, @p3, 1, datetime('now'))", m_rt, rc, proc, done)
        ' Order used by callers: 0 the case, 1 the done work item, 2 the process.
        Return {rc, done, proc}
    End Function

    Private Function RowOf(page As String, text As String) As String
        ' The row (<tr>…</tr>) whose text holds text directly followed by "<", so the value must
        ' end a cell. The tempered dots stop the match crossing a row's end. text goes into the
        ' pattern as it stands. With no match, Value is "", which makes Click's assert fail.
        Return Regex.Match(page, "<tr[^>]*>(?:(?!</tr>).)*" & text & "<(?:(?!</tr>).)*</tr>", RegexOptions.Singleline).Value
    End Function

    <Fact>
    Public Sub Query_WithdrawsTheUsersStep()
        Dim ids = CaseInProcess(m_rt & "-sent")
        Dim page = Click(Query(m_rt), PostBackOf & "[^>]*>下一页<")
        ' Withdraw (撤回) on the in-process case's row, found on page two.
        Click(page, PostBackOf & "[^>]*>撤回<", RowOf(page, m_rt & "-sent"))
        ' The done step returns to state 1, and its pending successor is removed.
        Assert.Equal(1L, m_app.Store("SELECT state FROM es_wi WHERE id = @p0", ids(1)))
        Assert.Equal(0L, m_app.Store("SELECT count(*) FROM es_wi WHERE prevWiId = @p0", ids(1)))
    End Sub

    <Fact>
    Public Sub Query_DeletesAFirstStep_ThroughItsWorkItem()
        ' Same process, but the done step is marked with isFirst 2.
        Dim ids = CaseInProcess(m_rt & "-first", isFirst:=2)
        Dim page = Click(Query(m_rt), PostBackOf & "[^>]*>下一页<")
        Click(page, PostBackOf & "[^>]*>删除<", RowOf(page, m_rt & "-first"))
        ' Deleting that case's row removes every work item of its process.
        Assert.Equal(0L, m_app.Store("SELECT count(*) FROM es_wi WHERE procId = @p0", ids(2)))
    End Sub

    <Fact>
    Public Sub Query_DeletesAProcess_ForAProcessAdministrator()
        ' admin is one from the first install (es_user.isProcAdmin).
        Dim ids = CaseInProcess(m_rt & "-proc")
        Dim page = Click(Query(m_rt), PostBackOf & "[^>]*>下一页<")
        ' The delete-process link is matched by its id delProc-N inside the row; only a process
        ' administrator is offered it.
        Click(page, "id=""delProc-\d+""[^>]*href=""javascript:" & PostBackOf, RowOf(page, m_rt & "-proc"))
        Assert.Equal(0L, m_app.Store("SELECT count(*) FROM es_proc WHERE id = @p0", ids(2)))
    End Sub

    <Fact>
    Public Sub Query_FiltersByTheGroupsField()
        ' fldId=F1 and fldV filter on the Part field; only part07 matches exactly.
        m_b.Get("Appfunc/rcFrame.aspx?repref=" & m_rt & "&flag=TR&fldId=F1&fldV=" & m_rt & "-part07")
        Dim page = m_b.Get("Appfunc/dataQuery.aspx")
        Assert.Contains(m_rt & "-part07", page)
        Assert.DoesNotContain(m_rt & "-part08", page)
        Assert.Matches(">\s*1\s*<", page)
    End Sub

    <Fact>
    Public Sub DataFilter_BuildsTheFilter_AndKeepsIt()
        ' The filter page for the Kinds list shows one row per field (k and v), each with an
        ' operator list (opDll1, opDll2) and a value box.
        Dim page = m_b.Get("Appfunc/dataFilter.aspx?tbName=Kinds")
        Dim f = Browser.HiddenFields(page)
        ' Posting with btnOk as the target saves the filter; the answer's script closes the
        ' window.
        f("__EVENTTARGET") = "btnOk"
        f("__EVENTARGUMENT") = ""
        f("opDll1") = "like"
        f("opDll2") = "="
        ' ctl02 is the value box of the v row in this layout.
        f("ctl02") = "Hotel"
        Assert.Contains("window.close()", m_b.Post("Appfunc/dataFilter.aspx?tbName=Kinds", f))
        ' Opened again, the page shows the saved condition (on v) first, then the field left free.
        Dim again = m_b.Get("Appfunc/dataFilter.aspx?tbName=Kinds")
        ' Newlines become spaces because "." in the tempered pattern does not match \n without
        ' Singleline. The v row must hold the "=" operator selected and then the value Hotel.
        Assert.Matches("<td>v</td><td><select name=""opDll2""(?:(?!</select>).)*<option selected=""selected"" value=""="">(?:(?!</tr>).)*value=""Hotel""", again.Replace(vbLf, " "))
        Assert.True(again.IndexOf("<td>v</td>") < again.IndexOf("<td>k</td>"))
    End Sub

    ''' <summary>Builds a filter of the Kinds list on dataFilter.aspx (fields opDll1 k, opDll2 v and their values) and
    ''' applies it with popupList's Search, as the popup's script does when the filter window closes.</summary>
    Private Function SearchKinds(conds As Dictionary(Of String, String)) As String
        ' Opening an EXP form first yields the book key k that popupList.aspx needs; the other
        ' query values address the list of the form's field 6 and are passed as they stand.
        Dim url = "Appfunc/popupList.aspx?k=" & Browser.BookKey(m_b.Get("Appfunc/main.aspx?repref=EXP&isReadOnly=0")) & "&name=Kinds&id=6&t=1&r=4&c=2&f=f6_3"
        Dim list = m_b.Get(url)
        Assert.Contains("onclick=""return openFilter();", list)
        ' The conditions are posted to dataFilter.aspx as its OK button, so the filter is kept for
        ' the list before the search runs.
        conds("__EVENTTARGET") = "btnOk"
        conds("__EVENTARGUMENT") = ""
        m_b.PostBack("Appfunc/dataFilter.aspx?tbName=Kinds", conds)
        ' The list's own hidden fields, fetched before the filter was saved, plus its Search
        ' button make popupList apply the kept filter.
        Dim f = Browser.HiddenFields(list)
        f("btnSearch") = "Search"
        Return m_b.Post(url, f)
    End Function

    <Fact>
    Public Sub PopupList_Search_OpensTheFilter_AndContainsFindsTheTextAnywhere()
        ' "like" on v with "ot" matches the text anywhere: Hotel has it, Travel does not.
        Dim found = SearchKinds(New Dictionary(Of String, String) From {{"opDll2", "like"}, {"ctl02", "ot"}})
        Assert.Contains(">Hotel<", found)
        Assert.DoesNotContain(">Travel<", found)
    End Sub

    <Fact>
    Public Sub PopupList_Search_TakesBetween_AndNotEmpty()
        ' v between H and Mz keeps Hotel and Meals (both sort between them) and drops Travel,
        ' which sorts after Mz; "is not null" on k drops nothing here.
        Dim found = SearchKinds(New Dictionary(Of String, String) From {{"opDll1", "is not null"}, {"opDll2", "between"}, {"ctl02", "H"}, {"ctl03", "Mz"}})
        Assert.Matches("(?s)>Meals<.*>Hotel<", found)
        Assert.DoesNotContain(">Travel<", found)
    End Sub

    <Fact>
    Public Sub ExportDialogs_SendTheXhIdThatTheirAnswerReads()
        ' Both dialogs send an xh-id request header that the export answers read back.
        Assert.Contains("setRequestHeader(""xh-id""", m_b.Get("Appfunc/Export.aspx?t=EXP"))
        Assert.Contains("setRequestHeader(""xh-id""", m_b.Get("Appfunc/exportView.aspx"))
    End Sub

    <Fact>
    Public Sub View_IsInTheMenu_AndItsExportOpensTheExportDialog()
        ' A view shows in the menu as a view.aspx link; the space in its name is written as "+".
        Assert.Contains("view.aspx?repref=1&amp;name=Expense+items", m_b.Get("main/left_begin.aspx", m_app.BaseUrl & "main/frameset.aspx"))
        Assert.Contains("window.open('exportView.aspx'", m_b.Get("Appfunc/view.aspx?repref=1"))
    End Sub

    ''' <summary>The texts of the workbook at url (its shared strings), fetched as a browser downloads it.</summary>
    Private Shared Function WorkbookTexts(url As String) As String
        Dim bytes = New Net.Http.HttpClient().GetByteArrayAsync(url).Result
        Using z As New Compression.ZipArchive(New MemoryStream(bytes))
            Using r As New StreamReader(z.GetEntry("xl/sharedStrings.xml").Open())
                ' Appends the archive's entry names after the shared strings, so one string lets
                ' callers check both the texts and which sheets exist. A workbook without
                ' sharedStrings.xml throws instead, because GetEntry returns Nothing.
                Return r.ReadToEnd() & String.Join(",", z.Entries.Select(Function(e) e.FullName))
            End Using
        End Using
    End Function

    <Fact>
    Public Sub GetExportUrl_WritesTheTemplatesWorkbook_ForDownload()
        ' sTid names the template, sPath a client-side folder and urlInBw the export page the
        ' browser shows; xhId is the request id the answer echoes.
        Dim answer = m_b.Post("RequestUrl/getExportUrl.aspx", New Dictionary(Of String, String) From {
            {"sTid", "EXP"}, {"sPath", "D:\claims"}, {"urlInBw", m_app.BaseUrl & "Appfunc/Export.aspx"}}, xhId:="7")
        ' The quote before the colon is optional, so the URL is found whether or not the key is
        ' quoted.
        Dim url = Regex.Match(answer, "sRturl""?:\s*""([^""]+)").Groups(1).Value
        Assert.Matches("^http://[^/]+/chart/[0-9a-f]{32}\.xlsx$", url)
        Dim texts = WorkbookTexts(url)
        Assert.Contains("Title", texts)
        Assert.Contains("Amount", texts)
        ' sheet2.xml shows the workbook has a second sheet.
        Assert.Contains("xl/worksheets/sheet2.xml", texts)
        ' The path is remembered for the export dialog.
        Assert.Contains("D:\claims", m_b.Get("Appfunc/Export.aspx?t=EXP"))
    End Sub

    <Fact>
    Public Sub GetExportViewUrl_WritesTheViewsRows_InItsOrder()
        ' An exportable view (bExport 1) of the second template's tab 1.
        m_app.Store("INSERT INTO es_view (name, rtId, tabId, bExport) VALUES ('Stock', @p0, 1, 1)", m_rt)
        Dim url = "Appfunc/view.aspx?repref=" & CStr(m_app.Store("SELECT id FROM es_view WHERE rtId = @p0", m_rt))
        Dim page = m_b.Get(url)
        ' Sorted by Qty (26 less the part's number): the export keeps the view's order.
        Dim sortLink = Regex.Match(page, "__doPostBack\(&#39;([^&]+)&#39;,&#39;&#39;\)"" style=""[^""]*"">Qty<").Groups(1).Value
        Dim f = Browser.HiddenFields(page)
        f("__EVENTTARGET") = sortLink
        f("__EVENTARGUMENT") = ""
        page = m_b.Post(url, f)
        Assert.True(page.IndexOf(m_rt & "-part25<") < page.IndexOf(m_rt & "-part24<"))
        ' fileType=1 answers a text file; exportAll=False exports only the rows the view shows.
        Dim answer = m_b.Post("RequestUrl/getExportViewUrl.aspx?fileType=1&exportAll=False", New Dictionary(Of String, String) From {{"sPath", "D:\views"}}, xhId:="5")
        Dim file = Regex.Match(answer, "sRturl""?:\s*""([^""]+)").Groups(1).Value
        Assert.EndsWith(".txt", file)
        ' Splitting on CRLF before LF and dropping empty entries makes either line ending and a
        ' final newline count the same.
        Dim lines = New Net.Http.HttpClient().GetStringAsync(file).Result.Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
        ' 21 lines: the header and one page of 20 rows.
        Assert.Equal(21, lines.Length)
        Assert.Equal("Part" & vbTab & "Qty", lines(0))
        ' The file keeps the view's sort: part25 (Qty 1) comes first, and its cells are
        ' tab-separated.
        Assert.StartsWith(m_rt & "-part25" & vbTab, lines(1))
    End Sub

    <Fact>
    Public Sub GetDloadRtUrl_AnswersTheWorkbooksRelativeUrl()
        Dim answer = m_b.Post("RequestUrl/getDloadRtUrl.aspx", New Dictionary(Of String, String) From {{"sTid", m_rt}}, xhId:="8")
        ' The answer's URL is relative, starting with "../"; it is captured without that prefix
        ' and joined to the site's base URL.
        Dim url = Regex.Match(answer, "sRturl""?:\s*""\.\./([^""]+)").Groups(1).Value
        Assert.Contains("Part", WorkbookTexts(m_app.BaseUrl & url))
        ' The answer repeats the request's xh-id in its own header.
        Assert.Equal("8", m_b.LastHeaders.GetValues("xh-id").First())
    End Sub

    <Fact>
    Public Sub GetDloadRtUrl_WithoutAnXhId_AnswersTheUrl()
        ' Without an xh-id header, the page still answers a URL.
        Dim answer = m_b.Post("RequestUrl/getDloadRtUrl.aspx", New Dictionary(Of String, String) From {{"sTid", m_rt}})
        Assert.Matches("sRturl""?:\s*""\.\./", answer)
    End Sub

    <Fact>
    Public Sub GetDloadRtUrl_OfAnUnknownTemplate_AnswersNoUrl()
        Dim answer = m_b.Post("RequestUrl/getDloadRtUrl.aspx", New Dictionary(Of String, String) From {{"sTid", "no-" & m_rt}}, xhId:="9")
        ' The page answers no URL (its error goes through errWindow, which a request without a page does not show).
        Assert.DoesNotContain("sRturl", answer)
    End Sub

    <Fact>
    Public Sub Export_IsRefused_ToAUserWhoMayNotSeeTheTemplate()
        Dim other As New Browser(m_app)
        ' The new account has no es_tmpacl row for the template yet, so the export page refuses it
        ' (不能导出).
        other.SignIn(other.NewAccount(), "p1")
        Assert.Contains("不能导出", other.Get("Appfunc/Export.aspx?t=" & m_rt))
        ' Grants read to the newest user, which is the account just made, and the page then shows
        ' the export form.
        m_app.Store("INSERT INTO es_tmpacl (rtId, authType, userId, r) SELECT @p0, 1, id, 1 FROM es_user WHERE id = (SELECT max(id) FROM es_user)", m_rt)
        Assert.Contains("hidRtId", other.Get("Appfunc/Export.aspx?t=" & m_rt))
    End Sub

    <Fact>
    Public Sub DownloadXl_ClearsYesterdaysFiles()
        ' A file in the site's chart folder, named with m_rt so that no other test's file is
        ' touched.
        Dim old = Path.Combine(m_app.Root, "web", "chart", "old" & m_rt & ".xlsx")
        Directory.CreateDirectory(Path.GetDirectoryName(old))
        File.WriteAllText(old, "x")
        ' Backdated two days, so it counts as an old file.
        File.SetLastWriteTime(old, Now.AddDays(-2))
        Assert.Contains("下载", m_b.Get("Appfunc/downloadXl.aspx"))
        Assert.False(File.Exists(old))
    End Sub

    ''' <summary>A text value of the JSON answer, decrypted with key (the keys that the pages hold).</summary>
    Private Shared Function Spec(answer As String, name As String, key As String) As String
        ' Takes the "name":"value" string from the JSON answer. Regex.Unescape undoes its
        ' backslash escapes before the text is decrypted with key.
        Dim v = Regex.Match(answer, """" & name & """:""([^""]+)""").Groups(1).Value
        Return New ESCal10.Calculator().DecryptMessage(Regex.Unescape(v), key)
    End Function

    <Fact>
    Public Sub ImportExcel_AnswersTheCaseAndItsTemplate_ForTheExcelClient()
        Dim rc = NewCase("EXP")
        ' A claim with its title and one item: Stand, for 99.
        m_app.Store("INSERT INTO es_casev (rcId, tabId, rn, fldId, v) VALUES (@p0, 1, 1, 1, 'Fair ' || @p0), (@p0, 2, 1, 5, 'Stand'), (@p0, 2, 1, 7, 99)", rc)
        Dim answer = m_b.Post("RequestUrl/ImportExcel.aspx", New Dictionary(Of String, String) From {
            {"sRcid", CStr(rc)}, {"sRtId", "EXP"}, {"sFlag", ""}, {"sKK", ""}}, xhId:="3")
        Assert.Contains("""isOk"":true", answer)
        Assert.Contains("""sName"":""Expense claim""", answer)
        ' sFilter must be present, even if it is empty.
        Assert.Contains("""sFilter"":""", answer)
        Dim tp = Spec(answer, "tpspec", "TEMPLATE_KEY_PLACEHOLDER")
        Assert.Contains("name=""Amount""", tp)
        ' When the template has not changed, tpspecold is the same as tpspec.
        Assert.Equal(tp, Spec(answer, "tpspecold", "TEMPLATE_KEY_PLACEHOLDER"))
        Dim rcXml = Spec(answer, "rcspec", "CASE_KEY_PLACEHOLDER")
        Assert.Contains("v=""Fair " & rc & """", rcXml)
        Assert.Contains("v=""99""", rcXml)
    End Sub

    <Fact>
    Public Sub ImportExcel_OfAnOpenBook_AnswersItsTemplate_AndTheStoresNow()
        Dim form = m_b.Get("Appfunc/main.aspx?repref=EXP&aepUrl=rcFrame.aspx")
        Dim k = Browser.BookKey(form)
        ' The template gains a field after the book was opened.
        m_app.Store("INSERT INTO es_rtfld (rtId, id, tabId, name, baseType, r, c, stdName, required) VALUES ('EXP', 90, 1, @p0, 2, 9, 2, '', 0)", m_rt)
        Try
            Dim answer = m_b.Post("RequestUrl/ImportExcel.aspx", New Dictionary(Of String, String) From {
                {"sRcid", ""}, {"sRtId", "EXP"}, {"sFlag", "Q"}, {"sKK", k}}, xhId:="4")
            ' tpspec is the template as the book was opened, without the new field; tpspecold has
            ' it.
            Assert.DoesNotContain(m_rt, Spec(answer, "tpspec", "TEMPLATE_KEY_PLACEHOLDER"))
            Assert.Contains("name=""" & m_rt & """", Spec(answer, "tpspecold", "TEMPLATE_KEY_PLACEHOLDER"))
            ' Slashes are removed first, so an escaped "\/" in the date can't break the match; the
            ' date must begin with today's yyyyMMdd.
            Assert.Contains("""sDate"":""" & Today.ToString("yyyyMMdd"), answer.Replace("/", ""))
        Finally
            ' Removes the added field again, so EXP stays as expense.sql defines it.
            m_app.Store("DELETE FROM es_rtfld WHERE rtId = 'EXP' AND id = 90")
        End Try
    End Sub

    <Fact>
    Public Sub SaveByXl_HandsTheExcelClientItsUserAndSession()
        Dim page = m_b.Get("Appfunc/saveByXl.aspx")
        ' The page hands the Excel client the signed-in user's id (the admin, 1) and a session id.
        Assert.Matches("id=""txtUserId"" type=""hidden"" value=""1""", page)
        Assert.Matches("id=""txtConnId"" type=""hidden"" value=""\w+""", page)
        Assert.Contains("新建文件", page)
    End Sub


    <Fact>
    Public Sub Query_WithoutSignIn_SaysSo()
        Dim page = New Browser(m_app).Get("Appfunc/dataQuery.aspx")
        ' Without sign-in, no part value of any template appears.
        Assert.DoesNotContain("-part01", page)
    End Sub

    <Fact>
    Public Sub NewCaseByXl_ThenPreSaveByXl_SavesTheWorkbookThroughItsRules_AsANewCaseOrChanges()
        Dim answer = m_b.Post("Appfunc/newCaseByXl.aspx?k=", New Dictionary(Of String, String) From {{"TmpID", "EXP"}}, xhId:="5")
        Assert.Contains("""isOk"":true", answer)
        Assert.Equal("5", m_b.LastHeaders.GetValues("xh-id").First())
        ' k is the new book's key; every later call for this book carries it.
        Dim k = Regex.Match(answer, """k"":""(\w+)""").Groups(1).Value
        Assert.Contains("<f i=""7"" name=""Amount""", Spec(answer, "BookXml", "YOUR_TPXML_KEY"))
        Assert.Contains("<r n=""1""><f i=""1"" bt=""2"" v=""""", Spec(answer, "FsXml", "YOUR_TPXML_KEY"))
        Dim url1 = Regex.Unescape(Regex.Match(answer, """url1"":""([^""]+)""").Groups(1).Value)
        ' url1 is the save page the client opens afterwards, still lacking its k and rcId.
        Assert.Equal("presave.aspx?repref=EXP&aepUrl=saveByXl.aspx&wiId=", url1)

        ' The Excel client sends the filled workbook; the rule fills the region, and its save dialog stores the case.
        Dim title = "Fair " & k
        ' Field 2 carries Finance; field 3 is not sent.
        Dim rcXml = "<d><t i=""1""><r n=""1""><f i=""1"" bt=""2"" v=""" & title & """/><f i=""2"" bt=""4"" v=""Finance""/></r></t>" &
            "<t i=""2""><r n=""1""><f i=""5"" bt=""2"" v=""Stand""/><f i=""7"" bt=""1"" v=""40""/></r></t></d>"
        answer = m_b.Post("RequestUrl/preSaveByXl.aspx?k=" & k, New Dictionary(Of String, String) From {
            {"data", New ESCal10.Calculator().EncryptMessage(rcXml, "YOUR_TPXML_KEY")}})
        Assert.Contains("""isOk"":true", answer)
        ' Inserts k and an empty rcId after "?", giving presave.aspx?k=K&rcId=&repref=EXP&…; the
        ' empty rcId stores a new case.
        Assert.Contains("保存成功。", m_b.Get("Appfunc/" & url1.Replace("?", "?k=" & k & "&rcId=&")))
        Dim rc = m_app.Store("SELECT rcId FROM es_casev WHERE fldId = 1 AND v = @p0", title)
        ' The template filled field 3 from field 2: Finance gives Asia.
        Assert.Equal("Asia", CStr(m_app.Store("SELECT v FROM es_casev WHERE rcId = @p0 AND fldId = 3", rc)))
        Assert.Equal("40", CStr(m_app.Store("SELECT v FROM es_casev WHERE rcId = @p0 AND fldId = 7", rc)))

        ' Changes to the case, from its book opened in the form.
        k = Browser.BookKey(m_b.Get("Appfunc/main.aspx?repref=EXP&isReadOnly=0&rcId=" & rc))
        rcXml = rcXml.Replace("Finance", "Sales").Replace("""40""", """50""")
        Assert.Contains("""isOk"":true", m_b.Post("RequestUrl/preSaveByXl.aspx?k=" & k, New Dictionary(Of String, String) From {
            {"data", New ESCal10.Calculator().EncryptMessage(rcXml, "YOUR_TPXML_KEY")}}))
        Assert.Contains("保存成功。", m_b.Get("Appfunc/preSave.aspx?k=" & k & "&repref=EXP&rcId=" & rc & "&wiId=&aepUrl=saveByXl.aspx"))
        ' Sales in field 2 now gives Europe in field 3, and the amount is 50.
        Assert.Equal("Europe", CStr(m_app.Store("SELECT v FROM es_casev WHERE rcId = @p0 AND fldId = 3", rc)))
        Assert.Equal("50", CStr(m_app.Store("SELECT v FROM es_casev WHERE rcId = @p0 AND fldId = 7", rc)))
    End Sub

    <Fact>
    Public Sub PreSaveByXl_AClaimRowWithoutCells_StillTakesTheItems()
        Dim rc = NewCase("EXP")
        m_app.Store("INSERT INTO es_casev (rcId, tabId, rn, fldId, v) VALUES (@p0, 1, 1, 1, 'Fair'), (@p0, 2, 1, 5, 'Stand'), (@p0, 2, 1, 7, '40')", rc)
        Dim k = Browser.BookKey(m_b.Get("Appfunc/main.aspx?repref=EXP&isReadOnly=0&rcId=" & rc))
        ' Tab 1's row has no cells at all, and tab 2 changes the amount to 50.
        Dim rcXml = "<d><t i=""1""><r n=""1""/></t><t i=""2""><r n=""1""><f i=""5"" bt=""2"" v=""Stand""/><f i=""7"" bt=""1"" v=""50""/></r></t></d>"
        Assert.Contains("""isOk"":true", m_b.Post("RequestUrl/preSaveByXl.aspx?k=" & k, New Dictionary(Of String, String) From {
            {"data", New ESCal10.Calculator().EncryptMessage(rcXml, "YOUR_TPXML_KEY")}}))
        Assert.Contains("保存成功。", m_b.Get("Appfunc/preSave.aspx?k=" & k & "&repref=EXP&rcId=" & rc & "&wiId=&aepUrl=saveByXl.aspx"))
        ' The claim's own value stays as it was, and the item's amount changes.
        Assert.Equal("Fair", CStr(m_app.Store("SELECT v FROM es_casev WHERE rcId = @p0 AND fldId = 1", rc)))
        Assert.Equal("50", CStr(m_app.Store("SELECT v FROM es_casev WHERE rcId = @p0 AND fldId = 7", rc)))
    End Sub

    <Fact>
    Public Sub PreSaveByXl_OfABookNotOpen_AnswersNotOk_BeforeAndAfterABookOpens()
        Dim b = m_app.Admin()
        Dim data As New Dictionary(Of String, String) From {{"data", New ESCal10.Calculator().EncryptMessage("<d/>", "YOUR_TPXML_KEY")}}
        ' The book key "closed" was never opened. The answer is not ok, and it still echoes the
        ' xh-id.
        Assert.Contains("""isOk"":false", b.Post("RequestUrl/preSaveByXl.aspx?k=closed", data, xhId:="6"))
        Assert.Equal("6", b.LastHeaders.GetValues("xh-id").First())
        ' Opening another book does not make an unknown key valid.
        b.Get("Appfunc/main.aspx?repref=EXP&isReadOnly=0")
        Assert.Contains("""isOk"":false", b.Post("RequestUrl/preSaveByXl.aspx?k=closed", data))
    End Sub
End Class
