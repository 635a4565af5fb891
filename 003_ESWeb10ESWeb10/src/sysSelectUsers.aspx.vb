Imports System.Drawing
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Text
Imports ESWeb10.ESWeb10.inc
Imports ESSa10
Imports ESWCom10
''' <summary>
''' Shows a user picker made of a department tree and a user grid whose checkboxes are preset from
''' id lists in the query string. On the first request, query values go into hidden fields and view
''' state. The tree is then built from a hashtable of nodeValue entries keyed "T" plus the
''' department id, and the grid is filled. On postbacks only the grid is refilled, limited to the
''' department in hidrootDeptId, and optionally to users who share a role with SameRolesUid.
''' PreRender then sets each row's checkbox from hidIds and hidbuiltInIds, and clicking the grid
''' calls the client function GetSelectUsers.
''' </summary>
Public Class sysSelectUsers
    Inherits ESBasePage

#Region "Web 窗体设计器生成的代码 "

    Private thisstyle As styleInfo
    Private keyStyle As esKeyNameForGet


#End Region

    ''' <summary>
    ''' Cell positions within a grid item. The col_checked cell holds the checkbox at Controls(1),
    ''' and the col_id cell's text is the user id that PreRender matches.
    ''' </summary>
    Private Enum Enum_tableCol
        col_checked
        col_id
        col_deptName
        col_name
        col_login
    End Enum

    ''' <summary>
    ''' One tree entry per department key, holding the parent key, the child keys in load order and
    ''' the display text. Being a Structure, a copy read from a Hashtable must be written back after
    ''' it is changed.
    ''' </summary>
    Structure nodeValue
        Dim parent As String
        Dim children() As String
        Dim text As String
    End Structure

#Region "page_Load"

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Without a connection in the session, an error is reported and nothing else on the page
        ' runs.
        If Session("conn") Is Nothing Then
            errWindow.errDebug(Me, 3859, mRm.GetString("S00272"), True)
            Exit Sub
        End If
        If Not (mRm Is Nothing) Then
            Page.DataBind()
        End If
        ' ViewState("b") marks the first request; showData builds hidInfo from the preselected ids
        ' only while it is True, so postbacks keep the hidInfo already on the page.
        If Not IsPostBack Then
            ViewState("b") = True
            InitData()
            BuildTree()
            showData()
        Else
            Me.ViewState("b") = False
            showData()
        End If
    End Sub

    Private Sub InitData()
        ' Each missing query value becomes an empty string, so later code compares with "" instead
        ' of testing for Nothing; Names, DNames and Logins are URL-decoded, while Ids and
        ' builtInIds are kept as comma-separated lists.
        If Not Request.QueryString("Ids") Is Nothing Then
            hidIds.Value = Request.QueryString("Ids")
        Else
            hidIds.Value = ""
        End If
        If Not Request.QueryString("Names") Is Nothing Then
            hidNames.Value = Server.UrlDecode(Request.QueryString("Names"))
        Else
            hidNames.Value = ""
        End If
        If Not Request.QueryString("DNames") Is Nothing Then
            hidDNames.Value = Server.UrlDecode(Request.QueryString("DNames"))
        Else
            hidDNames.Value = ""
        End If
        If Not Request.QueryString("Logins") Is Nothing Then
            hidLogin.Value = Server.UrlDecode(Request.QueryString("Logins"))
        Else
            hidLogin.Value = ""
        End If
        If Not Request.QueryString("builtInIds") Is Nothing Then
            hidbuiltInIds.Value = Request.QueryString("builtInIds")
        Else
            hidbuiltInIds.Value = ""
        End If
        If Not Request.QueryString("SameRolesUid") Is Nothing Then
            Me.ViewState("SameRolesUid") = Request.QueryString("SameRolesUid")
        Else
            Me.ViewState("SameRolesUid") = ""
        End If

        ' Both flags are True only for the exact value "1"; any other value, or none, gives False.
        If Not Request.QueryString("isShowChecked") Is Nothing Then
            Me.ViewState("isShowChecked") = (Request.QueryString("isShowChecked") = "1")
        Else
            Me.ViewState("isShowChecked") = False
        End If

        If Not Request.QueryString("isAllowOuter") Is Nothing Then
            Me.ViewState("isAllowOuter") = (Request.QueryString("isAllowOuter") = "1")
        Else
            Me.ViewState("isAllowOuter") = False
        End If

        If Not Request.QueryString("rootDeptId") Is Nothing Then
            hidrootDeptId.Value = Request.QueryString("rootDeptId")
            Me.ViewState("rootDeptId") = Request.QueryString("rootDeptId")
        Else
            hidrootDeptId.Value = ""
            Me.ViewState("rootDeptId") = ""
        End If

        ' A department administrator who is not a full administrator is limited to the charged
        ' department, which replaces any rootDeptId from the query string.
        If thisConn.m_login.isDeptAdmin And Not thisConn.m_login.isAdmin Then
            '某个部门管理员身份
            Me.ViewState("rootDeptId") = thisConn.m_login.chargeDeptId

            hidrootDeptId.Value = thisConn.m_login.chargeDeptId
        End If
    End Sub

