' Lets the user pick users by browsing departments or roles shown as checkbox trees. The first
' load copies query parameters into ViewState, fills the mode and department dropdowns, and builds
' the department tree. It also sends the preselected user names and ids to the client function
' showUsersToList. SelDept records parent/child links in a Hashtable of nodeValue keyed "T_"+id
' through buildTree, then showTree renders them depth-first. Changing cboDR rebuilds the selected
' list from hidden fields and switches between the department tree and a flat role list.
Imports System
Imports System.Collections
Imports System.Data
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Public Class selUser1
    Inherits ESBasePage

    ''' <summary>
    ''' A Structure is a value type, so buildTree must write modified copies back into the
    ''' Hashtable.
    ''' </summary>
    Public Structure nodeValue
        Dim parent As String
        Dim children() As String
        Dim text As String
    End Structure

#Region "Web 窗体设计器生成的代码"
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sScript As String
        If Session("conn") Is Nothing Then
            errWindow.errDebug(Me, CStr(3859), mRm.GetString("S00272"), True)
            Exit Sub
        End If
        If Not mRm Is Nothing Then
            Me.Page.DataBind()
        End If
        If Not IsPostBack Then
            InitData()
            SelDept()
            ' Both values are JavaScript-encoded because they are placed inside single-quoted
            ' script string literals.
            sScript = "showUsersToList('" & _
                  HttpUtility.JavaScriptStringEncode(CStr(ViewState("userNames"))) & "','" & _
                  HttpUtility.JavaScriptStringEncode(CStr(ViewState("userIds"))) & "');"
            errWindow.innerScript(Me, sScript, "JavaScript", "showMsgClientScript", True, 1)
        Else
            ' Put user code to initialize the page here
            If Session("conn") Is Nothing Then
                errWindow.errDebug(Me, CStr(3859), mRm.GetString("S00272"), True)
                Exit Sub
            End If
        End If
    End Sub

#End Region

    Private Sub InitData()
        Dim i As Integer
        ' Postbacks rebuild the trees from these ViewState values, not from the query string.
        ViewState("ExceptCom") = Request.QueryString("ExceptCom")
        ViewState("Roles") = Request.QueryString("Roles")
        ViewState("Depts") = Request.QueryString("Depts")
        ViewState("rtId") = Request.QueryString("rtId")
        ViewState("userIds") = Request.QueryString("userIds")
        ViewState("userNames") = Server.UrlDecode(Request.QueryString("userNames"))
        hidDepts.Value = ViewState("Depts")
        hidRoles.Value = ViewState("Roles")

        '初始化数据授权方式
        With cboDR
            ' Item order matters: index 0 means departments and index 1 means roles in
            ' cboDR_SelectedIndexChanged.
            .Items.Add(New ListItem(mRm.GetString("S00604"), "Dept"))
            .Items.Add(New ListItem(mRm.GetString("S00605"), "Role"))
        End With

        With cboDept
            .Items.Add(New ListItem(mRm.GetString("S00606"), "all"))
        End With
    End Sub

    Private Sub SelDept()
        Dim sRootKey As String
        Dim oRootValue As nodeValue = Nothing
        Dim i As Integer
        Dim oDepts As ESSa10.ESDepts
        Dim oDept As ESSa10.ESDept
        Dim sChild As String
        Dim vChildren() As String
        '用对子(Key,Value)填充Hash哈希表
        Dim newnodes As New Hashtable

        oDepts = New ESSa10.ESDeptsClass
        Try
            oDepts.conn(thisConn.m_state)

            oDepts.GetAllInDepts(ViewState("Depts"), Nothing)
            tvTreeView.Nodes.Clear()
            If oDepts.Count = 0 Then Exit Sub

            For i = 1 To oDepts.Count
                oDept = CType(oDepts.Item(i), ESSa10.ESDept)
                ' The root is the parent of the first department. Example: depts 10 (super 1) and
                ' 11 (super 10) give T_1 with children [T_10] and T_10 with children [T_11]. Only
                ' descendants of T_1 are drawn.
                If i = 1 Then
                    '取第一个节点的父节点作为树的根节点
                    sRootKey = "T_" & oDept.superId
                End If
                buildTree(newnodes, "T_" & oDept.Id, "T_" & oDept.superId, oDept.Name)
                oDept = Nothing
            Next

            Dim node As nodeValue

            ' The root's own text is not shown; only its children become top-level nodes.
            node = newnodes(sRootKey)
            vChildren = node.children
            tvTreeView.Nodes.Clear()

            '此方法要控制好顺序
            For Each sChild In vChildren
                '深度优先方式查找根节点的子孙节点
                showTree(tvTreeView.Nodes, newnodes, sChild)
            Next

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        Finally
            oDepts = Nothing
        End Try

    End Sub


    Private Sub buildTree(ByRef oHash As Hashtable, ByVal sKey As String, ByVal sFKey As String, ByVal sText As String)
        Dim oFather As nodeValue
        Dim oChild As nodeValue
        Dim bHas As Boolean = True
        Dim bHasFather As Boolean = True
        ' A missing parent gets an empty placeholder, so its children can be recorded before its
        ' own row arrives; that later call fills in text and parent and keeps the children.
        If Not (oHash.ContainsKey(sKey)) Then
            oHash.Add(sKey, New nodeValue)
            bHas = False
        End If
        If Not (oHash.ContainsKey(sFKey)) Then
            oHash.Add(sFKey, New nodeValue)
            bHasFather = False
        End If
        ' When both keys are already present and the department already has its parent, the call
        ' returns without recording the link again.
        If bHas And bHasFather AndAlso CType(oHash(sKey), nodeValue).parent IsNot Nothing Then
            Exit Sub
        End If

        '初始化节点
        oChild = CType(oHash(sKey), nodeValue)
        oChild.parent = sFKey
        oChild.text = sText

        '初始化父节点
        oFather = CType(oHash(sFKey), nodeValue)
        If oFather.children Is Nothing Then
            ' The children array grows by one per link, so siblings keep the order the departments
            ' were returned in.
            ReDim oFather.children(0)
        Else
            ReDim Preserve oFather.children(UBound(oFather.children) + 1)
        End If
        oFather.children(UBound(oFather.children)) = sKey
        ' Both copies are stored back; otherwise the changes to the value-type copies would be
        ' lost.
        oHash(sKey) = oChild
        oHash(sFKey) = oFather
    End Sub

    Public Sub showTree(ByVal nodes As TreeNodeCollection, ByRef oNodes As Hashtable, ByVal oRootKey As String)
        ' Keys not in the table, such as a child never recorded, are silently skipped.
        If Not oNodes.ContainsKey(oRootKey) Then
            Exit Sub
        Else
            Dim sChildKey As String
            Dim oNode As New TreeNodeEx
            Dim oValue As nodeValue = CType(oNodes(oRootKey), nodeValue)

            oNode.Text = oValue.text
            oNode.Value = oRootKey
            oNode.ShowCheckBox = True
            oNode.Expanded = True
            nodes.Add(oNode)
            ' Target is used here only as a "leaf"/"nonLeaf" marker for whether the node has
            ' children.
            If oValue.children Is Nothing Then
                oNode.Target = "leaf"
                Exit Sub
            Else
                oNode.Target = "nonLeaf"
            End If
            For Each sChildKey In oValue.children
                showTree(oNode.ChildNodes, oNodes, sChildKey)
            Next
        End If
    End Sub

