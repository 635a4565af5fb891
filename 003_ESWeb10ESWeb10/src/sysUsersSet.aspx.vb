' Shows the departments as an expanded tree and points an embedded frame at the user grid for the
' first top-level department. On the first request only, BuildTree fetches the departments,
' BuildData links them in a Hashtable keyed by "T" plus the id, and showTree walks that table from
' "T0". InitData then selects the first node.
Option Strict Off
Imports ESCore.ESCore
Imports ESCommon
Imports System.Web.UI.WebControls
Imports System.Web

Public Class sysUsersSet
    Inherits ESBasePage
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents tvTreeView As System.Web.UI.WebControls.TreeView
    Protected WithEvents frmGrd As System.Web.UI.HtmlControls.HtmlGenericControl

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If IsPostBack Then
            Exit Sub
        End If
        If Not mRm Is Nothing Then
            Me.Page.DataBind()
        End If
        ' Without a session connection the page reports the error and stops before BuildTree reads
        ' thisConn.
        If (Session("conn") Is Nothing) Then
            errWindow.errDebug(Me, CInt(&HF13S), mRm.GetString("S00272"), True)
            Exit Sub
        End If
        BuildTree()
        InitData()
    End Sub

    Private Sub InitData()
        Dim RootId As String
        Dim RootName As String
        If tvTreeView.Nodes.Count > 0 Then
            tvTreeView.Nodes(0).Selected = True
            ' Node values are "T" plus the department id, so Mid from position 2 strips the
            ' prefix: "T15" gives 15.
            RootId = Mid(tvTreeView.Nodes(0).Value, 2)
            RootName = tvTreeView.Nodes(0).Text
            frmGrd.Attributes.Add("src", "../sys/sysShowGrd.aspx?t=user&rootDeptId=" & RootId & "&rootDeptName=" & Server.UrlEncode(RootName))
        End If
    End Sub

    Private Sub BuildTree()
        Dim Depts As ESSa10.ESDepts = New ESSa10.ESDeptsClass
        Dim Dept As ESSa10.ESDept
        Dim i As Integer

        Dim oHash As Hashtable = New Hashtable

        Dim sCols() As String
        Dim sCol As String
        Dim oTemp As Object
        Dim oRoot As nodeValue

        Dim homeopt As ESSa10.ESHome = New ESSa10.ESHomeClass
        Try
            Depts.conn(thisConn.m_state)
            homeopt.conn(thisConn.m_state)
            ' GetAll gets -1 when AllowOuter is set and 0 otherwise. A failed call reports the
            ' error and leaves the tree empty, so InitData sets no frame source.
            If CType(homeopt, ESSa10._ESHome).AllowOuter Then
                If Not Depts.GetAll(-1, "") Then
                    errWindow.errDebug(Me, Depts.errNumber, Depts.errDescription, True)
                    Exit Sub
                End If
            Else
                If Not Depts.GetAll(0, "") Then
                    errWindow.errDebug(Me, Depts.errNumber, Depts.errDescription, True)
                    Exit Sub
                End If
            End If

            If Depts.Count() = 0 Then
                Exit Sub
            End If
            For i = 1 To Depts.Count()
                Dept = Depts.Item(i)
                BuildData(oHash, "T" & CType(Dept, ESSa10._ESDept).id, "T" & CType(Dept, ESSa10._ESDept).superId, CType(Dept, ESSa10._ESDept).Name)
                Dept = Nothing
            Next
            ' "T0" collects the departments whose superId is 0. If none has that parent, the
            ' lookup gives Nothing, which converts to an empty nodeValue, and no nodes are shown.
            oTemp = oHash.Item("T0")
            oRoot = oTemp
            sCols = oRoot.children
            If Not sCols Is Nothing Then
                For Each sCol In sCols
                    showTree(tvTreeView.Nodes, oHash, sCol)
                Next
            End If
            Exit Sub
        Catch ex As Exception
            ' Callers receive a plain Exception whose message is the full text of the original,
            ' not the original type.
            Throw New Exception(ex.ToString)
        Finally
            'Clean up now
            Depts = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Creates empty entries for the department and its parent if either is absent, then sets the
    ''' department's parent and text and appends its key to the parent's children. Example: if T5
    ''' under T3 arrives first, T3 becomes a placeholder with children {T5} and no parent; when T3
    ''' arrives later, it is filled in and keeps that child.
    ''' </summary>
    Private Sub BuildData(ByRef oHash As Hashtable, ByVal sKey As String, ByVal sFKey As String, ByVal sText As String)
        Dim o As Object
        Dim oFRoot As nodeValue
        Dim oRoot As nodeValue

        Dim bHasKey As Boolean = True
        Dim bHasFKey As Boolean = True
        If Not oHash.ContainsKey(sKey) Then
            oHash.Add(sKey, oRoot)
            bHasKey = False
        End If
        If Not oHash.ContainsKey(sFKey) Then
            oHash.Add(sFKey, oFRoot)
            bHasFKey = False
        End If
        ' A key that already has a parent is ignored, so a repeated department is not appended to
        ' its parent twice.
        If bHasKey And bHasFKey AndAlso Not CType(oHash.Item(sKey), nodeValue).parent Is Nothing Then
            Exit Sub
        End If

        o = oHash.Item(sKey)
        oRoot = CType(o, nodeValue)
        oRoot.parent = sFKey
        oRoot.text = sText
        o = oHash.Item(sFKey)
        oFRoot = CType(o, nodeValue)

        If oFRoot.children Is Nothing Then
            ReDim oFRoot.children(0)
        Else
            ReDim Preserve oFRoot.children(UBound(oFRoot.children) + 1)
        End If
        oFRoot.children(UBound(oFRoot.children)) = sKey
        ' nodeValue is a structure, so oRoot and oFRoot are copies; writing them back is what
        ' stores the changes.
        oHash.Item(sKey) = oRoot
        oHash.Item(sFKey) = oFRoot
    End Sub

    ''' <summary>
    ''' Adds the node for oRootKey, then recurses depth-first into its children. Keys missing from
    ''' the table are skipped.
    ''' </summary>
    Public Sub showTree(ByVal nodes As TreeNodeCollection, ByRef oNodes As Hashtable, ByVal oRootKey As String)
        Dim sCol As String
        If Not oNodes.ContainsKey(oRootKey) Then
            Exit Sub
        End If
        Dim tNode As New TreeNodeEx
        Dim o As Object
        Dim oRoot As nodeValue
        o = oNodes.Item(oRootKey)
        oRoot = CType(o, nodeValue)
        tNode.Expanded = True
        tNode.Text = oRoot.text
        tNode.Value = oRootKey
        tNode.ImageUrl = "../images/i03.gif"
        If ViewState("dept") <> "" Then
            ' Wrapping both the list and the name in commas matches whole names only: "A,B"
            ' becomes ",A,B,", which contains ",A," but not ",AB,".
            If InStr("," & ViewState("dept") & ",", "," & oRoot.text & ",") > 0 Then
                tNode.Checked = True
            End If
        End If
        nodes.Add(tNode)

        If Not oRoot.children Is Nothing Then
            For Each sCol In oRoot.children
                showTree(tNode.ChildNodes, oNodes, sCol)
            Next
        End If
    End Sub

    Public Structure nodeValue
        Public parent As String
        Public children() As String
        Public text As String
    End Structure
End Class