#End Region

    Private Sub showData()
        Dim oUsers As ESSa10.ESUsers = New ESSa10.ESUsersClass
        Dim oRoles As ESSa10.ESRoles = New ESSa10.ESRolesClass
        Dim oAllUsers As ESSa10.ESUsers = New ESSa10.ESUsersClass
        Dim oRow As System.Data.DataRow
        Dim sUSId As String = ""
        Dim dtData As New DataTable
        Dim oFilter As CESType_FilterUser

        Dim iRoleCount, iUserCount As Integer
        Try
            Me.txtNames.Text = Me.hidNames.Value
            ' Builds sUSId as ",id,id,...," with commas at both ends so that each id can be
            ' matched as ",id,"; a user found in several roles is added more than once, which does
            ' not change the match.
            If Me.ViewState("SameRolesUid") <> "" Then
                '所有含有相同角色的人员
                oRoles.conn(thisConn.m_state)
                oRoles.GetAllofUser(CShort(Me.ViewState("SameRolesUid")), True)
                For iRoleCount = 1 To oRoles.Count
                    oUsers = New ESSa10.ESUsersClass
                    oUsers.conn(thisConn.m_state)
                    oUsers.GetAllInRole(oRoles.Item(iRoleCount).Id, "")
                    For iUserCount = 1 To oUsers.Count
                        sUSId = sUSId + "," + CStr(oUsers.Item(iUserCount).Id)
                    Next
                    oUsers = Nothing
                Next
                sUSId = sUSId + ","
            End If

            oAllUsers.conn(thisConn.m_state)
            ' A department administrator's posted department is kept only if it equals the charged
            ' one or exists as a tree node ("T" & id); otherwise it falls back to the charged
            ' department.
            If thisConn.m_login.isDeptAdmin And Not thisConn.m_login.isAdmin Then
                If Me.hidrootDeptId.Value <> CStr(Me.ViewState("rootDeptId")) AndAlso Not TreeHasNode(Me.tvTreeView.Nodes, "T" & Me.hidrootDeptId.Value) Then
                    Me.hidrootDeptId.Value = CStr(Me.ViewState("rootDeptId"))
                End If
            End If
            ' An empty hidrootDeptId leaves oFilter at its defaults, so GetAll is not limited to a
            ' department.
            If Me.hidrootDeptId.Value <> "" Then
                oFilter.withSubDept = -1
                oFilter.deptId = CInt(Me.hidrootDeptId.Value)
            End If
            oAllUsers.setFilter(oFilter)
            If Not oAllUsers.GetAll Then
                errWindow.errDebug(Me, oAllUsers.errNumber, oAllUsers.errDescription, True)
                Exit Sub
            End If
            ' The column order matches the row writes below: id, name, login, department name,
            ' department id; the middle three headers come from resource strings.
            With dtData
                .Columns.Add(New DataColumn("id", GetType(String)))
                .Columns.Add(New DataColumn(mRm.GetString("S00017"), GetType(String)))
                .Columns.Add(New DataColumn(mRm.GetString("S00630"), GetType(String)))
                .Columns.Add(New DataColumn(mRm.GetString("S00662"), GetType(String)))
                .Columns.Add(New DataColumn("deptID", GetType(String)))
            End With
            Dim str As String
            Dim sIds As String
            Dim sInfo As String = Me.hidInfo.Value
            sIds = Me.hidIds.Value
            For i As Integer = 1 To oAllUsers.Count
                With oAllUsers.Item(i)
                    ' Example: with SameRolesUid "7" and sUSId ",3,7,", user 3 is listed, user 7
                    ' is left out as the reference user, and user 9 is left out because it shares
                    ' no role.
                    If Me.ViewState("SameRolesUid") = "" Or (Me.ViewState("SameRolesUid") <> "" And InStr(sUSId, "," & .Id & ",") > 0 And Me.ViewState("SameRolesUid") <> .Id.ToString) Then
                        oRow = dtData.NewRow
                        oRow.Item(0) = .Id
                        oRow.Item(1) = .Name
                        oRow.Item(2) = .login
                        oRow.Item(3) = .deptName
                        oRow.Item(4) = .deptId
                        dtData.Rows.Add(oRow)

                        ' On the first request, each preselected user becomes an
                        ' "id|name|dept|login|deptId" entry in hidInfo, with entries joined by
                        ' commas; the ",id|" test skips ids already present, e.g. sInfo
                        ' "5|A|D|a|2" already holds user 5.
                        If Me.ViewState("b") = True Then
                            str = .Id & "|" & .Name & "|" & .deptName & "|" & .login & "|" & .deptId
                            If InStr("," & sIds & ",", "," & .Id & ",") > 0 Then
                                If sInfo = "" Then
                                    sInfo = str
                                Else
                                    If InStr("," & sInfo, "," & .Id & "|") = 0 Then sInfo = sInfo & "," & str
                                End If
                            End If
                        End If
                    End If
                End With
            Next

            Dim dv As DataView = New DataView(dtData)

            If Me.ViewState("b") = True Then hidInfo.Value = sInfo
            setGrd(dv)
        Catch ex As Exception
            ' Any failure is rethrown as a new Exception that carries the original only as text.
            Throw New Exception(ex.ToString)
        Finally
            oAllUsers = Nothing
            oUsers = Nothing
            oRoles = Nothing
        End Try
    End Sub

