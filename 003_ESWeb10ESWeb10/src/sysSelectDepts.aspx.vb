''' <summary>
''' A department picker that draws departments as a TreeView, with either checkboxes or single
''' selection. On the first request InitData reads the query string: dept is a comma list of ids to
''' preselect, and rootDeptId, noMulti, isAllowOuter and onlyOuter are the other parameters. A
''' department admin who is not a full admin always gets their own department as root. BuildTree
''' fetches the departments and has BuildData link them into a Hashtable of nodeValue entries keyed
''' "T" plus id. It then calls showTree recursively for each child of the top key, adding nodes and
''' writing the names of preselected departments into txtDept. Postbacks rebuild nothing.
''' </summary>
Public Class sysSelectDepts
    Inherits ESBasePage

    '2009-03-27
    '选择部门（使用单选树）
    '输入参数：
    'isAllowOuter 是否允许选择外部机构

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If (Session.Item("conn") Is Nothing) Then
            errWindow.errDebug(Me, 3859, mRm.GetString("S00272"), True)
            Exit Sub
        End If
        If Not (mRm Is Nothing) Then
            Page.DataBind()
        End If

        If Not IsPostBack Then
            InitData()
            BuildTree()
        Else

        End If
    End Sub

    '初始化页面的共享数据
    Private Sub InitData()
        '取得查询参数
        If Not (Request.QueryString.Item("dept") Is Nothing) Then
            Me.ViewState.Item("dept") = Server.UrlDecode(Request.QueryString.Item("dept"))
        Else
            Me.ViewState.Item("dept") = ""
        End If

        '记住原部门id
        hidDeptids.Value = Me.ViewState.Item("dept")
        If Not (Request.QueryString.Item("rootDeptId") Is Nothing) Then
            Me.ViewState.Item("rootDeptId") = Request.QueryString.Item("rootDeptId")
        Else
            Me.ViewState.Item("rootDeptId") = ""
        End If

        '是否可以多选
        If Not (Request.QueryString.Item("noMulti") Is Nothing) Then
            hidnoMulti.Value = Request.QueryString.Item("noMulti")
        Else
            hidnoMulti.Value = ""
        End If
        ' Single-select mode needs noMulti to be exactly "1"; any other value allows checkboxes.
        m_bNoMulti = (hidnoMulti.Value = "1")

        If Not (Request.QueryString.Item("isAllowOuter") Is Nothing) Then
            Me.ViewState.Item("isAllowOuter") = (Request.QueryString.Item("isAllowOuter") = "1")
        Else
            Me.ViewState.Item("isAllowOuter") = False
        End If

        If Not (Request.QueryString.Item("onlyOuter") Is Nothing) Then
            Me.ViewState.Item("onlyOuter") = (Request.QueryString.Item("onlyOuter") = "1")
        Else
            Me.ViewState.Item("onlyOuter") = False
        End If

        ' The forced root replaces any rootDeptId given in the query string.
        If (thisConn.m_login.isDeptAdmin) And Not (thisConn.m_login.isAdmin) Then
            Me.ViewState.Item("rootDeptId") = thisConn.m_login.chargeDeptId  '部门管理员只能查看自己部门
        End If
    End Sub

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '生成Tree
    Public Structure nodeValue
        ''' <summary>
        ''' Key of the parent node, for example "T3".
        ''' </summary>
        Dim parent As String
        ''' <summary>
        ''' Child keys kept in the order BuildData met them.
        ''' </summary>
        Dim children() As String
        Dim text As String
    End Structure

    Private Sub BuildTree()
        Dim oDepts As ESSa10.ESDepts = New ESSa10.ESDeptsClass
        Dim oNodes As New Hashtable
        Dim i As Integer
        Dim nodes() As String
        Try
            '取出所有部门
            oDepts.conn(thisConn.m_state)
            ' The flags choose the first GetAll argument: isAllowOuter with onlyOuter gives 1,
            ' isAllowOuter alone gives -1, and otherwise it is 0.
            If Me.ViewState.Item("isAllowOuter") Then
                If Me.ViewState.Item("onlyOuter") Then
                    If Not oDepts.GetAll(1, Me.ViewState.Item("rootDeptId")) Then
                        errWindow.errDebug(Me, oDepts.errNumber, oDepts.errDescription, True)
                        Exit Sub
                    End If
                Else
                    If Not oDepts.GetAll(-1, Me.ViewState.Item("rootDeptId")) Then
                        errWindow.errDebug(Me, oDepts.errNumber, oDepts.errDescription, True)
                        Exit Sub
                    End If
                End If
            Else
                If Not oDepts.GetAll(0, Me.ViewState.Item("rootDeptId")) Then
                    errWindow.errDebug(Me, oDepts.errNumber, oDepts.errDescription, True)
                    Exit Sub
                End If
            End If

            If oDepts.Count = 0 Then
                Exit Sub
            Else
                '处理数据放入hash表准备用于生成树
                Dim oDept As ESSa10.ESDept
                ' With no root department the tree hangs under "T0", so a department whose superId
                ' is 0 becomes a top node.
                Dim sTopKey As String = "T0"
                For i = 1 To oDepts.Count
                    oDept = oDepts.Item(i)
                    ' With a root department, the tree starts under the root's parent.
                    If CStr(oDept.Id) = CStr(Me.ViewState.Item("rootDeptId")) Then sTopKey = "T" & oDept.superId
                    BuildData(oNodes, "T" & oDept.Id, "T" & oDept.superId, oDept.Name)
                    oDept = Nothing
                Next
                ' If the top key has no children, nothing is drawn.
                Dim rootNode As nodeValue = oNodes.Item(sTopKey)
                nodes = rootNode.children
                If nodes Is Nothing Then Exit Sub
                Dim sNode As String
                '生成树
                For Each sNode In nodes
                    showTree(tvTreeView.Nodes, oNodes, sNode)
                Next
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        Finally
            oDepts = Nothing
        End Try
    End Sub

    Private Sub BuildData(ByRef oHash As Hashtable, ByVal sKey As String, ByVal sFKey As String, ByVal sText As String)
        Dim bIsKeyInHash As Boolean = True
        Dim bIsFKeyInHash As Boolean = True
        Dim oNodeVal As nodeValue
        ' Both entries start as an empty nodeValue and act as placeholders until their own
        ' department is read.
        Dim TKey As New DictionaryEntry(sKey, oNodeVal)
        Dim TFKey As New DictionaryEntry(sFKey, oNodeVal)
        '判断Node是否已在Hash表中
        If Not (oHash.ContainsKey(sKey)) Then
            oHash.Add(TKey.Key, TKey.Value)
            bIsKeyInHash = False
        End If
        If Not (oHash.ContainsKey(sFKey)) Then
            oHash.Add(TFKey.Key, TFKey.Value)
            bIsFKeyInHash = False
        End If
        oNodeVal = oHash.Item(sKey)
        ' A key can already exist only as a parent placeholder with no parent set. For example, T7
        ' under T3 read before T3 adds T3 with children only. When T3 later arrives it still gets
        ' linked, while a repeated department is skipped.
        If (bIsKeyInHash And bIsFKeyInHash) AndAlso Not (oNodeVal.parent Is Nothing) Then Exit Sub

        '获得Node
        Dim nodeValueF As nodeValue
        Dim nodeValue As nodeValue
        nodeValue = oHash.Item(sKey)
        nodeValueF = oHash.Item(sFKey)
        With nodeValue
            .parent = sFKey
            .text = sText
        End With
        With nodeValueF
            If .children Is Nothing Then
                ReDim .children(0)
            Else
                ' The array grows by one per child; a second child turns children(0) into
                ' children(0 To 1).
                ReDim Preserve .children(UBound(.children) + 1)
            End If
            .children(UBound(.children)) = sKey
        End With
        ' nodeValue is a structure, so the copies read from the Hashtable must be stored back or
        ' the changes are lost.
        oHash.Item(sKey) = nodeValue
        oHash.Item(sFKey) = nodeValueF
    End Sub

    Public Sub showTree(ByVal nodes As System.Web.UI.WebControls.TreeNodeCollection, ByRef oNodes As Hashtable, ByVal oRootKey As String)
        Dim node As TreeNodeEx
        ' Keys with no entry are skipped along with their whole subtree.
        If Not (oNodes.ContainsKey(oRootKey)) Then
            Exit Sub
        End If
        node = New TreeNodeEx
        Dim oValue As nodeValue
        Dim key As String
        oValue = oNodes.Item(oRootKey)
        ' In single-select mode no checkbox is shown.
        If Not m_bNoMulti Then
            node.ShowCheckBox = True
        End If

        node.Expanded = True
        node.Text = oValue.text
        node.Value = oRootKey
        '选中已选部门
        If (Me.ViewState.Item("dept") <> "") Then

            ' The "T" is stripped and the id is matched whole inside the comma-wrapped list. For
            ' example, dept "3,12" and key "T12" give ",3,12," containing ",12,", while "T1" would
            ' not match.
            If InStr("," & Me.ViewState.Item("dept") & ",", "," & oRootKey.Replace("T", "") & ",") > 0 Then
                If m_bNoMulti Then
                    ' Single selection overwrites txtDept with this name.
                    node.Selected = True
                    txtDept.Value = node.Text
                Else
                    node.Checked = True
                    ' In multi-select mode the checked department's name is passed with txtDept's
                    ' text to PubWeb.f_appItemToList.
                    PubWeb.f_appItemToList(node.Text, txtDept.Value, ",", True)
                End If
            End If
        End If
        nodes.Add(node)


        If oValue.children Is Nothing Then Exit Sub
        For Each key In oValue.children
            ' Recursion goes one level per department depth, adding children under the node just
            ' created.
            showTree(node.ChildNodes, oNodes, key)

        Next '遍历所有子节点
    End Sub

    ''' <summary>
    ''' Stays True until InitData reads noMulti, and InitData only runs on the first request.
    ''' </summary>
    Private m_bNoMulti As Boolean = True
End Class