#Region "角色"
    Private Sub SelRole()
        Dim i As Integer
        Dim oNodes As New Hashtable
        Dim oRoles As New ESSa10.ESRoles
        Try
            Dim oNode As TreeNodeEx

            ' The department dropdown is filled before the roles are loaded.
            BuildCboDept()

            oRoles.conn(thisConn.m_state)

            oRoles.GetAllInRoles(ViewState("Roles"), Nothing, True)

            tvTreeView.Nodes.Clear()
            If oRoles.Count = 0 Then Exit Sub

            Dim oRole As ESSa10.ESRole


            For i = 1 To oRoles.Count
                oRole = oRoles.Item(i)
                oNode = New TreeNodeEx
                ' Role values use the same "T_" prefix as department keys.
                oNode.Value = "T_" & oRole.Id
                oNode.Text = oRole.Name
                oNode.ShowCheckBox = 1
                oNode.Expanded = True
                tvTreeView.Nodes.Add(oNode)
                oRole = Nothing
            Next
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        Finally
            oRoles = Nothing
        End Try
    End Sub
#End Region

    Private Sub BuildCboDept()
        Dim i As Integer

        Dim oDepts As ESSa10.ESDepts
        Dim oDept As ESSa10.ESDept

        oDepts = New ESSa10.ESDeptsClass
        Try
            oDepts.conn(thisConn.m_state)

            oDepts.GetAllInDepts(ViewState("Depts"), Nothing)
            If oDepts.Count = 0 Then Exit Sub

            For i = 1 To oDepts.Count

                oDept = oDepts.Item(i)
                ' Departments are deduplicated by name, so a later department with the same name
                ' but a different id is dropped.
                If cboDept.Items.FindByText(oDept.Name) Is Nothing Then
                    cboDept.Items.Add(New ListItem(oDept.Name, oDept.Id))
                End If

                oDept = Nothing
            Next
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        Finally
            oDepts = Nothing
        End Try
    End Sub


    Private Sub cboDR_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboDR.SelectedIndexChanged
        Dim i As Integer
        Dim asIDs() As String
        Dim asNames() As String
        lstSelUsers.Items.Clear()

        ' The hidden name and id lists pair up by position, for example "A,B" with "1,2" gives
        ' items A/1 and B/2.
        If hidUsers.Value <> "" Then
            asNames = Trim(hidUsers.Value).Split(",")
            asIDs = Trim(hidIds.Value).Split(",")
            For i = 0 To asNames.Length - 1
                lstSelUsers.Items.Add(New ListItem(asNames(i), asIDs(i)))
            Next
        End If

        ' The dropdown is reset to the single "all" entry before SelRole refills it.
        cboDept.Items.Clear()
        cboDept.Items.Add(New ListItem(mRm.GetString("S00606"), "all"))

        ' Index 0 shows the department tree with the dropdown disabled, 1 shows roles with it
        ' enabled, and any other index only disables it.
        If cboDR.SelectedIndex = 0 Then
            cboDept.Enabled = False
            SelDept()
        ElseIf cboDR.SelectedIndex = 1 Then
            cboDept.Enabled = True
            SelRole()
        Else
            cboDept.Enabled = False
        End If
    End Sub

    Private Sub cboDept_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboDept.SelectedIndexChanged
        cboDept.Attributes.Add("onclick", "initTree")
    End Sub


End Class
