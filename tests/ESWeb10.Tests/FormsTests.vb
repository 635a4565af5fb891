Imports System.IO

''' <summary>Forms: a template (templates/expense.sql) opened as a new form, saved as a case, edited, and sent on as a work item;
''' a saved view of its cases, and the JSON calls of its form's script.</summary>
<Collection("web")>
Public Class FormsTests
    ''' <summary>
    ''' The one app of the "web" collection, shared with the other test classes; titles and template
    ''' ids are made unique because cases from every test pile up in its store.
    ''' </summary>
    Private ReadOnly m_app As WebApp

    Public Sub New(app As WebApp)
        m_app = app
        ' Loads the expense template (EXP) that most of these tests open, on each construction of
        ' the class.
        m_app.Store(File.ReadAllText(Path.Combine(app.Root, "templates", "expense.sql")))
    End Sub

    ''' <summary>Fills the form at url with the given fields, presses Save and returns what the save dialog answers.</summary>
    Private Shared Function Save(b As Browser, url As String, fields As Dictionary(Of String, String)) As String
        ' Adds the Save button's name and value, so the postback is taken as a press of Save; the
        ' caller's dictionary is changed too.
        fields("btnSave") = "保存"
        Dim page = b.PostBack(url, fields)
        ' The outcome is not on the posted page: that page holds an iframe named preSave whose
        ' src, HTML-decoded because its ampersands are escaped, is the dialog that does the save
        ' and reports it.
        Dim dialog = Web.HttpUtility.HtmlDecode(Regex.Match(page, "<iframe name=""preSave"" id=""preSave"" src=""([^""]+)""").Groups(1).Value)
        Assert.StartsWith("preSave.aspx?k=", dialog)
        ' The iframe's src is relative to Appfunc, so the prefix is added to fetch it as the
        ' browser would.
        Return b.Get("Appfunc/" & dialog)
    End Function

    Private Function CaseOf(title As String) As String
        ' A case is found by its title, field 1's value; the refused-save test expects Nothing
        ' here when no case was written.
        Return CStr(m_app.Store("SELECT rcId FROM es_casev WHERE fldId = 1 AND v = @p0", title))
    End Function

    Private Shared Function NewTitle() As String
        ' Unique titles keep CaseOf from finding a case saved by another test.
        Return "Trip " & Guid.NewGuid().ToString("N").Substring(0, 8)
    End Function

    <Fact>
    Public Sub NewForm_ShowsBothSheets_AndSavesTheCase()
        Dim b = m_app.Admin()
        ' The frame is loaded before its head, as the browser does; the head then shows the
        ' template's name and menu.
        b.Get("Appfunc/rcFrame.aspx?repref=EXP&flag=TRWC")
        Dim head = b.Get("Appfunc/rcHead.aspx")
        Assert.Contains("Expense claim", head)
        Assert.Contains("clkMenu(4)", head)
        Dim url = "Appfunc/main.aspx?repref=EXP&aepUrl=rcFrame.aspx&isReadOnly=0"
        Dim form = b.Get(url)
        Assert.Contains("<legend>Claim</legend>", form)
        Assert.Contains("<legend>Items</legend>", form)
        ' Fields of the repeating Items table are named f, field id, underscore, row; a row 3 is
        ' there before any row is added.
        Assert.Contains("name=""f7_3""", form)
        Assert.Contains("<option>Sales</option>", form)
        Assert.Contains("popupTree.aspx?k=", form)
        ' What its script (links.js) calls: requestCal with auto 3 for Department (a fill rule reads it), verify before Save,
        ' expendForm from the items' add-rows link, the dynamic field Detail's picker.
        Assert.Contains("&quot;2&quot;:[0,3,2,3],&quot;3&quot;:[0,4,2,3],&quot;4&quot;:[0,5,2,1]", form)
        Assert.Contains("onclick=""return esVerify(this);", form)
        Assert.Contains("</table><a class=""lnk"" href=""#"" onclick=""return esAddRows(this)"">", form)
        Assert.Contains("name=""f8_1"" value="""" /><input type=""button"" value=""..."" onclick=""esDyn(this, 8)"" />", form)

        Dim title = NewTitle()
        ' f5 and f7 with _1 and _2 fill the kind and amount of item rows 1 and 2; f2 is the
        ' Department select.
        Dim answer = Save(b, url, New Dictionary(Of String, String) From {
            {"f1", title}, {"f2", "Sales"}, {"f4", "2026-12-01"}, {"f5_1", "Taxi"}, {"f7_1", "12.5"}, {"f5_2", "Hotel"}, {"f7_2", "80"}})
        Assert.Contains("parent.handleSaveResponse", answer)
        Assert.Contains("保存成功。", answer)
        Dim rcId = CaseOf(title)
        ' One field 7 value is stored per item row, so two rows give two values; rn picks row 2's
        ' value, 80.
        Assert.Equal(2L, m_app.Store("SELECT count(*) FROM es_casev WHERE rcId = @p0 AND fldId = 7", rcId))
        Assert.Equal("80", CStr(m_app.Store("SELECT v FROM es_casev WHERE rcId = @p0 AND fldId = 7 AND rn = 2", rcId)))
        Assert.Equal(0L, m_app.Store("SELECT count(*) FROM es_casev WHERE rcId = @p0 AND fldId = 9", rcId)) ' the empty Total is none, not 0
        ' Reopened read-only by its rcId, the saved department comes back selected.
        Assert.Contains("<option selected=""selected"">Sales</option>", b.Get("Appfunc/main.aspx?repref=EXP&isReadOnly=1&rcId=" & rcId))
    End Sub

    <Fact>
    Public Sub Save_RefusedByARule_SaysWhy()
        Dim b = m_app.Admin()
        Dim url = "Appfunc/main.aspx?repref=EXP&isReadOnly=0"
        ' An amount of 0, and an empty one (a number field holding none, not 0).
        For Each amount In {"0", ""}
            Dim title = NewTitle()
            ' A fresh title on each pass lets Assert.Null prove that this attempt wrote no case.
            Dim answer = Save(b, url, New Dictionary(Of String, String) From {{"f1", title}, {"f5_1", "Taxi"}, {"f7_1", amount}})
            Assert.Contains("Each item needs an amount above 0.", answer)
            Assert.DoesNotContain("保存成功。", answer)
            Assert.Null(CaseOf(title))
        Next
    End Sub

    <Fact>
    Public Sub Save_TheRowsThatTheFormShowsAfterwards_AreTheBooksToo()
        Dim b = m_app.Admin()
        ' Posting Save straight to the form, with an amount of 0, returns the form again, now with
        ' a fourth item row.
        Dim form = b.PostBack("Appfunc/main.aspx?repref=EXP&isReadOnly=0", New Dictionary(Of String, String) From {{"f1", NewTitle()}, {"f5_1", "Taxi"}, {"f7_1", "0"}, {"btnSave", "保存"}})
        Assert.Contains("name=""f7_4""", form)
        ' The fourth row's amount, typed after Save (as when the save is refused): the Total takes it.
        Dim res = b.Post("RequestUrl/requestCal.aspx?k=" & Browser.BookKey(form), New Dictionary(Of String, String) From {
            {"t", "1"}, {"r", "5"}, {"c", "3"}, {"auto", "1"}, {"data", "[{""t"":1,""r"":5,""c"":3,""v"":""4""}]"}}, xhId:="3")
        Assert.Contains("""v"":""4""", res)
    End Sub

    <Fact>
    Public Sub TwoTemplatesWithTheSameTableIds_SaveInOneSession()
        ' A second template whose tables are numbered 1 and 2 as the claim's are, with a field F4 in its table 2.
        Dim rt = "O" & Guid.NewGuid().ToString("N").Substring(0, 8)
        ' The second template reuses table ids 1 and 2 and field id 4, which EXP also has, to
        ' check that the saved values stay with their own template.
        m_app.Store("INSERT INTO es_rt (id, name) VALUES (@p0, 'Order'); INSERT INTO es_rttab (rtId, id, name, sheet, style) VALUES (@p0, 1, 'Head', 1, 1), (@p0, 2, 'Lines', 1, 2);" &
            "INSERT INTO es_rtfld (rtId, id, tabId, name, baseType, r, c) VALUES (@p0, 1, 1, 'Customer', 2, 2, 2), (@p0, 4, 2, 'Qty', 1, 5, 2)", rt)
        Dim b = m_app.Admin()
        Assert.Contains("保存成功。", Save(b, "Appfunc/main.aspx?repref=EXP&isReadOnly=0", New Dictionary(Of String, String) From {{"f1", NewTitle()}, {"f5_1", "Taxi"}, {"f7_1", "9"}}))
        Assert.Contains("保存成功。", Save(b, "Appfunc/main.aspx?repref=" & rt & "&isReadOnly=0", New Dictionary(Of String, String) From {{"f1", "Shop"}, {"f4_1", "3"}}))
        ' The join on es_case by rtId picks the value of this template's field 4, not one of
        ' EXP's.
        Assert.Equal("3", CStr(m_app.Store("SELECT v FROM es_casev v JOIN es_case c ON c.rcId = v.rcId WHERE c.rtId = @p0 AND v.fldId = 4", rt)))
    End Sub

    <Fact>
    Public Sub ExistingCase_OpensToRead_AndToEdit()
        Dim b = m_app.Admin()
        Dim title = NewTitle()
        Save(b, "Appfunc/main.aspx?repref=EXP&isReadOnly=0", New Dictionary(Of String, String) From {{"f1", title}, {"f5_1", "Taxi"}, {"f7_1", "5"}})
        Dim rcId = CaseOf(title)

        Dim read = b.Get("Appfunc/main.aspx?repref=EXP&isReadOnly=1&rcId=" & rcId)
        ' Read-only, the title box is disabled and no Save button is rendered.
        Assert.Contains("value=""" & title & """ disabled=""disabled""", read)
        Assert.DoesNotContain("btnSave", read)

        Dim url = "Appfunc/main.aspx?repref=EXP&isReadOnly=0&rcId=" & rcId
        Assert.Contains("name=""f7_1"" value=""5""", b.Get(url))
        ' With rcId in the URL the same case is saved over: the new title maps to the old rcId,
        ' and its items grow from one row to two.
        Dim answer = Save(b, url, New Dictionary(Of String, String) From {{"f1", title & " (2)"}, {"f5_1", "Taxi"}, {"f7_1", "7"}, {"f5_2", "Meals"}, {"f7_2", "3"}})
        Assert.Contains("保存成功。", answer)
        Assert.Equal(rcId, CaseOf(title & " (2)"))
        Assert.Equal(2L, m_app.Store("SELECT count(*) FROM es_casev WHERE rcId = @p0 AND fldId = 7", rcId))
    End Sub

    <Fact>
    Public Sub WorkItem_GoesToTheNextStep_AndBack()
        Dim b = m_app.Admin()
        Dim title = NewTitle()
        Save(b, "Appfunc/main.aspx?repref=EXP&isReadOnly=0", New Dictionary(Of String, String) From {{"f1", title}})
        Dim rcId = CaseOf(title)
        ' Saving a new EXP case makes a first work item, Fill, in state 1; after it is sent on,
        ' its state is 2.
        Dim fill = CStr(m_app.Store("SELECT w.id FROM es_wi w WHERE w.rcId = @p0 AND w.wftName = 'Fill' AND w.state = 1", rcId))
        Assert.NotNull(fill)

        ' The step's save dialog offers the next task; sent to admin, Fill is done and Approve is to do.
        Dim b2 = m_app.Admin()
        Dim url = "Appfunc/main.aspx?repref=EXP&isReadOnly=0&wiId=" & fill
        Dim page = b2.PostBack(url, New Dictionary(Of String, String) From {{"f1", title}, {"btnSave", "保存"}})
        ' This time the dialog's URL is matched by its preSave prefix rather than by the iframe's
        ' name.
        Dim dialogUrl = "Appfunc/" & Web.HttpUtility.HtmlDecode(Regex.Match(page, "src=""(preSave[^""]+)""").Groups(1).Value)
        Dim dialog = b2.Get(dialogUrl)
        Assert.Contains("Approve", dialog)
        ' The dialog's user box has a generated grid name, found by pattern; posting its hidden
        ' fields with that box, hidMbHasNextTask and __EVENTTARGET set acts as the dialog's Save
        ' button.
        Dim userField = Regex.Match(dialog, "name=""(GridUser\$\w+\$txtUser)""").Groups(1).Value
        Dim f = Browser.HiddenFields(dialog)
        f(userField) = "admin"
        f("hidMbHasNextTask") = "1"
        f("__EVENTTARGET") = "btnSave"
        Assert.Contains("保存成功。", b2.Post(dialogUrl, f))
        ' Sending on ends Fill, state 2, and opens an Approve item in state 1.
        Assert.Equal(2L, m_app.Store("SELECT state FROM es_wi WHERE id = @p0", fill))
        Dim approve = CStr(m_app.Store("SELECT w.id FROM es_wi w WHERE w.rcId = @p0 AND w.wftName = 'Approve' AND w.state = 1", rcId))
        Assert.NotNull(approve)

        ' Sent back: Approve is done and Fill is on the to-do list again.
        Dim b3 = m_app.Admin()
        ' The back link on the Approve step's form is followed as the page gives it, HTML-decoded.
        Dim back = Web.HttpUtility.HtmlDecode(Regex.Match(b3.Get("Appfunc/main.aspx?repref=EXP&isReadOnly=0&wiId=" & approve), "id=""lnkBack"" href=""([^""]+)""").Groups(1).Value)
        Assert.Contains("已退回。", b3.Get("Appfunc/" & back))
        Assert.Equal(2L, m_app.Store("SELECT state FROM es_wi WHERE id = @p0", approve))
        ' Exactly one Fill item is open again after the send back.
        Assert.Equal(1L, m_app.Store("SELECT count(*) FROM es_wi w WHERE w.rcId = @p0 AND w.wftName = 'Fill' AND w.state = 1", rcId))
    End Sub

    <Fact>
    Public Sub SelGrid_ListsTheUsersOfTheTasksRoles_PastARoleWithNone()
        Dim b = m_app.Admin()
        Dim login = b.NewAccount()
        Dim userId = CStr(m_app.Store("SELECT id FROM es_user WHERE login = @p0", login))
        ' Role 951 has no users, so the list must carry on past it to 952's user.
        m_app.Store("INSERT OR REPLACE INTO es_role (id, name) VALUES (951, 'Nobody'), (952, 'Approvers')")
        m_app.Store("INSERT OR REPLACE INTO es_userrole (userId, roleId) VALUES (@p0, 952)", userId)
        ' u gives the role ids and r the template whose task is being sent.
        Dim list = b.Get("Appfunc/SelGrid.aspx?p=Role&u=951,952&r=EXP")
        Assert.Contains("<option value=""" & userId & """>User " & login & "</option>", list)
    End Sub

    <Fact>
    Public Sub PopupTree_ShowsTheTreeOfAFormsField()
        Dim b = m_app.Admin()
        Dim form = b.Get("Appfunc/main.aspx?repref=EXP&isReadOnly=0")
        Dim k = Browser.BookKey(form)
        ' The tree is opened with the open form's key, the tree's name, the field's id, its
        ' current value, its cell and its box name.
        Dim tree = b.Get("Appfunc/popupTree.aspx?k=" & k & "&treeName=Regions&id=3&value=Spain&r=4&c=2&f=f3")
        Assert.Contains("initTree(true,false,0,0,0,'3')", tree)
        ' Nodes come in tree order, each region before the countries under it.
        Assert.Matches("(?s)>Europe<.*>France<.*>Spain<.*>Asia<", tree)
    End Sub

    <Fact>
    Public Sub PopupList_ShowsAFieldsList_FilteredByAGroup()
        ' Puts kinds K1 and K3 in group Trip; the last line clears the group of every Kinds entry
        ' again.
        m_app.Store("UPDATE es_stdval SET fk = 'Trip' WHERE stdName = 'Kinds' AND k IN ('K1', 'K3')")
        Dim b = m_app.Admin()
        Dim k = Browser.BookKey(b.Get("Appfunc/main.aspx?repref=EXP&isReadOnly=0"))
        Dim url = "Appfunc/popupList.aspx?k=" & k & "&name=Kinds&id=6&t=1&r=4&c=2&f=f6_3"
        Dim list = b.Get(url)
        ' With no group chosen, all three kinds are listed.
        Assert.Matches("(?s)>Travel<.*>Meals<.*>Hotel<", list)
        Assert.Contains("\""fmColInGrid\"":2", list)
        ' The Trip node's postback argument is read from its link, whose quotes are written as
        ' &#39;, and posted back as an event of the tree view tv.
        Dim node = Regex.Match(list, "__doPostBack\(&#39;tv&#39;,&#39;([^&]+)&#39;\)[^>]*>Trip<").Groups(1).Value
        Dim trips = b.PostBack(url, New Dictionary(Of String, String) From {{"__EVENTTARGET", "tv"}, {"__EVENTARGUMENT", node}})
        Assert.Matches("(?s)>Travel<.*>Hotel<", trips)
        ' Meals is not in group Trip, so the filtered list leaves it out.
        Assert.DoesNotContain(">Meals<", trips)
        m_app.Store("UPDATE es_stdval SET fk = '' WHERE stdName = 'Kinds'")
    End Sub

    <Fact>
    Public Sub GetRows_AnswersTheRowsOfASheetOfAnOpenCase()
        Dim b = m_app.Admin()
        Dim title = NewTitle()
        Save(b, "Appfunc/main.aspx?repref=EXP&isReadOnly=0", New Dictionary(Of String, String) From {{"f1", title}, {"f5_1", "Taxi"}, {"f7_1", "9"}})
        Dim form = b.Get("Appfunc/main.aspx?repref=EXP&isReadOnly=0&rcId=" & CaseOf(title))
        Dim k = Browser.BookKey(form)
        ' sheetNo 0 is the claim sheet, begin and n pick its rows, and header=1 adds the header
        ' row, whose cells carry s='-1'.
        Dim claim = b.Get("RequestUrl/ESTable_getRowsV1.aspx?k=" & k & "&sheetNo=0&begin=1&n=3&header=1")
        Assert.Contains("""isOk"":true", claim)
        Assert.Contains("v='" & title & "' fid='1' s='0'", claim)
        Assert.Contains("s='-1'>Title<", claim)
        ' In sheet 1, the items, row 1 holds the amount 9 as field 7.
        Assert.Contains("v='9' fid='7' s='0'", b.Get("RequestUrl/ESTable_getRowsV1.aspx?k=" & k & "&sheetNo=1&begin=1&n=2"))
    End Sub

    <Fact>
    Public Sub Verify_NamesTheCellsThatAreWrong_ThenTheCheckedBookSaves()
        Dim b = m_app.Admin()
        Dim form = b.Get("Appfunc/main.aspx?repref=EXP&isReadOnly=0")
        Dim k = Browser.BookKey(form)
        Dim url = "RequestUrl/verify.aspx?k=" & k
        ' Each change is a cell by table t, row r and column c: kind Taxi and an amount 'ten' in
        ' item row 2.
        Dim bad = b.Post(url, New Dictionary(Of String, String) From {{"data", "[{""t"":1,""r"":2,""c"":1,""v"":""Taxi""},{""t"":1,""r"":2,""c"":3,""v"":""ten""}]"}}, xhId:="5")
        Assert.Contains("""isOk"":false", bad)
        Assert.Contains("B2&nbsp;不能为空", bad)
        ' Failing cells are named by column letter and row, so the text 'ten' in column 3, row 2,
        ' is C2.
        Assert.Contains("C2&nbsp;格式不正确", bad)
        ' The reply carries the same xh-id header value that the request sent.
        Assert.Equal("5", b.LastHeaders.GetValues("xh-id").First())

        Dim title = NewTitle()
        ' Once verify passes, the book under k already holds the values, so preSave saves it with
        ' no form postback.
        Assert.Contains("""isOk"":true", b.Post(url, New Dictionary(Of String, String) From {{"data", "[{""t"":0,""r"":2,""c"":2,""v"":""" & title & """},{""t"":1,""r"":2,""c"":3,""v"":""10""}]"}}, xhId:="6"))
        Assert.Contains("保存成功。", b.Get("Appfunc/preSave.aspx?k=" & k & "&repref=EXP&rcId=&wiId=&aepUrl=rcFrame.aspx"))
        Assert.Equal("10", CStr(m_app.Store("SELECT v FROM es_casev WHERE rcId = @p0 AND fldId = 7", CaseOf(title))))
    End Sub

    <Fact>
    Public Sub View_ListsTheItemsOfSavedCases_AndSortsThem()
        ' A template of its own, with two saved cases of one item each, and a view of its items.
        Dim rt = "V" & Guid.NewGuid().ToString("N").Substring(0, 8)
        ' es_casev is filled by position, and each value takes its case's id from max(rcId) just
        ' after that case is inserted.
        m_app.Store("INSERT INTO es_rt (id, name) VALUES (@p0, 'Items'); INSERT INTO es_rttab (rtId, id, name, sheet, style) VALUES (@p0, 1, 'Items', 1, 2);" &
            "INSERT INTO es_rtfld (rtId, id, tabId, name, baseType, r, c) VALUES (@p0, 1, 1, 'Item', 2, 2, 1), (@p0, 2, 1, 'Amount', 1, 2, 2);" &
            "INSERT INTO es_case (rtId, userId, creTime, updTime) VALUES (@p0, 1, '', ''); INSERT INTO es_casev VALUES ((SELECT max(rcId) FROM es_case), 1, 1, 1, 'Taxi'), ((SELECT max(rcId) FROM es_case), 1, 1, 2, '100');" &
            "INSERT INTO es_case (rtId, userId, creTime, updTime) VALUES (@p0, 1, '', ''); INSERT INTO es_casev VALUES ((SELECT max(rcId) FROM es_case), 1, 1, 1, 'Hotel'), ((SELECT max(rcId) FROM es_case), 1, 1, 2, '25');" &
            "INSERT INTO es_view (name, rtId, tabId, bExport) VALUES ('Items', @p0, 1, 1)", rt)
        Dim b = m_app.Admin()
        Dim url = "Appfunc/view.aspx?repref=" & CStr(m_app.Store("SELECT id FROM es_view WHERE rtId = @p0", rt))
        Dim page = b.Get(url)
        Assert.Contains(">Amount<", page)
        Assert.Contains("window.open('exportView.aspx'", page)
        ' The record count shows both saved cases.
        Assert.Contains("共 <span id=""lblRecordNum"">2</span>", page)
        ' Unsorted, the first case, Taxi, comes before Hotel.
        Assert.True(page.IndexOf(">Taxi<") < page.IndexOf(">Hotel<"))
        ' The Item header's sort link is found by its postback target; posting that target sorts
        ' the view by the column.
        Dim sortLink = Regex.Match(page, "__doPostBack\(&#39;([^&]+)&#39;,&#39;&#39;\)"" style=""[^""]*"">Item<").Groups(1).Value
        Dim sorted = b.PostBack(url, New Dictionary(Of String, String) From {{"__EVENTTARGET", sortLink}, {"__EVENTARGUMENT", ""}})
        Assert.True(sorted.IndexOf(">Hotel<") > 0 AndAlso sorted.IndexOf(">Hotel<") < sorted.IndexOf(">Taxi<"))
        ' Amounts sort as numbers: 25 before 100.
        sortLink = Regex.Match(page, "__doPostBack\(&#39;([^&]+)&#39;,&#39;&#39;\)"" style=""[^""]*"">Amount<").Groups(1).Value
        sorted = b.PostBack(url, New Dictionary(Of String, String) From {{"__EVENTTARGET", sortLink}, {"__EVENTARGUMENT", ""}})
        ' As text, 100 would come before 25, so this order shows a numeric sort.
        Assert.True(sorted.IndexOf(">25<") > 0 AndAlso sorted.IndexOf(">25<") < sorted.IndexOf(">100<"))
    End Sub

    <Fact>
    Public Sub View_Unknown_SaysSo()
        Dim page = m_app.Admin().Get("Appfunc/view.aspx?repref=999")
        Assert.Contains("No such view: 999", page)
        ' An unknown view id gives its message and no grid.
        Assert.DoesNotContain("dbGrid1", page)
    End Sub

    ''' <summary>What the form's script hears for the dynamic field Detail (8) in item row r when that row's kind is typed as kind.</summary>
    Private Shared Function DynamicStd(b As Browser, k As String, r As Integer, kind As String) As String
        ' The kind is sent as column 2 of item row r; the request asks about column 4 of that row,
        ' field 8.
        Dim data = "[{""t"":1,""r"":" & r & ",""c"":2,""v"":""" & kind & """}]"
        Return b.Post("RequestUrl/ESTable_getStd_forDynamicV1.aspx?k=" & k, New Dictionary(Of String, String) From {
            {"fid", "8"}, {"t", "1"}, {"r", CStr(r)}, {"c", "4"}, {"data", data}}, xhId:="7")
    End Function

    <Fact>
    Public Sub DynamicField_TakesTheStandardThatItsRuleNamesForTheRow()
        Dim b = m_app.Admin()
        Dim k = Browser.BookKey(b.Get("Appfunc/main.aspx?repref=EXP&isReadOnly=0"))
        Dim travel = DynamicStd(b, k, 3, "Travel")
        Assert.Contains("""isOk"":true", travel)
        ' The answer names the standard and the field id joined by a comma: Regions for Travel,
        ' Depts for Meals, and an empty name for Hotel.
        Assert.Contains("""sn"":""Regions,8""", travel)
        Assert.Contains("""s"":2", travel)
        ' The reply's xh-id matches the 7 sent with the request.
        Assert.Equal("7", b.LastHeaders.GetValues("xh-id").First())
        Dim meals = DynamicStd(b, k, 2, "Meals")
        Assert.Contains("""sn"":""Depts,8""", meals)
        Assert.Contains("""s"":1", meals)
        Assert.Contains("""sn"":"",8""", DynamicStd(b, k, 2, "Hotel"))
    End Sub

    <Fact>
    Public Sub DynamicField_WithoutSignIn_IsRefused()
        ' Without sign-in the call answers errNum -2 before reading any other field.
        Dim answer = New Browser(m_app).Post("RequestUrl/ESTable_getStd_forDynamicV1.aspx?k=x", New Dictionary(Of String, String) From {{"fid", "8"}}, xhId:="8")
        Assert.Contains("""isOk"":false", answer)
        Assert.Contains("""errNum"":-2", answer)
    End Sub

    <Fact>
    Public Sub DynamicField_WhoseRuleFails_SaysWhy()
        ' Spoils the condition of field 8's dynamic rule, so working out the standard fails and no
        ' sn comes back.
        m_app.Store("UPDATE es_rtdyn SET opCond = 'F6 +' WHERE rtId = 'EXP' AND fldId = 8")
        Dim b = m_app.Admin()
        Dim k = Browser.BookKey(b.Get("Appfunc/main.aspx?repref=EXP&isReadOnly=0"))
        Dim answer = DynamicStd(b, k, 2, "Travel")
        Assert.Contains("""isOk"":false", answer)
        Assert.Contains("获取动态数据规范出错", answer)
        Assert.DoesNotContain("""sn""", answer)
    End Sub

    <Fact>
    Public Sub ExpandForm_AddsRowsToTheRepeatingTable_AndFillsThem()
        Dim b = m_app.Admin()
        Dim k = Browser.BookKey(b.Get("Appfunc/main.aspx?repref=EXP&isReadOnly=0"))
        ' Counts the item rows by their field 5 cells: asking for 4 rows gives 3, since the table
        ' has three.
        Dim rows = Function(n As Integer) Regex.Matches(b.Get("RequestUrl/ESTable_getRowsV1.aspx?k=" & k & "&sheetNo=1&begin=1&n=" & n), "fid='5'").Count
        Assert.Equal(3, rows(4))
        ' cs, cr and cc point at a cell of the items table; num 2 adds two rows, and data fills
        ' row 6 with Parking, giving 3 + 2 = 5 rows.
        Dim ok = b.Post("RequestUrl/expendForm.aspx?k=" & k, New Dictionary(Of String, String) From {
            {"cs", "1"}, {"cr", "2"}, {"cc", "1"}, {"num", "2"}, {"fillnum", "1"}, {"flds", ""},
            {"data", "[{""t"":1,""r"":6,""c"":1,""v"":""Parking"",""txt"":""Parking""}]"}}, xhId:="7")
        ' The reply's JSON comes with escaped quotes, so the expected text includes the backslash.
        Assert.Contains("isOk\"":true", ok)
        Assert.Equal("7", b.LastHeaders.GetValues("xh-id").First())
        Assert.Equal(5, rows(6))
        Assert.Contains("v='Parking' fid='5'", b.Get("RequestUrl/ESTable_getRowsV1.aspx?k=" & k & "&sheetNo=1&begin=6&n=1"))
        ' A cell in no table: the failure is answered.
        Dim bad = b.Post("RequestUrl/expendForm.aspx?k=" & k, New Dictionary(Of String, String) From {{"cs", "1"}, {"cr", "40"}, {"cc", "1"}, {"num", "1"}, {"data", ""}}, xhId:="8")
        Assert.Contains("isOk\"":false", bad)
        Assert.Contains("errNum\"":239", bad)
    End Sub

    <Fact>
    Public Sub ExpandForm_WithoutASession_AnswersItsError()
        Dim answer = New Browser(m_app).Post("RequestUrl/expendForm.aspx?k=x", New Dictionary(Of String, String) From {
            {"cs", "1"}, {"cr", "2"}, {"cc", "1"}, {"num", "1"}, {"fillnum", "1"}, {"flds", ""}, {"data", ""}}, xhId:="9")
        Assert.Contains("isOk\"":false", answer)
        ' With no session the call answers errNum 64.
        Assert.Contains("errNum\"":64", answer)
    End Sub

    <Fact>
    Public Sub RequestCal_TotalsTheAmounts_IntoTheFormulaCell()
        Dim b = m_app.Admin()
        Dim k = Browser.BookKey(b.Get("Appfunc/main.aspx?repref=EXP&isReadOnly=0"))
        ' Amounts 9 and 3.5 in item rows 2 and 3 make the Total 12.5, field 9, which sits in row 6
        ' of the claim sheet.
        Dim res = b.Post("RequestUrl/requestCal.aspx?k=" & k, New Dictionary(Of String, String) From {
            {"t", "1"}, {"r", "3"}, {"c", "3"}, {"auto", "1"}, {"data", "[{""t"":1,""r"":2,""c"":3,""v"":""9""},{""t"":1,""r"":3,""c"":3,""v"":""3.5""}]"}}, xhId:="8")
        Assert.Contains("""isOk"":true", res)
        Assert.Contains("""v"":""12.5""", res)
        Assert.Equal("8", b.LastHeaders.GetValues("xh-id").First())
        Assert.Contains("v='12.5' fid='9'", b.Get("RequestUrl/ESTable_getRowsV1.aspx?k=" & k & "&sheetNo=0&begin=6&n=1"))
    End Sub

    <Fact>
    Public Sub ApplyRules_FillsTheRegionThatTheDepartmentNames()
        Dim b = m_app.Admin()
        Dim k = Browser.BookKey(b.Get("Appfunc/main.aspx?repref=EXP&isReadOnly=0"))
        Dim res = b.Post("RequestUrl/applyRules.aspx?k=" & k, New Dictionary(Of String, String) From {
            {"rules", "1"}, {"t", "tabs0"}, {"r", "3"}, {"c", "2"}, {"input", ""}, {"data", "[{""t"":0,""r"":3,""c"":2,""v"":""Finance""}]"}}, xhId:="9")
        Assert.Contains("""isOk"":true", res)
        Assert.Contains("""v"":""Asia""", res)
        Assert.Equal("9", b.LastHeaders.GetValues("xh-id").First())
        Assert.Contains("v='Asia' fid='3'", b.Get("RequestUrl/ESTable_getRowsV1.aspx?k=" & k & "&sheetNo=0&begin=4&n=1"))
        ' A change to the department through requestCal applies the rule that reads it.
        res = b.Post("RequestUrl/requestCal.aspx?k=" & k, New Dictionary(Of String, String) From {
            {"t", "0"}, {"r", "3"}, {"c", "2"}, {"auto", "2"}, {"data", "[{""t"":0,""r"":3,""c"":2,""v"":""Sales""}]"}}, xhId:="10")
        ' requestCal with auto 2 for Department applies the same rule: Sales gives Europe.
        Assert.Contains("""v"":""Europe""", res)
    End Sub

    <Fact>
    Public Sub ApplyRules_WhoseSpecFails_SaysWhy()
        ' Spoils fill rule 1's spec so it cannot be applied; the reply then has a message and no
        ' res.
        m_app.Store("UPDATE es_fillrule SET spec = 'F2 +' WHERE rtId = 'EXP' AND id = 1")
        Dim b = m_app.Admin()
        Dim k = Browser.BookKey(b.Get("Appfunc/main.aspx?repref=EXP&isReadOnly=0"))
        Dim res = b.Post("RequestUrl/applyRules.aspx?k=" & k, New Dictionary(Of String, String) From {
            {"rules", "1"}, {"t", "tabs0"}, {"r", "3"}, {"c", "2"}, {"input", ""}, {"data", "[]"}}, xhId:="11")
        Assert.Contains("""isOk"":false", res)
        Assert.Contains("The rule cannot be applied", res)
        Assert.DoesNotContain("""res""", res)
    End Sub
End Class
