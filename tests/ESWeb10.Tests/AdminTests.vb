''' <summary>Administration pages: departments, users, roles, template rights and designers, outer links.</summary>
<Collection("web")>
Public Class AdminTests
    ''' <summary>
    ''' The running site shared by the "web" collection, which xUnit passes to the constructor.
    ''' </summary>
    Private ReadOnly m_app As WebApp
    ''' <summary>
    ''' Six hex digits of a GUID, appended to every name this instance adds. The database is shared,
    ''' so tests find their own rows by this tag.
    ''' </summary>
    Private ReadOnly m_tag As String = Guid.NewGuid().ToString("N").Substring(0, 6)

    Public Sub New(app As WebApp)
        m_app = app
    End Sub

    ''' <summary>Adds a row through SQL and gives back its id.</summary>
    Private Function Add(sql As String, ParamArray args() As Object) As String
        ' The new row's id comes back from last_insert_rowid in the same batch. It is returned as
        ' text because it is pasted into URLs and posted fields.
        Return CStr(m_app.Store(sql & "; SELECT last_insert_rowid()", args))
    End Function

    Private Function Dept(name As String, superId As String) As String
        ' The tagged name fills both name and no. A superId of "0" is what the tests pass for a
        ' top department.
        Return Add("INSERT INTO es_dept (name, no, superId) VALUES (@p0, @p0, @p1)", name & m_tag, superId)
    End Function

    ''' <summary>A user of the run, signed in on b, in a department; gives back its id.</summary>
    Private Function User(b As Browser, deptId As String) As String
        ' The account signs in on b before its department is set by SQL, so b holds that user's
        ' session.
        Dim login = b.NewAccount()
        b.SignIn(login, "p1")
        m_app.Store("UPDATE es_user SET deptId = @p0 WHERE login = @p1", deptId, login)
        Return CStr(m_app.Store("SELECT id FROM es_user WHERE login = @p0", login))
    End Function

    Private Function Role(name As String) As String
        Return Add("INSERT INTO es_role (name) VALUES (@p0)", name & m_tag)
    End Function

    ''' <summary>Posts a page back from the page that the browser holds: its hidden fields plus the given ones.</summary>
    Private Shared Function PostOn(b As Browser, url As String, page As String, fields As Dictionary(Of String, String)) As String
        ' Starting from the page's hidden fields lets the post carry the page's own state, as a
        ' browser's form would. Given fields are added or overwrite.
        Dim f = Browser.HiddenFields(page)
        For Each kv In fields
            f(kv.Key) = kv.Value
        Next
        Return b.Post(url, f)
    End Function

    Private Shared Function Boxes(page As String) As List(Of String)
        ' Field names of the form grd$x$y, the controls inside the grid, in page order. Tests tick
        ' rows by posting "on" for them.
        Return Regex.Matches(page, "name=""(grd\$\w+\$\w+)""").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToList()
    End Function

    <Fact>
    Public Sub Departments_AddedUnderAParent_PickedFromARoot_AndOnlyEmptyOnesDeleted()
        Dim b = m_app.Admin()
        Dim top = Dept("Top", "0")
        Dim mid = Dept("Mid", top)
        ' The grid opened at Mid must carry Mid's id in hidDeptId and offer addDept.
        Dim grid = b.Get("sys/sysShowGrd.aspx?t=dept&rootDeptId=" & mid & "&rootDeptName=Mid")
        Assert.Contains("onclick=""addDept()""", grid)
        Assert.Contains("id=""hidDeptId"" type=""hidden"" value=""" & mid & """", grid)
        ' Adds "New" under Mid through the department page. ReturnDeptsSet(true) in the answer is
        ' the sign that it was saved.
        Assert.Contains("ReturnDeptsSet(true)", b.PostBack("sys/sysDept.aspx?superDeptId=" & mid & "&superDeptName=Mid", New Dictionary(Of String, String) From {
            {"txtNo", "N" & m_tag}, {"txtName", "New" & m_tag}, {"hidSuperId", mid}, {"btnOk", "确定"}}))
        Dim added = CStr(m_app.Store("SELECT id FROM es_dept WHERE name = @p0 AND superId = @p1", "New" & m_tag, mid))

        ' A root below the top: the pickers start their trees under the root's parent.
        Dim picker = b.Get("sys/sysSelectDepts.aspx?rootDeptId=" & mid)
        Assert.Contains("Mid" & m_tag, picker)
        Assert.Contains("New" & m_tag, picker)
        Assert.DoesNotContain("Top" & m_tag, picker)
        Assert.Contains("New" & m_tag, b.Get("sys/sysSelectUsers.aspx?rootDeptId=" & mid))

        ' Both the new department and Top are sent for deletion, but Top still has Mid under it.
        ' Only the new one is deleted and named in the message.
        Dim msg = b.PostBack("sys/sysShowGrd.aspx?t=dept", New Dictionary(Of String, String) From {
            {"hidSelIds", added & "," & top}, {"hidIsDel", "1"}, {"btnDelete", "删除"}})
        Assert.Contains("已删除部门：" & added & "。", msg)
        Assert.Equal(0L, m_app.Store("SELECT count(*) FROM es_dept WHERE id = @p0", added))
        Assert.Equal(1L, m_app.Store("SELECT count(*) FROM es_dept WHERE id = @p0", top))
    End Sub

    <Fact>
    Public Sub Departments_MovedUnderALaterOne_StayInTheTrees()
        Dim b = m_app.Admin()
        Dim moved = Dept("Moved", "0")
        Dept("Child", moved)
        Dim later = Dept("Later", "0")
        ' Moved was created before Later, so the move puts a department under one with a larger
        ' id. Its child must still appear in both trees.
        Assert.Contains("ReturnDeptsSet(true)", b.PostBack("sys/sysDept.aspx?dept=Moved" & m_tag, New Dictionary(Of String, String) From {
            {"txtNo", "Moved" & m_tag}, {"txtName", "Moved" & m_tag}, {"hidSuperId", later}, {"btnOk", "确定"}}))
        Assert.Contains("Child" & m_tag, b.Get("sys/sysDeptsSet.aspx"))
        Assert.Contains("Child" & m_tag, b.Get("sys/sysSelectDepts.aspx"))
    End Sub

    <Fact>
    Public Sub Departments_DeletedWhileOpenForEditing_AreNotMadeAgainOnOk()
        Dim b = m_app.Admin()
        Dim gone = Dept("Gone", "0")
        Dim url = "sys/sysDept.aspx?dept=Gone" & m_tag
        Dim page = b.Get(url)
        ' The row is deleted after the edit page was fetched, so OK posts for a department that no
        ' longer exists. It must neither report success nor create it again.
        m_app.Store("DELETE FROM es_dept WHERE id = @p0", gone)
        Assert.DoesNotContain("ReturnDeptsSet(true)", PostOn(b, url, page, New Dictionary(Of String, String) From {
            {"txtNo", "Gone" & m_tag}, {"txtName", "Gone" & m_tag}, {"btnOk", "确定"}}))
        Assert.Equal(0L, m_app.Store("SELECT count(*) FROM es_dept WHERE name = @p0", "Gone" & m_tag))
    End Sub

    <Fact>
    Public Sub Departments_UpperPickerOfSysDept_OffersTheCompany_SoASecondTopOneCanBeMade()
        Dim b = m_app.Admin()
        Dim page = b.Get("sys/sysDept.aspx?superDeptId=" & Dept("Up", "0") & "&superDeptName=Up")
        ' Follows the picker link written into the page and expects a node with value T0 in the
        ' tree it opens.
        Assert.Contains("value=""T0""", b.Get("sys/" & Regex.Match(page, "sysSelectDepts\.aspx\?[^']*").Value))
    End Sub

    <Fact>
    Public Sub DeptAndUserPickers_WithNoDepartmentButTheCompany_ShowAnEmptyTree()
        ' The departments of other tests are outer ones for a moment: the inner list holds the company only.
        m_app.Store("UPDATE es_dept SET isOuter = 2 WHERE isOuter = 0 AND id <> 0")
        Try
            Assert.DoesNotContain("tvTreeView_0", m_app.Admin().Get("sys/sysSelectDepts.aspx?noMulti=1"))
            Assert.Contains("Administrator", m_app.Admin().Get("sys/sysSelectUsers.aspx"))
        Finally
            m_app.Store("UPDATE es_dept SET isOuter = 0 WHERE isOuter = 2")
        End Try
    End Sub

    <Fact>
    Public Sub DeptAdmin_SavesTheTickedAdministrator()
        Dim b = m_app.Admin()
        Dim d = Dept("Adm", "0")
        Dim uid = User(New Browser(m_app), d)
        ' The role is created only if missing, because the shared database keeps it between tests.
        m_app.Store("INSERT INTO es_role (name) SELECT 'Dept Admin' WHERE NOT EXISTS (SELECT 1 FROM es_role WHERE name = 'Dept Admin')")
        m_app.Store("UPDATE es_user SET isDeptAdmin = 1 WHERE id = @p0; INSERT INTO es_userrole (userId, roleId) SELECT @p0, id FROM es_role WHERE name = 'Dept Admin'", uid)
        Dim url = "sys/sysDeptAdmin.aspx?deptId=" & d & "&deptName=Adm"
        Dim page = b.Get(url)
        ' Ticks the last box of the grid, then expects this user to be stored as the department's
        ' administrator.
        Dim box = Boxes(page).Last()
        Assert.Contains("AfterDeptAdmin", PostOn(b, url, page, New Dictionary(Of String, String) From {{box, "on"}, {"btnOk", "确定"}}))
        Assert.Equal(CLng(uid), m_app.Store("SELECT userId FROM es_deptadmin WHERE deptId = @p0", d))
    End Sub

    <Fact>
    Public Sub Users_ListedByDepartment_AndUnlocked()
        Dim b = m_app.Admin()
        Dim d = Dept("Usr", "0")
        Dim uid = User(New Browser(m_app), d)
        Dim login = CStr(m_app.Store("SELECT login FROM es_user WHERE id = @p0", uid))
        m_app.Store("UPDATE es_user SET locked = 1 WHERE id = @p0", uid)
        Assert.Contains("Usr" & m_tag, b.Get("sys/sysUsersSet.aspx"))
        Assert.Contains(login, b.Get("sys/sysSelectUsers.aspx?rootDeptId=" & d))
        Assert.Contains(login, b.Get("sys/frmSelectUserS.aspx?rootDeptId=" & d))
        Assert.Contains(login, b.Get("sys/frmSelectUserS.aspx"))
        Assert.Contains("Usr" & m_tag, b.Get("sys/selUser.aspx?Depts=" & d))
        Assert.Contains("Usr" & m_tag, b.Get("sys/ShowSelectDepts.aspx"))
        Dim url = "sys/sysShowGrd.aspx?t=user&rootDeptId=" & d
        Assert.Contains(login, b.Get(url))
        ' The department has this one user, so row 0 is theirs, and unlocking sets locked back to
        ' 0.
        Assert.Contains("用户已解锁。", b.PostBack(url, New Dictionary(Of String, String) From {{"hidCurruntRow", "0"}, {"btnUnLock", "解锁"}}))
        Assert.Equal(0L, m_app.Store("SELECT locked FROM es_user WHERE id = @p0", uid))
    End Sub

    <Fact>
    Public Sub Users_DeletingOneWhoseNameHoldsAnApostrophe_AsksWithTheNameWhole()
        Dim b = m_app.Admin()
        Dim d = Dept("Apo", "0")
        Dim uid = User(New Browser(m_app), d)
        m_app.Store("UPDATE es_user SET name = 'O''Neil' WHERE id = @p0", uid)
        ' 删除's first postback: the ticked "id|name", as selIds() gathers it; the answer asks for the confirmation.
        Dim answer = b.PostBack("sys/sysShowGrd.aspx?t=user&rootDeptId=" & d, New Dictionary(Of String, String) From {
            {"hidSelIds", uid & "|O'Neil"}, {"hidIsDel", ""}, {"btnDelete", "删除"}})
        Assert.Contains("setDel('" & uid & "','O\u0027Neil','')", answer)
    End Sub

    <Fact>
    Public Sub UserPicker_TicksOnlyTheUsersPickedBefore()
        Dim b = m_app.Admin()
        Dim d = Dept("Pick", "0")
        Dim uid = User(New Browser(m_app), d)
        Dim url = "sys/frmSelectUserS.aspx?rootDeptId=" & d & "&Ids="
        ' The list of earlier picks holds exactly this id, so the box is ticked.
        Assert.Contains("checked=""checked""", b.Get(url & uid))
        ' An id picked before that holds this user's id (as 12 holds 2) leaves the user unticked.
        Assert.DoesNotContain("checked=""checked""", b.Get(url & uid & "0"))
    End Sub

    <Fact>
    Public Sub RoleUsers_SavedWithOk()
        Dim b = m_app.Admin()
        Dim r = Role("Clerks")
        Dim u1 = User(New Browser(m_app), "0"), u2 = User(New Browser(m_app), "0")
        Assert.Contains("Clerks" & m_tag, b.Get("sys/ShowSelectRoles.aspx"))
        Dim url = "sys/sysRoleUser.aspx?roleId=" & r & "&roleName=Clerks"
        ' A refreshSelf postback with both ids in hidAclUsers lists the two users, giving two
        ' boxes.
        Dim page = PostOn(b, url, b.Get(url), New Dictionary(Of String, String) From {{"__EVENTTARGET", "refreshSelf"}, {"hidAclUsers", u1 & "," & u2}})
        Assert.Equal(2, Boxes(page).Count)
        ' Only the second box is ticked, so only u2 is saved to the role, which group_concat shows
        ' as a single id.
        Assert.Contains("AfterRoleUser", PostOn(b, url, page, New Dictionary(Of String, String) From {
            {Boxes(page)(1), "on"}, {"hidAclUsers", u1 & "," & u2}, {"btnOk", "确定"}}))
        Assert.Equal(u2, CStr(m_app.Store("SELECT group_concat(userId) FROM es_userrole WHERE roleId = @p0", r)))
    End Sub

    <Fact>
    Public Sub RoleUsers_ListedTicked_KeptByOk()
        Dim b = m_app.Admin()
        Dim r = Role("Kept")
        ' @p2 is used in both rows, so the two new users join role r in one statement.
        m_app.Store("INSERT INTO es_userrole (userId, roleId) VALUES (@p0, @p2), (@p1, @p2)", User(New Browser(m_app), "0"), User(New Browser(m_app), "0"), r)
        Dim url = "sys/sysRoleUser.aspx?roleId=" & r & "&roleName=Kept"
        Dim page = b.Get(url)
        ' The page's script ticks the members it lists, so OK unchanged posts them all.
        Dim f = Boxes(page).ToDictionary(Function(n) n, Function(n) "on")
        f("btnOk") = "确定"
        Assert.Contains("AfterRoleUser", PostOn(b, url, page, f))
        Assert.Equal(2L, m_app.Store("SELECT count(*) FROM es_userrole WHERE roleId = @p0", r))
    End Sub

    <Fact>
    Public Sub RolesSet_OpensEachRolesUsers()
        Dim r = Role("Listed")
        ' In the page's HTML the query separators are written &amp;.
        Assert.Contains("sysRoleUser.aspx?roleId=" & r & "&amp;roleName=Listed" & m_tag & "&amp;builtIn=0", m_app.Admin().Get("sys/sysRolesSet.aspx"))
    End Sub

    <Fact>
    Public Sub ShowTmpList_ListsTheFoldersTemplatesOnly()
        Dim cls = Add("INSERT INTO es_rtclass (name, fullName) VALUES (@p0, @p0)", "In" & m_tag)
        ' A is filed under the new folder and B under no folder. Only A may be listed for the
        ' folder's node, T followed by its id.
        m_app.Store("INSERT INTO es_rt (id, name, menuPath) VALUES (@p0, @p0, @p2), (@p1, @p1, '')", "A" & m_tag, "B" & m_tag, "In" & m_tag)
        Dim page = m_app.Admin().Get("sys/sysShowTmpList.aspx?n=T" & cls)
        Assert.Contains("A" & m_tag, page)
        Assert.DoesNotContain("B" & m_tag, page)
    End Sub

    <Fact>
    Public Sub SelectTmp_AFolderClicked_ListsItsTemplates()
        Dim b = m_app.Admin()
        m_app.Store("INSERT INTO es_rtclass (name, fullName) VALUES (@p0, @p0); INSERT INTO es_rt (id, name, menuPath) VALUES (@p1, @p1, @p0), (@p2, @p2, '')", "F" & m_tag, "A" & m_tag, "B" & m_tag)
        Dim page = b.Get("sys/frmSelectTmp.aspx")
        Assert.Equal(1, Regex.Matches(page, "id=""TbTmps""").Count)
        ' Takes the postback argument of the tree node whose text is the folder F plus the tag,
        ' and posts it as a tree click.
        Dim arg = Regex.Match(page, "__doPostBack\(&#39;tvTreeView&#39;,&#39;([^&]+)&#39;\)"">F" & m_tag & "<").Groups(1).Value
        page = PostOn(b, "sys/frmSelectTmp.aspx", page, New Dictionary(Of String, String) From {{"__EVENTTARGET", "tvTreeView"}, {"__EVENTARGUMENT", arg}})
        Assert.Contains("A" & m_tag, page)
        Assert.DoesNotContain("B" & m_tag, page)
    End Sub

    <Fact>
    Public Sub SelectTmp_TicksOnlyTheTemplatePickedBefore_NotOneWhoseNameIsPartOfItsName()
        Dim shortId = "S" & m_tag, longId = "L" & m_tag
        ' The long template's name starts with the short one's name, so matching by name alone
        ' could tick both.
        m_app.Store("INSERT INTO es_rt (id, name, menuPath) VALUES (@p0, @p2, ''), (@p1, @p2 || ' claim', '')", shortId, longId, "Trip" & m_tag)
        ' As AgentSet's pickTmps opens it for a row whose templates are the longer one.
        Dim page = m_app.Admin().Get("sys/frmSelectTmp.aspx?row=1&Ids=" & longId & "&Names=" & Uri.EscapeDataString("Trip" & m_tag & " claim"))
        ' Only the long template's row is ticked, and the short one's row stays unticked.
        Assert.Contains("type=""checkbox"" checked=""checked"" /></td><td style=""display:none;"">" & longId & "<", page)
        Assert.Contains("type=""checkbox"" /></td><td style=""display:none;"">" & shortId & "<", page)
    End Sub

    <Fact>
    Public Sub TemplateRights_SavedWithLinkSave_AndDesignersWithOk()
        Dim b = m_app.Admin()
        Dim rt = "T" & m_tag
        m_app.Store("INSERT INTO es_rtclass (name, fullName) VALUES (@p0, @p0); INSERT INTO es_rt (id, name, menuPath) VALUES (@p1, @p1, @p0)", "Cls" & m_tag, rt)
        Dim r = Role("Readers")
        Assert.Contains("Cls" & m_tag, b.Get("sys/sysTmpSet.aspx"))
        Assert.Contains(rt, b.Get("sys/frmSelectTmp.aspx"))

        Dim url = "sys/sysTmpAuth.aspx?rtId=" & rt & "&rtName=" & rt
        Assert.Contains("onclick=""saveAcl(); return false;""", b.Get(url))
        ' One rights row as linkSave posts it in hidData, fields split by "|", with the role id
        ' near the end.
        Dim row = "角色|Readers" & m_tag & "|0|||True|True|True|False|True|False|False|False|0|False|False|False||||" & r & "|False||||0"
        b.PostBack(url, New Dictionary(Of String, String) From {{"__EVENTTARGET", "linkSave"}, {"hidData", row}})
        ' The saved flags read back in the order c, u, d, r.
        Assert.Equal("1,1,0,1", CStr(m_app.Store("SELECT c || ',' || u || ',' || d || ',' || r FROM es_tmpacl WHERE rtId = @p0 AND roleId = @p1", rt, r)))
        Assert.Contains("Readers" & m_tag, b.Get(url))

        url = "sys/sysTmpDesigner.aspx?rtId=" & rt & "&rtName=" & rt
        Dim page = b.Get(url)
        ' Ticks the first four boxes of the designer grid. At least one designer right for user 1
        ' must be saved.
        Dim f = Boxes(page).Take(4).ToDictionary(Function(n) n, Function(n) "on")
        f("btnOk") = "确定"
        Assert.Contains("closeAcl", PostOn(b, url, page, f))
        Assert.Equal(1L, m_app.Store("SELECT count(*) FROM es_tmpdesigner WHERE rtId = @p0 AND userId = 1 AND dgn <> 0", rt))
    End Sub

    <Fact>
    Public Sub TmpSet_GivesItsFramesTheRoomOfThePage()
        Dim admin = m_app.Admin()
        ' Both pages must make their frames fill the height left by the page, checked by regular
        ' expression on the HTML.
        Assert.Matches("height:calc\(100vh[^>]*>[\s\S]*<iframe id=""frmGrd"" style=""flex:1", admin.Get("sys/sysTmpSet.aspx"))
        Assert.Matches("height:calc\(100vh[^>]*>[\s\S]*<iframe id=""frmAcl"" name=""frmAcl"" src=""about:blank"" style=""flex:1", admin.Get("sys/sysShowTmpList.aspx?n=T-1"))
    End Sub

    <Fact>
    Public Sub TemplateRights_OfARole_GiveItsUsersTheMenu()
        Dim rt = "M" & m_tag, r = Role("Fillers")
        m_app.Store("INSERT INTO es_rt (id, name, menuPath) VALUES (@p0, @p0, '')", rt)
        Dim u As New Browser(m_app)
        m_app.Store("INSERT INTO es_userrole (userId, roleId) VALUES (@p0, @p1)", User(u, "0"), r)
        ' Rights for the role only. The user gets the template in the menu through membership of
        ' that role.
        Dim row = "角色|Fillers" & m_tag & "|0||全部部门|False|False|False|False|True|False|False|False|0|False|False|False||||" & r & "|False||||0"
        m_app.Admin().PostBack("sys/sysTmpAuth.aspx?rtId=" & rt & "&rtName=" & rt, New Dictionary(Of String, String) From {{"__EVENTTARGET", "linkSave"}, {"hidData", row}})
        ' Each user fetches the frameset first. The menu page is then fetched with the frameset's
        ' address as the second argument.
        u.Get("main/frameset.aspx")
        Assert.Contains("rcFrame.aspx?repref=" & rt & "&amp;flag=TR""", u.Get("main/left_begin.aspx", m_app.BaseUrl & "main/frameset.aspx"))
    End Sub

    <Fact>
    Public Sub Template_InAFolderWithAnApostrophe_IsInTheMenus()
        Dim rt = "A" & m_tag
        ' The doubled apostrophe stores the folder name with a single quote. Both menu pages must
        ' still list the template.
        m_app.Store("INSERT INTO es_rt (id, name, menuPath) VALUES (@p0, @p0, 'Ann''s forms')", rt)
        Dim u As New Browser(m_app)
        m_app.Store("INSERT INTO es_tmpacl (rtId, authType, userId, r) VALUES (@p0, 1, @p1, 1)", rt, User(u, "0"))
        u.Get("main/frameset.aspx")
        Assert.Contains("rcFrame.aspx?repref=" & rt & "&amp;flag=TR", u.Get("main/left_begin.aspx", m_app.BaseUrl & "main/frameset.aspx"))
        Assert.Contains("rcFrame.aspx?repref=" & rt & "&amp;flag=TR", u.Get("main/left_begin1.aspx", m_app.BaseUrl & "main/frameset.aspx"))
    End Sub

    <Fact>
    Public Sub ExpenseTemplate_InItsFolder_InTheAdministratorsMenu()
        ' Runs the site's expense template script from its templates folder, then expects the
        ' Finance folder and the EXP entry for the administrator.
        m_app.Store(IO.File.ReadAllText(IO.Path.Combine(m_app.Root, "templates", "expense.sql")))
        Dim b = m_app.Admin()
        Assert.Contains(">Finance<", b.Get("sys/sysTmpSet.aspx"))
        Assert.Contains("rcFrame.aspx?repref=EXP&amp;flag=TRWC", b.Get("main/left_begin.aspx", m_app.BaseUrl & "main/frameset.aspx"))
    End Sub

    <Fact>
    Public Sub OuterLinks_SavedWithTheirRoles_AndShownToThoseRolesOnly()
        Dim b = m_app.Admin()
        Dim r = Role("Linkers")
        Dim inRole As New Browser(m_app), other As New Browser(m_app)
        m_app.Store("INSERT INTO es_userrole (userId, roleId) VALUES (@p0, @p1)", User(inRole, "0"), r)
        User(other, "0")
        Dim name = "Link" & m_tag
        Dim url = "sys/DefinedUrl.aspx?sType=AddRs"
        Dim page = b.Get(url)
        Assert.Contains("setRtClass(this.value)", page)
        ' The grid's first row is ticked with parameter q=1. The link is given role r only and no
        ' departments.
        Dim f As New Dictionary(Of String, String) From {
            {"txtRtClass", "Links" & m_tag}, {"hidRtClass", "Links" & m_tag}, {"txtUrlName", name}, {"txtUrlPath", "example.com/" & m_tag}, {"cboIsView", "是"}, {"cboIsOpen", "否"},
            {"hidRoleIds", r}, {"hidRoles", r & "|Linkers"}, {"hidDepts", "|"}, {"grd$ctl01$ctl00", "on"}, {"grd$ctl01$ctl01", "q=1"}, {"btnSave", "保存"}}
        Assert.Contains("保存成功。", PostOn(b, url, page, f))
        ' The stored paras and classFullName are read together, so one assertion covers the
        ' parameters and the folder.
        Assert.Equal("q=1|1 Links" & m_tag, CStr(m_app.Store("SELECT paras || ' ' || classFullName FROM es_outerlink WHERE name = @p0", name)))
        Assert.Contains(name, b.Get("sys/DefinedUrlList.aspx"))

        For Each u In {inRole, other}
            u.Get("main/frameset.aspx")
        Next
        ' Only the member of role r sees the link's address in the menu, and the other user does
        ' not.
        Assert.Contains("example.com/" & m_tag, inRole.Get("main/left_begin.aspx", m_app.BaseUrl & "main/frameset.aspx"))
        Assert.DoesNotContain("example.com/" & m_tag, other.Get("main/left_begin.aspx", m_app.BaseUrl & "main/frameset.aspx"))
    End Sub

    <Fact>
    Public Sub OuterLink_DeletedWhileOpenForEditing_SaveShowsTheEnginesError()
        Dim b = m_app.Admin()
        Dim id = Add("INSERT INTO es_outerlink (name, url) VALUES (@p0, 'example.com')", "Gone" & m_tag)
        Dim url = "sys/DefinedUrl.aspx?sType=EditRs&sUrlID=" & id & "&sSendDgridCurPage=0&sSendDgridSortExp="
        Dim page = b.Get(url)
        m_app.Store("DELETE FROM es_outerlink WHERE id = @p0", id)
        ' A rights entry whose role id is empty, as SetSave takes it (role 0).
        Assert.Contains("No such link: " & id, PostOn(b, url, page, New Dictionary(Of String, String) From {
            {"txtUrlName", "Gone" & m_tag}, {"txtUrlPath", "example.com"}, {"cboIsView", "是"}, {"cboIsOpen", "否"},
            {"hidRoleIds", "0"}, {"hidRoles", "|Everyone"}, {"hidDepts", "|"}, {"btnSave", "保存"}}))
    End Sub

    <Fact>
    Public Sub NonAdministrator_IsRefusedTheOuterLinks()
        Dim u As New Browser(m_app)
        u.SignIn(u.NewAccount(), "p1")
        ' A signed-in user who is not an administrator gets an empty page from both the list and
        ' the add page.
        Assert.Equal("", u.Get("sys/DefinedUrlList.aspx"))
        Assert.Equal("", u.Get("sys/DefinedUrl.aspx?sType=AddRs"))
    End Sub
End Class
