' Builds a tree of template classes from a flat list of id and parent-id pairs and points an
' embedded frame at the template list for the selected node. BuildTree loads the classes and calls
' BuildData to link each one into a hashtable of nodeValue entries keyed by "T" plus id. showTree
' then walks that table recursively from T0's children, hanging them under a fixed root node
' valued "T-1". InitData must run after BuildTree, because it reads the selection that the tree
' build sets.
Option Explicit On 

Imports System.Text

Imports ESSa10
Imports ESCore
Imports ESCommon

Imports System.Drawing
Imports System.Web.UI.WebControls

Public Class sysTmpSet
    Inherits ESBasePage

    ''' <summary>
    ''' Holds the link from one tree entry to its parent key and its child keys; text is the display
    ''' name.
    ''' </summary>
    Public Structure nodeValue
        Dim parent As String
        Dim children() As String
        Dim text As String
    End Structure

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '在此处放置初始化页面的用户代码
        If Not IsPostBack Then
            If Not mRm Is Nothing Then Page.DataBind()
            If Session("conn") Is Nothing Then
                errWindow.errDebug(Me, 3859, mRm.GetString("S00272"), True)
                Exit Sub
            End If
            BuildTree()
            InitData()
        End If
    End Sub
    Private Sub InitData()
        If Not tvTreeView.SelectedNode Is Nothing Then
            Dim id As String
            id = tvTreeView.SelectedNode.Value
            ' The selected node's key, for example T-1 for the root, is URL-encoded into the
            ' frame's query string.
            frmGrd.Attributes.Add("src", "../sys/sysShowTmpList.aspx?n=" & Server.UrlEncode(id))
        End If

    End Sub

    Private Sub BuildTree()
        Dim i As Integer
        Dim oClass As ESCore.ESTmpClass = New ESCore.ESTmpClassClass
        Dim oHash As Hashtable = New Hashtable
        Dim sData As String
        Try
            oClass.conn(thisConn.m_state)
            With oClass
                If Not .GetAll(0, False) Then
                    errWindow.errDebug(Me, oClass.errNumber, oClass.errDescription, True)
                    Exit Sub
                End If
                For i = 1 To .Count
                    With .Item(i)
                        ' Prefixing ids with T gives string keys, so a class with superId 0
                        ' becomes a child of T0.
                        BuildData(oHash, "T" & CStr(.Id), "T" & CStr(.superId), .Name)
                    End With
                Next

            End With

            Dim Node As System.Web.UI.WebControls.TreeNode
            Node = New TreeNodeEx
            Node.Text = mRm.GetString("S00107")
            ' T-1 is the key passed to the list page when the root is selected.
            Node.Value = "T-1"
            Node.ImageUrl = "../images/i03.gif"
            tvTreeView.Nodes.AddAt(0, Node)
            '递归
            Dim nv As New nodeValue
            ' If no class has parent 0, the lookup returns Nothing, which converts to an empty
            ' nodeValue and leaves the root without children.
            nv = CType(oHash("T0"), nodeValue)
            If Not nv.children Is Nothing Then
                For Each sData In nv.children
                    showTree(tvTreeView.Nodes(0).ChildNodes, oHash, sData)
                Next
            End If

            If tvTreeView.Nodes.Count > 0 Then
                ' Defaults the selection to the root, so InitData always has a node to load.
                If tvTreeView.SelectedNode Is Nothing Then
                    tvTreeView.Nodes(0).Selected = True
                End If
            End If

        Catch ex As System.Exception
            Throw New System.Exception(ex.ToString())
        Finally
            oClass = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' Placeholder entries are added for both keys. When both keys were already present and the key
    ''' already has its parent recorded, the call returns without recording the link.
    ''' </summary>
    Private Sub BuildData(ByRef oHash As Hashtable, ByVal sKey As String, ByVal sFKey As String, ByVal sText As String)
        Dim bHasKey As Boolean = True
        Dim bHasFKey As Boolean = True
        Dim nv As New nodeValue
        Dim nvF As nodeValue
        If Not oHash.ContainsKey(sKey) Then
            oHash.Add(sKey, nv)
            bHasKey = False
        End If
        If Not oHash.ContainsKey(sFKey) Then
            oHash.Add(sFKey, nv)
            bHasFKey = False
        End If
        ' A repeated key that already has a parent is skipped, so it is not appended to a children
        ' list twice.
        If bHasKey And bHasFKey AndAlso Not CType(oHash(sKey), nodeValue).parent Is Nothing Then Exit Sub
        '先把本对象保存起来
        nv = CType(oHash(sKey), nodeValue)
        nv.parent = sFKey
        nv.text = sText

        nvF = CType(oHash(sFKey), nodeValue)
        If nvF.children Is Nothing Then
            nvF.children = New String(0) {}
        Else
            ' The children array grows by one slot for each linked child.
            ReDim Preserve nvF.children(UBound(nvF.children) + 1)
        End If
        nvF.children(UBound(nvF.children)) = sKey

        oHash(sKey) = nv
        oHash(sFKey) = nvF
    End Sub

    Public Sub showTree(ByVal nodes As TreeNodeCollection, ByRef oNodes As Hashtable, ByVal oRootKey As String)
        Dim sroot As String, oNodeV As New nodeValue
        ' A key absent from the table is skipped without adding a node.
        If oNodes.ContainsKey(oRootKey) = False Then Exit Sub
        Dim oNode As New TreeNodeEx
        oNodeV = CType(oNodes(oRootKey), nodeValue)
        oNode.Expanded = True
        oNode.Text = oNodeV.text
        oNode.Value = oRootKey
        oNode.ImageUrl = "../images/i03.gif"
        ' This later assignment wins, so nodes start collapsed.
        oNode.Expanded = False
        If Me.ViewState("dept") <> "" Then
            ' Wrapping both the list and the name in commas matches whole names only: with dept
            ' "A,AB", the name "B" is not found in ",A,AB,".
            If InStr("," & Me.ViewState("dept") & ",", "," & oNodeV.text & ",") > 0 Then
                oNode.Checked = True
            End If
        End If

        ' Each node is added before its children are recursed into, so children appear in the
        ' order they were linked.
        nodes.Add(oNode)
        If oNodeV.children Is Nothing Then Exit Sub
        For Each sroot In oNodeV.children
            showTree(oNode.ChildNodes, oNodes, sroot)
        Next

    End Sub

End Class
