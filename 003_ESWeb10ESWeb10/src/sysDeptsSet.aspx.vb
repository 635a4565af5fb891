' Shows the department hierarchy as a tree and points a grid frame at the top department.
' BuildTree loads the departments, with outer ones included when ESHome allows them, and BuildData
' records each one in a hashtable under a prefixed id. showTree then walks that table recursively
' from the children of the placeholder roots "T0" and "O0", handling inner departments first.
' InitData runs after BuildTree because it selects the first tree node and passes its id and name
' to the frame.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Class sysDeptsSet
    Inherits ESBasePage

    Private Enum Enum_grdCol
        col_checked = 0
        col_no
        col_name
        col_isorg
    End Enum

    ''' <summary>
    ''' One hashtable entry: the parent key, the child keys in insertion order, and the display
    ''' text.
    ''' </summary>
    Public Structure nodeValue
        Dim parent As String
        Dim children() As String
        Dim text As String
    End Structure
    Private m_oXml As New System.Xml.XmlDocument
    Private m_oMenuRoot As System.Xml.XmlElement


    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not IsPostBack Then
            If Not (mRm Is Nothing) Then Me.Page.DataBind()

            If Session("conn") Is Nothing Then
                Call errWindow.errDebug(Me, 3859, mRm.GetString("S00272"), True)
                Exit Sub
            End If

            Call BuildTree()
            Call InitData()
        End If
    End Sub

    Private Sub InitData()
        If tvTreeView.Nodes.Count > 0 Then
            tvTreeView.Nodes(0).Selected = True
            ' Node values carry a one-letter prefix; Mid from position 2 strips it, so "T5"
            ' becomes the id "5".
            Dim value As String = Mid(tvTreeView.Nodes(0).Value, 2)
            Dim text As String = tvTreeView.Nodes(0).Text
            frmGrd.Attributes.Add("src", "../sys/sysShowGrd.aspx?t=dept&rootDeptId=" & value & "&rootDeptName=" & Server.UrlEncode(text))
        Else
            ' No department yet: the grid of all, where the first one is added.
            frmGrd.Attributes.Add("src", "../sys/sysShowGrd.aspx?t=dept")
        End If
    End Sub

    Private Sub BuildTree()
        Dim oDepts As New ESSa10.ESDepts
        Dim oHash As New Hashtable
        Dim oHome As New ESSa10.ESHome
        Dim sKey As String

        Try
            Call oDepts.conn(thisConn.m_state)
            Call oHome.conn(thisConn.m_state)
            ' The two GetAll calls differ only in their first argument, which depends on whether
            ' outer departments are allowed.
            If oHome.AllowOuter Then
                If Not oDepts.GetAll(-1, "") Then
                    Call errWindow.errDebug(Me, oDepts.errNumber, oDepts.errDescription, True)
                    Exit Sub
                End If
            Else
                If Not oDepts.GetAll(False, "") Then
                    Call errWindow.errDebug(Me, oDepts.errNumber, oDepts.errDescription, True)
                    Exit Sub
                End If
            End If

            If oDepts.Count = 0 Then Exit Sub
            For i As Int32 = 1 To oDepts.Count
                With oDepts.Item(i)
                    ' The T or O prefix keeps inner and outer ids apart, so inner 3 and outer 3
                    ' become "T3" and "O3"; a department whose superId is 0 goes under "T0" or
                    ' "O0".
                    If (.IsOuter) Then
                        Call BuildData(oHash, "O" & .Id, "O" & .superId, .Name)
                    Else
                        Call BuildData(oHash, "T" & .Id, "T" & .superId, .Name)
                    End If
                End With
            Next

            'first process inner
            Dim oNode As nodeValue = oHash("T0")
            Dim sNode As String
            If Not (oNode.children Is Nothing) Then
                For Each sNode In oNode.children
                    Call showTree(tvTreeView.Nodes, oHash, sNode)
                Next
            End If

            'second process outer
            oNode = oHash("O0")
            If Not (oNode.children Is Nothing) Then
                For Each sKey In oNode.children
                    Call showTree(tvTreeView.Nodes, oHash, sKey)
                Next
            End If
        Catch ex As Exception
            ' Errors are rethrown with the full exception text rather than shown in the error
            ' window.
            Throw New Exception(ex.ToString)
        Finally
            oDepts = Nothing
            oHome = Nothing
        End Try
    End Sub

    Private Sub BuildData(ByRef oHash As Hashtable, ByVal sKey As String, ByVal sFKey As String, ByVal sText As String)
        Dim bKey As Boolean = True
        Dim bRoot As Boolean = True

        Dim oData As New nodeValue
        ' Any key not yet present gets an empty placeholder, so a parent can be referenced before
        ' its own row arrives and is filled in later.
        If Not (oHash.ContainsKey(sKey)) Then Call oHash.Add(sKey, oData) : bKey = False
        If Not (oHash.ContainsKey(sFKey)) Then Call oHash.Add(sFKey, oData) : bRoot = False

        ' If the key and its parent both existed already and the key already has a parent, it has
        ' been linked before and is skipped, so it is not added to a children list twice.
        If bKey AndAlso bRoot AndAlso Not (CType(oHash(sKey), nodeValue).parent Is Nothing) Then Exit Sub

        oData = oHash(sKey)
        oData.parent = sFKey
        oData.text = sText
        Dim oFData As nodeValue = oHash(sFKey)
        If (oFData.children Is Nothing) Then
            ReDim oFData.children(0)
        Else
            ReDim Preserve oFData.children(UBound(oFData.children) + 1)
        End If

        oFData.children(UBound(oFData.children)) = sKey
        ' nodeValue is a structure, so oData and oFData are copies; writing them back is what
        ' updates the table.
        oHash(sKey) = oData
        oHash(sFKey) = oFData
    End Sub

    Public Sub showTree(ByVal nodes As TreeNodeCollection, ByRef oNodes As Hashtable, ByVal oRootKey As String)
        ' Keys missing from the table are ignored; each present key adds one expanded node whose
        ' Value is the prefixed key, then recurses into its children.
        If Not (oNodes.ContainsKey(oRootKey)) Then Exit Sub
        Dim oNode As New TreeNodeEx
        Dim oData As nodeValue = oNodes(oRootKey)
        oNode.Expanded = True
        oNode.Text = oData.text
        oNode.Value = oRootKey
        oNode.ImageUrl = "../images/dept.jpg"
        Call nodes.Add(oNode)

        If oData.children Is Nothing Then Exit Sub
        Dim key As String
        For Each key In oData.children
            Call showTree(oNode.ChildNodes, oNodes, key)
        Next
    End Sub

End Class