#Region "设置Grd"

    ''' <summary>
    ''' showData calls this once per request, so the ItemDataBound handler is attached once before
    ''' DataBind runs.
    ''' </summary>
    Private Sub setGrd(ByVal dv As DataView)
        With Me.grd
            .Width = Unit.Parse("98%")
            .CellPadding = 0
            .CellSpacing = 0
            .HeaderStyle.BackColor = Color.FromName("#c9d7e4")
            .HeaderStyle.Height = Unit.Parse("24px")
            .DataSource = dv
            AddHandler .ItemDataBound, AddressOf grid_itemDataBound
            .Attributes.Add("onclick", "GetSelectUsers()")
            .DataBind()
        End With
    End Sub

    Private Sub grid_itemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs)
        ' Hides the id cell and cell 5 in every item, header included; the values stay in the item
        ' cells (PreRender reads the id text) but are not displayed.
        e.Item.Cells(Enum_tableCol.col_id).Style.Add("display", "none")
        e.Item.Cells(5).Style.Add("display", "none")
    End Sub

#End Region

    ''' <summary>
    ''' Loads departments (first argument -1 when isAllowOuter is set, else 0), links them through
    ''' BuildData, and adds the children of the top key to the TreeView. The top key is "T0" unless
    ''' a loaded department equals rootDeptId; then it is that department's parent key. Example:
    ''' root 12 with superId 4 gives top key "T4", so department 12 and any loaded siblings appear
    ''' at the top level.
    ''' </summary>
    Private Sub BuildTree()
        Dim oRoots As New ESSa10.ESDeptsClass
        Dim oNodes As New Hashtable
        Dim sChildKey As String
        Dim oValue As nodeValue
        Dim i As Integer
        Dim oDept As ESSa10.ESDept

        Try
            oRoots.conn(thisConn.m_state)
            If Me.ViewState("isAllowOuter") Then
                If Not oRoots.GetAll(-1, Me.ViewState("rootDeptId")) Then
                    errWindow.errDebug(Me, oRoots.errNumber, oRoots.errDescription, True)
                    Exit Sub
                End If
            Else
                If Not oRoots.GetAll(0, Me.ViewState("rootDeptId")) Then
                    errWindow.errDebug(Me, oRoots.errNumber, oRoots.errDescription, True)
                    Exit Sub
                End If
            End If

            If oRoots.Count = 0 Then Exit Sub
            Dim sTopKey As String = "T0"
            For i = 1 To oRoots.Count
                oDept = oRoots.Item(i)
                ' With a root department, the tree starts under the root's parent.
                If CStr(oDept.Id) = CStr(Me.ViewState("rootDeptId")) Then sTopKey = "T" & oDept.superId
                BuildData(oNodes, "T" & oDept.Id, "T" & oDept.superId, oDept.Name)
                oDept = Nothing
            Next

            oValue = oNodes.Item(sTopKey)
            ' If the top key has no children, no tree nodes are added.
            If oValue.children Is Nothing Then Exit Sub
            For Each sChildKey In oValue.children
                showTree(Me.tvTreeView.Nodes, oNodes, sChildKey)
            Next
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        Finally
            oRoots = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Registers sKey as a child of sFKey and creates empty entries for either key the first time
    ''' it is seen, so a child may arrive before its parent. If both keys already existed and sKey
    ''' already has a parent, it returns without appending, so a repeated department is not listed
    ''' twice. Example: "T5" under "T2" gives T2.children = {"T5"} and T5.parent = "T2".
    ''' </summary>
    Private Sub BuildData(ByRef oHash As Hashtable, ByVal sKey As String, ByVal sFKey As String, ByVal sText As String)
        Dim breturnKey As Boolean = True
        Dim breturnFKey As Boolean = True
        Dim oValue As nodeValue
        Dim oFValue As nodeValue

        If Not oHash.ContainsKey(sKey) Then
            oHash.Add(sKey, oValue)
            breturnKey = False
        End If

        If Not oHash.ContainsKey(sFKey) Then
            oHash.Add(sFKey, oValue)
            breturnFKey = False
        End If

        If (breturnKey And breturnFKey) AndAlso CType(oHash.Item(sKey), nodeValue).parent IsNot Nothing Then Exit Sub

        ' Changes are made on structure copies, and only the write-back at the end stores them in
        ' the hashtable.
        oValue = oHash.Item(sKey)
        oValue.parent = sFKey
        oValue.text = sText

        oFValue = oHash.Item(sFKey)

        ' The array grows by one per child, which keeps the children in the order the departments
        ' were loaded.
        If oFValue.children Is Nothing Then
            ReDim oFValue.children(0)
        Else
            ReDim Preserve oFValue.children(UBound(oFValue.children) + 1)
        End If

        oFValue.children(UBound(oFValue.children)) = sKey
        oHash.Item(sKey) = oValue
        oHash.Item(sFKey) = oFValue

    End Sub

    ''' <summary>
    ''' Adds the node for oRootKey under nodes, then recurses depth first through its children. The
    ''' node value is the "T" key that TreeHasNode searches for. Every node is expanded, and the
    ''' node whose id (the key without "T") equals hidrootDeptId is selected.
    ''' </summary>
    Public Sub showTree(ByVal nodes As System.Web.UI.WebControls.TreeNodeCollection, ByRef oNodes As Hashtable, ByVal oRootKey As String)
        If Not oNodes.ContainsKey(oRootKey) Then Exit Sub

        Dim sChildKey As String

        Dim oNode As New TreeNodeEx
        Dim oValue As nodeValue = oNodes.Item(oRootKey)
        oNode.Expanded = True
        oNode.Text = oValue.text
        oNode.Value = oRootKey
        oNode.ImageUrl = "../images/dept.jpg"

        nodes.Add(oNode)
        If Not String.IsNullOrEmpty(Me.hidrootDeptId.Value) AndAlso Me.hidrootDeptId.Value = oRootKey.Substring(1) Then
            oNode.Selected = True
        End If
        If oValue.children Is Nothing Then Exit Sub

        For Each sChildKey In oValue.children
            showTree(oNode.ChildNodes, oNodes, sChildKey)
        Next
    End Sub


    ''' <summary>
    ''' Searches the whole tree depth first for a node with the given value, checking each node
    ''' before its descendants.
    ''' </summary>
    Private Function TreeHasNode(ByVal nodes As System.Web.UI.WebControls.TreeNodeCollection, ByVal sValue As String) As Boolean
        For Each oNode As System.Web.UI.WebControls.TreeNode In nodes
            If oNode.Value = sValue OrElse TreeHasNode(oNode.ChildNodes, sValue) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Runs after Load, so checkbox states are applied to the grid items bound by showData. Ids are
    ''' matched inside comma-wrapped lists, so id 1 does not match "11,12".
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        Dim i As Integer
        Dim bHasDone As Boolean
        Dim sChecked As String = Me.hidIds.Value
        For i = 0 To Me.grd.Items.Count - 1
            bHasDone = False
            With Me.grd.Items(i)
                ' Built-in ids are checked and disabled; bHasDone keeps the next step from
                ' changing Disabled on them.
                If Me.hidbuiltInIds.Value <> "" Then '这里要处理下已经选中了的数据
                    If InStr("," & Me.hidbuiltInIds.Value & ",", "," & .Cells(Enum_tableCol.col_id).Text & ",") > 0 Then
                        DirectCast(.Cells(Enum_tableCol.col_checked).Controls(1), System.Web.UI.HtmlControls.HtmlInputCheckBox).Checked = True
                        DirectCast(.Cells(Enum_tableCol.col_checked).Controls(1), System.Web.UI.HtmlControls.HtmlInputCheckBox).Disabled = True
                        bHasDone = True
                    Else
                        DirectCast(.Cells(Enum_tableCol.col_checked).Controls(1), System.Web.UI.HtmlControls.HtmlInputCheckBox).Checked = False
                    End If
                End If
                ' Rows whose id is in hidIds end up checked, and those not built in stay enabled
                ' only when isShowChecked was "1"; every other row ends up unchecked.
                If InStr("," & sChecked & ",", "," & .Cells(Enum_tableCol.col_id).Text & ",") > 0 Then
                    DirectCast(.Cells(Enum_tableCol.col_checked).Controls(1), System.Web.UI.HtmlControls.HtmlInputCheckBox).Checked = True
                    If Not bHasDone Then DirectCast(.Cells(Enum_tableCol.col_checked).Controls(1), System.Web.UI.HtmlControls.HtmlInputCheckBox).Disabled = Not CBool(Me.ViewState("isShowChecked"))
                Else
                    DirectCast(.Cells(Enum_tableCol.col_checked).Controls(1), System.Web.UI.HtmlControls.HtmlInputCheckBox).Checked = False
                End If

            End With
        Next

    End Sub
End Class
