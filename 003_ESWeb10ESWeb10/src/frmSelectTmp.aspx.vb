' A template picker: a tree of template class folders next to a checkbox table of templates, with
' the ids already picked shown ticked. On the first request, query-string values seed the hidden
' row and ids fields and the names box. BuildTree then turns each class's comma-separated path
' into an XML hierarchy through addMenu and NewNode, and showTree mirrors that hierarchy into
' TreeView nodes. showData lists the templates for the chosen folder. On later postbacks, a folder
' click re-runs showData with the ids and names the page's fields hold at that moment.
Imports System.Web
Imports System.Web.UI

Imports ESWeb10.ESWeb10.inc

Imports ESCore
Imports System.Web.UI.WebControls

Public Class frmSelectTmp
    Inherits ESBasePage

    Private thisstyle As styleInfo
    Private keyStyle As esKeyNameForGet

    ''' <summary>
    ''' Scratch document that owns every element addMenu creates; m_oMenuRoot is its tree root,
    ''' built fresh on each BuildTree.
    ''' </summary>
    Private m_oXml As New System.Xml.XmlDocument
    Private m_oMenuRoot As System.Xml.XmlElement
    ''' <summary>
    ''' Set from tmpName before BuildTree runs, because both BuildTree and showTree read it to
    ''' decide which node starts selected.
    ''' </summary>
    Private m_sFolderSelected As String = ""
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim sRow As String
        Dim sTmpIds As String
        Dim sTmpNames As String

        ' Without a session connection nothing below can load data, so the page reports error 3859
        ' and stops.
        If (Session("conn") Is Nothing) Then
            errWindow.errDebug(Me, 3859, mRm.GetString("S00272"), True)
            Exit Sub
        End If
        If Not mRm Is Nothing Then Page.DataBind()

        ' The tree and the template table are built on the first request; a folder clicked shows its table
        ' (tvTreeView_SelectedNodeChanged).
        If Not IsPostBack Then

            If Not Request.QueryString("row") Is Nothing Then
                sRow = Request.QueryString("row")
            Else
                sRow = ""
            End If

            If Not Request.QueryString("Ids") Is Nothing Then
                sTmpIds = Request.QueryString("Ids")
            Else
                sTmpIds = ""
            End If

            If Not Request.QueryString("Names") Is Nothing Then
                ' Names and tmpName arrive URL-encoded and are decoded here; row and Ids are used
                ' as they arrive.
                sTmpNames = Server.UrlDecode(Request.QueryString("Names"))
            Else
                sTmpNames = ""
            End If

            If Not Request.QueryString("tmpName") Is Nothing Then
                m_sFolderSelected = Server.UrlDecode(Request.QueryString("tmpName"))
            Else
                m_sFolderSelected = ""

            End If

            ' These fields carry the caller's row and current picks across postbacks; showData
            ' reads them back when a folder is clicked.
            Me.hidRow.Value = sRow
            Me.hidIds.Value = sTmpIds
            Me.txtNames.Text = sTmpNames

            ' The tree is built before the table so m_sFolderSelected has already been applied to
            ' the node selection.
            Call BuildTree()
            showData(sTmpIds, sTmpNames, m_sFolderSelected)
        End If

    End Sub
    ''' <summary>A folder clicked (on a postback; the first request's selected root raises it too): its templates (all under the root), ticked as picked so far.</summary>
    Private Sub tvTreeView_SelectedNodeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvTreeView.SelectedNodeChanged
        ' The table is rebuilt only here and on the first request, so on a postback it appears
        ' only when a folder was clicked.
        If IsPostBack Then showData(hidIds.Value, txtNames.Text, tvTreeView.SelectedNode.Text)
    End Sub

    ''' <summary>
    ''' Builds the template table: a header row, then one row per template in folder sTmp (an empty
    ''' value or the root node text means all templates). The table goes into divTmps.
    ''' </summary>
    Private Sub showData(ByVal sTmpIds As String, ByVal sTmpNames As String, ByVal sTmp As String)
        Dim oTmps As ESTmps = New ESTmpsClass
        Dim oTmpFI As New CESType_FilterTmp
        oTmpFI.userId = thisConn.m_state.userId
        Dim sTmpName, sTmpClass, sTmpClassName As String
        Dim i, j As Integer
        Dim oHTMLInputCheckBox As HtmlControls.HtmlInputCheckBox

        Try
            With oTmps
                .conn(thisConn.m_state)
                .setFilter(oTmpFI)
                .GetAll()
            End With
            ' With no templates, no table is added at all, not even the header row.
            If oTmps.Count = 0 Then Exit Sub

            Dim Table As New HtmlControls.HtmlTable

            Table.ID = "TbTmps"
            Table.CellPadding = 0
            Table.CellSpacing = 0
            ' Every click in the table calls the client-side SetTmps.
            Table.Attributes.Add("onclick", "SetTmps()")

            Dim Row As HtmlControls.HtmlTableRow
            Dim Cell As HtmlControls.HtmlTableCell

            Row = New HtmlControls.HtmlTableRow

            For j = 0 To 3
                Cell = New HtmlControls.HtmlTableCell
                Row.Cells.Add(Cell)
            Next
            '创建标题
            Row.Cells(0).InnerHtml = mRm.GetString("S00426")
            ' Columns 1 and 2 hold the id and class name for client script and stay hidden; only
            ' the checkbox and template name show.
            Row.Cells(1).Style.Add("display", "none")
            Row.Cells(2).Style.Add("display", "none")
            Row.Cells(3).InnerHtml = mRm.GetString("S00589")

            Table.Rows.Add(Row)

            For i = 1 To oTmps.Count
                sTmpName = oTmps.Item(i).className
                sTmpClassName = oTmps.Item(i).rtName
                sTmpClass = oTmps.Item(i).ClassFullName

                ' Folder match is by whole comma-separated segment: for ClassFullName "A,B,C" and
                ' sTmp "B", ",A,B,C," contains ",B,", so the row is kept. sTmp "Bx" would not
                ' match, and "B" matches at any depth of the path.
                If (sTmp = "" Or sTmp = mRm.GetString("S00107")) Or (sTmp <> "" And InStr("," & oTmps.Item(i).ClassFullName & ",", "," & sTmp & ",") > 0) Then
                    Row = New HtmlControls.HtmlTableRow

                    For j = 0 To 3
                        Cell = New HtmlControls.HtmlTableCell
                        Row.Cells.Add(Cell)
                    Next

                    oHTMLInputCheckBox = New HtmlControls.HtmlInputCheckBox
                    Row.Cells(0).Controls.Add(oHTMLInputCheckBox)
                    Row.Cells(0).Width = "40px"

                    Row.Cells(1).InnerText = oTmps.Item(i).rtId
                    Row.Cells(1).Style.Add("display", "none")

                    Row.Cells(2).InnerText = oTmps.Item(i).className

                    Row.Cells(2).Style.Add("display", "none")
                    Row.Cells(3).InnerText = oTmps.Item(i).rtName
                    Row.Cells(3).Width = "400px"


                    ' A row starts ticked when its template id is one of the comma-separated Ids
                    ' passed in.
                    If InStr("," & sTmpIds & ",", "," & oTmps.Item(i).rtId & ",") > 0 Then
                        CType(Row.Cells(0).Controls(0), HtmlControls.HtmlInputCheckBox).Checked = True
                    End If
                    Table.Rows.Add(Row)

                End If
            Next

            divTmps.Controls.Add(Table)
        Catch ex As Exception
            ' The original exception is flattened to its text inside a new exception, so callers
            ' see only the generic type.
            Throw New Exception(ex.ToString)
        Finally
            oTmps = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Reads all template classes and builds the folder tree. If there are none, even the root node
    ''' is left out.
    ''' </summary>
    Private Sub BuildTree()
        Dim i As Integer
        Dim oTmpClasses As ESTmpClass = New ESTmpClassClass

        Try
            With oTmpClasses
                .conn(thisConn.m_state)
                .GetAll()
            End With

            If oTmpClasses.Count = 0 Then Exit Sub

            ' Each call rebuilds the XML hierarchy from scratch, so addMenu deduplication only
            ' applies within a single build.
            m_oMenuRoot = m_oXml.CreateElement("Templets")
            For i = 1 To oTmpClasses.Count()

                With oTmpClasses.Item(i)
                    Call addMenu(.Name, .FullName)
                End With


            Next

            'add root members
            Dim m_oTreeNode As New TreeNode
            m_oTreeNode.Text = mRm.GetString("S00107")
            m_oTreeNode.Expanded = True

            ' The root node starts selected only when no folder was passed in. Otherwise showTree
            ' selects the matching folder.
            If String.IsNullOrEmpty(m_sFolderSelected) Then
                m_oTreeNode.Selected = True
            End If

            ' The root is inserted at index 0 and the class folders hang beneath it.
            Me.tvTreeView.Nodes.AddAt(0, m_oTreeNode)

            'Add other members
            Call showTree(tvTreeView.Nodes(0).ChildNodes, m_oMenuRoot)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        Finally
            oTmpClasses = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Adds one class path to m_oMenuRoot. Path segments already present under the same parent are
    ''' reused, so classes sharing the prefix "A,B" share those two nodes.
    ''' </summary>
    Private Sub addMenu(ByVal sMenu As String, ByVal sFullDirectory As String)
        ' A nameless class gets the S00003 label as both its name and its one-segment path.
        If sMenu = "" Then
            sMenu = mRm.GetString("S00003")
            sFullDirectory = sMenu
        End If
        Dim oMenus
        Dim i As Integer
        Dim oElement As System.Xml.XmlElement
        ' With no path, the name becomes a direct child of the root without checking for an
        ' existing node of the same text.
        If sFullDirectory = "" Then
            oElement = NewNode(m_oMenuRoot, sMenu)
        Else
            Dim oParentElement As System.Xml.XmlElement
            Dim sMenuItem As String
            ' For "A,B", "A" is found or made under the root, then "B" under "A". In this branch
            ' the leaf comes from the path, not from sMenu.
            oMenus = sFullDirectory.Split(",")

            For i = 0 To UBound(oMenus)
                sMenuItem = oMenus(i)

                If i = 0 Then
                    ' XPathLiteral quotes the segment so that text containing quotes still forms a
                    ' valid XPath expression.
                    oElement = m_oMenuRoot.SelectSingleNode("Templete[@text=" & XPathLiteral(sMenuItem) & "]")
                    If oElement Is Nothing Then
                        oElement = NewNode(m_oMenuRoot, sMenuItem)
                    End If
                    oParentElement = oElement
                Else

                    oElement = oParentElement.SelectSingleNode("Templete[@text=" & XPathLiteral(sMenuItem) & "]")
                    If oElement Is Nothing Then
                        oElement = NewNode(oParentElement, sMenuItem)
                    End If
                    oParentElement = oElement
                End If
            Next

        End If

    End Sub
    ''' <summary>
    ''' Creates a "Templete" element, appends it under PNode and stores the folder label in its
    ''' "text" attribute, which addMenu's lookups search by.
    ''' </summary>
    Private Function NewNode(ByRef PNode As System.Xml.XmlElement, ByVal text As String) As System.Xml.XmlElement
        Dim oElement As System.Xml.XmlElement
        oElement = m_oXml.CreateElement("Templete")
        PNode.AppendChild(oElement)
        oElement.SetAttribute("text", text)
        Return oElement
    End Function
    ''' <summary>
    ''' Recursively copies each XML element into a TreeNode, depth-first, keeping the same parent
    ''' and child shape.
    ''' </summary>
    Public Sub showTree(ByVal nodes As TreeNodeCollection, ByVal oMenuRoot As System.Xml.XmlElement)
        If oMenuRoot.ChildNodes.Count = 0 Then Exit Sub

        For Each oElement1 As System.Xml.XmlElement In oMenuRoot.ChildNodes
            Dim oTreeNode As New TreeNode
            oTreeNode.Text = oElement1.GetAttribute("text")
            nodes.Add(oTreeNode)

            ' This is a case-sensitive whole-text comparison. A match is selected and its
            ' ancestors expanded so it is visible; every other node starts collapsed.
            If String.Compare(oTreeNode.Text, m_sFolderSelected) = 0 Then
                oTreeNode.Selected = True
                publicCls.ExpandNodeParantAll(oTreeNode)
            Else
                oTreeNode.Expanded = False

            End If

            If oElement1.ChildNodes.Count > 0 Then
                Call showTree(oTreeNode.ChildNodes, oElement1)
            End If
        Next
    End Sub
End Class
