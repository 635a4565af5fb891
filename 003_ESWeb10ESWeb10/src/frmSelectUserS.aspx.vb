' Lets a user pick other users from a table listed under a department tree. On first load the page
' reads its selection state from the query string into ViewState and hidden fields, builds the
' department tree from ESDepts records, and then lists the users of the root department as
' checkbox rows. The hidden fields and the table's SetUsers() onclick hand the choice to client
' script. BuildData turns the flat department list into a Hashtable of nodeValue entries keyed by
' prefixed ids, and showTree walks that Hashtable recursively to fill the TreeView. None of these
' steps runs on postback.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports ESWeb10.inc.PageTools
Imports ESWeb10.ESWeb10.inc
Imports System.Web.UI.HtmlControls

Partial Public Class frmSelectUserS
    Inherits ESBasePage


    Private thisstyle As inc.styleInfo
    Private keyStyle As inc.esKeyNameForGet
    Private m_oXml As New System.Xml.XmlDocument
    Private m_oMenuRoot As System.Xml.XmlElement

    ''' <summary>
    ''' One tree node as stored in BuildData's Hashtable: parent holds the parent's prefixed key,
    ''' children the prefixed keys of its child nodes in insertion order, and text the department
    ''' name. Being a structure, every read from the Hashtable yields a copy.
    ''' </summary>
    Public Structure nodeValue
        Public parent As String
        Public children() As String
        Public text As String
    End Structure

    ''' <summary>
    ''' Cell order of every row built in showData; col_id holds the user id in a cell hidden with
    ''' display:none.
    ''' </summary>
    Private Enum Enum_tableCol
        col_checked = 0
        col_id = 1
        col_deptName = 2
        col_name = 3
        col_login = 4
    End Enum
#Region "一般事件"

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Without a connection in the session the page reports error 3859 and builds nothing.
        If Session("conn") Is Nothing Then
            errWindow.errDebug(Me, 3859, mRm.GetString("S00272"), True)
            Return
        End If

        If Not mRm Is Nothing Then
            Me.Page.DataBind()
        End If
        ' The tree and user table are built only on the first request, and InitData must run first
        ' because BuildTree and showData read the ViewState values it sets.
        If Not Page.IsPostBack Then
            InitData()
            BuildTree()
            showData()
            If ViewState("index") = "" Then
                Return
            End If
        End If
    End Sub

#End Region

#Region "初始化"

    ''' <summary>
    ''' Copies each query string option into ViewState and mirrors it in a hidden field or text box.
    ''' Absent options default to an empty string, except rootDeptId, which defaults to 0, and
    ''' isShowChecked, which defaults to False. Names, Depts, DNames and Logins are URL-decoded,
    ''' while Ids, index and rootDeptId are stored as received.
    ''' </summary>
    Private Sub InitData()
        If Not Request.QueryString("Ids") Is Nothing Then
            ViewState("userIds") = Request.QueryString("Ids")
        Else
            ViewState("userIds") = ""
        End If

        If Not Request.QueryString("Names") Is Nothing Then
            ViewState("userNames") = Server.UrlDecode(Request.QueryString("Names"))
        Else
            ViewState("userNames") = ""
        End If

        If Not Request.QueryString("Depts") Is Nothing Then
            ViewState("depts") = Server.UrlDecode(Request.QueryString("Depts"))
        Else
            ViewState("depts") = ""
        End If

        If Not Request.QueryString("DNames") Is Nothing Then
            ViewState("DNames") = Server.UrlDecode(Request.QueryString("DNames"))
        Else
            ViewState("DNames") = ""
        End If

        If Not Request.QueryString("index") Is Nothing Then
            ViewState("index") = Request.QueryString("index")
        Else
            ViewState("index") = ""
        End If

        If Not Request.QueryString("rootDeptId") Is Nothing Then
            ViewState("rootDeptId") = Request.QueryString("rootDeptId")
        Else
            ViewState("rootDeptId") = 0
        End If

        If Not Request.QueryString("Logins") Is Nothing Then
            ViewState("Logins") = Server.UrlDecode(Request.QueryString("Logins"))
        Else
            ViewState("Logins") = ""
        End If

        If Not Request.QueryString("isShowChecked") Is Nothing Then
            ' Only the exact text 1 turns the option on; any other value, such as true, leaves it
            ' False.
            ViewState("isShowChecked") = (Request.QueryString("isShowChecked") = "1")
        Else
            ViewState("isShowChecked") = False
        End If

        Me.txtNames.Text = ViewState("userNames")
        hidIds.Value = ViewState("userIds")
        hidDNames.Value = ViewState("DNames")
        hidDepts.Value = ViewState("depts")
        hidrootDeptId.Value = ViewState("rootDeptId")
        hidLogin.Value = ViewState("Logins")
        ' The hidden field gets 1 or 0 rather than True or False.
        hidisShowChecked.Value = IIf(ViewState("isShowChecked"), 1, 0)
    End Sub

#End Region

#Region "用户列表"

    ''' <summary>
    ''' Lists the users of the root department, with sub-departments included through withSubDept
    ''' -1. It builds one header row plus one row per user and adds the table to divUsers. The
    ''' current user is left out, and when the query returns no users no table is added at all.
    ''' </summary>
    Private Sub showData()
        Dim i_row As Integer
        Dim i_cell As Integer
        Dim oFilter As ESSa10.CESType_FilterUser
        Dim oElems As ESSa10.ESUsers

        Dim tbTable As HtmlControls.HtmlTable
        Dim tbRow As HtmlControls.HtmlTableRow
        Dim tbCell As HtmlControls.HtmlTableCell
        Dim cb As HtmlControls.HtmlInputCheckBox

        oElems = New ESSa10.ESUsers
        Try
            oElems.conn(thisConn.m_state)

            oFilter.withSubDept = -1
            ' A rootDeptId of 0 selects the department numbered _root; any other value filters by
            ' department id.
            If ViewState("rootDeptId") = 0 Then
                oFilter.deptNo = "_root"
            Else
                oFilter.deptId = ViewState("rootDeptId")
            End If
            oElems.setFilter(oFilter)
            Try
                oElems.GetAll()
            Catch ex As Exception
                ' A failing query is reported through errWindow, and the method stops without
                ' building a table.
                errWindow.errDebug(Me, oElems.errNumber, oElems.errDescription, True)
                oElems = Nothing
                Return
            End Try
            If oElems.Count = 0 Then
                Return
            End If
            tbTable = New HtmlControls.HtmlTable
            tbTable.ID = "TbUsers"
            tbTable.CellPadding = 0
            tbTable.CellSpacing = 0
            ' Clicking anywhere in the table calls the client-side SetUsers function.
            tbTable.Attributes.Add("onclick", "SetUsers()")
            tbTable.Attributes.Add("style", "  width:100%;border-collapse:collapse;")
            tbTable.Attributes.Add("border", "1")

            tbRow = New HtmlControls.HtmlTableRow
            For i_cell = 0 To 4
                tbCell = New HtmlControls.HtmlTableCell
                tbRow.Cells.Add(tbCell)
            Next


            ' Header texts come from the resource manager, and the id header cell is hidden like
            ' the id cells below it.
            tbRow.Cells(Enum_tableCol.col_checked).InnerHtml = mRm.GetString("S00426")
            tbRow.Cells(Enum_tableCol.col_id).Style.Add("display", "none")
            tbRow.Cells(Enum_tableCol.col_deptName).InnerHtml = mRm.GetString("S00662")
            tbRow.Cells(Enum_tableCol.col_name).InnerHtml = mRm.GetString("S00017")
            tbRow.Cells(Enum_tableCol.col_login).InnerHtml = mRm.GetString("S00630")

            tbRow.Attributes.Add("style", "background-color:#c9d7e4;height:24px;")
            tbTable.Rows.Add(tbRow)
            ' ESUsers items are indexed from 1 to Count.
            For i_row = 1 To oElems.Count
                If oElems.Item(i_row).Id <> thisConn.m_state.userId Then
                    tbRow = New HtmlControls.HtmlTableRow
                    For i_cell = 0 To 4
                        tbCell = New HtmlControls.HtmlTableCell
                        tbRow.Cells.Add(tbCell)
                    Next

                    cb = New HtmlControls.HtmlInputCheckBox

                    tbRow.Cells(Enum_tableCol.col_checked).Controls.Add(cb)

                    tbRow.Cells(Enum_tableCol.col_checked).Width = "40px"

                    tbRow.Cells(Enum_tableCol.col_id).InnerText = oElems.Item(i_row).Id
                    tbRow.Cells(Enum_tableCol.col_id).Style.Add("display", "none")

                    tbRow.Cells(Enum_tableCol.col_deptName).InnerText = oElems.Item(i_row).deptName
                    tbRow.Cells(Enum_tableCol.col_deptName).Width = "400px"

                    tbRow.Cells(Enum_tableCol.col_name).InnerText = oElems.Item(i_row).Name
                    tbRow.Cells(Enum_tableCol.col_name).Width = "400px"

                    tbRow.Cells(Enum_tableCol.col_login).InnerText = oElems.Item(i_row).login
                    tbRow.Cells(Enum_tableCol.col_login).Width = "400px"

                    ' A user starts checked when their id is a whole item of the comma-separated Ids
                    ' text. The checkbox is locked unless the caller passed isShowChecked=1.
                    If InStr("," & ViewState("userIds") & ",", "," & oElems.Item(i_row).Id & ",") > 0 Then
                        ' For Ids 3,15 the search text is ,3,15, so user 15 matches ,15, while
                        ' user 5 does not match ,5, even though the digit 5 appears in 15.
                        CType(tbRow.Cells(Enum_tableCol.col_checked).Controls(0), HtmlInputCheckBox).Checked = True
                        CType(tbRow.Cells(Enum_tableCol.col_checked).Controls(0), HtmlInputCheckBox).Disabled = Not ViewState("isShowChecked")
                    End If

                    tbTable.Rows.Add(tbRow)
                End If
            Next
            divUsers.Controls.Add(tbTable)

        Catch ex As Exception
            ' Any other failure is rethrown as a plain Exception whose message is the full text of
            ' the original, so callers no longer see the original exception type.
            Throw New Exception(ex.ToString)
        Finally
            oElems = Nothing
        End Try

    End Sub

#End Region

#Region "用户单位"
    ''' <summary>
    ''' Loads the departments, including outer ones when ESHome.AllowOuter is set (GetAll with -1
    ''' instead of 0), and links them through BuildData. Inner departments get the key T plus id and
    ''' outer ones O plus id, so the two kinds never share a node, and those whose superId is 0 hang
    ''' under T0 or O0. Trees under T0 are added to tvTreeView before those under O0.
    ''' </summary>
    Private Sub BuildTree()
        Dim i As Integer
        Dim vKey, fKey As String
        Dim oNodesHash As New Hashtable
        Dim oElem As ESSa10.ESDept
        Dim oElems As ESSa10.ESDepts
        Dim oHome As New ESSa10.ESHome

        oElems = New ESSa10.ESDepts
        Dim rootNode As nodeValue
        Try
            oElems.conn(thisConn.m_state)
            oHome.conn(thisConn.m_state)

            If oHome.AllowOuter Then
                If Not oElems.GetAll(-1, "") Then
                    errWindow.errDebug(Me, oElems.errNumber, oElems.errDescription, True)
                    Return
                End If
            Else
                If Not oElems.GetAll(0, "") Then
                    errWindow.errDebug(Me, oElems.errNumber, oElems.errDescription, True)
                    Return
                End If
            End If

            If oElems.Count = 0 Then
                Return
            End If
            For i = 1 To oElems.Count
                oElem = oElems.Item(i)
                If oElem.IsOuter Then
                    BuildData(oNodesHash, "O" & oElem.Id, "O" & oElem.superId, oElem.Name)
                Else
                    BuildData(oNodesHash, "T" & oElem.Id, "T" & oElem.superId, oElem.Name)
                End If
                oElem = Nothing
            Next
            ' A missing T0 entry reads back as Nothing, which becomes an empty nodeValue whose
            ' children are Nothing, so the loop is skipped.
            rootNode = oNodesHash("T0")
            If Not rootNode.children Is Nothing Then
                For Each vKey In rootNode.children
                    showTree(tvTreeView.Nodes, oNodesHash, vKey)
                Next
            End If

            rootNode = oNodesHash("O0")
            If Not rootNode.children Is Nothing Then
                For Each fKey In rootNode.children
                    showTree(tvTreeView.Nodes, oNodesHash, fKey)
                Next
            End If

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        Finally
            oElems = Nothing
            oHome = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Records sKey as a child of sFKey, creating an empty placeholder entry for either key when it
    ''' is absent, so a child may arrive before its parent. For example, if department 7 under 3
    ''' comes first, T3 is created empty with children T7. When department 3 under 0 follows, T3
    ''' gets its text and parent T0, and T3 is appended to the children of T0.
    ''' </summary>
    Private Sub BuildData(ByRef oHash As Hashtable, _
                        ByVal sKey As String, _
                        ByVal sFKey As String, _
                        ByVal sText As String)
        Dim bNewKey, bNewFKey As Boolean
        Dim keyNode, rootNode As nodeValue

        bNewKey = True
        bNewFKey = True

        ' A key added here gets its flag set to False, so a flag stays True only for a key that
        ' was already present. The node is linked to its parent only when at least one of the two
        ' keys is new or the node has no parent yet.
        If Not oHash.ContainsKey(sKey) Then
            oHash.Add(sKey, keyNode)
            bNewKey = False
        End If
        If Not oHash.ContainsKey(sFKey) Then
            oHash.Add(sFKey, keyNode)
            bNewFKey = False
        End If

        ' When both keys were already known and the node already has a parent, the record was
        ' linked before, so it is not appended to the parent a second time.
        If bNewKey And bNewFKey And CType(oHash(sKey), nodeValue).parent IsNot Nothing Then
            Exit Sub
        End If

        keyNode = oHash(sKey)
        keyNode.parent = sFKey
        keyNode.text = sText

        rootNode = oHash(sFKey)

        If rootNode.children Is Nothing Then
            ReDim rootNode.children(0)
        Else
            ReDim Preserve rootNode.children(UBound(rootNode.children) + 1)
        End If

        rootNode.children(UBound(rootNode.children)) = sKey

        ' Because nodeValue is a structure, keyNode and rootNode are copies of the stored entries.
        ' These two writes store the changes back; without them the Hashtable would keep the old
        ' values.
        oHash(sKey) = keyNode
        oHash(sFKey) = rootNode
    End Sub

    ''' <summary>
    ''' Adds the node for oRootKey to nodes, then recurses into its children depth-first, so each
    ''' subtree follows the child order BuildData recorded. A key absent from the Hashtable adds
    ''' nothing.
    ''' </summary>
    Public Sub showTree(ByVal nodes As TreeNodeCollection, _
                    ByRef oNodes As Hashtable, _
                    ByVal oRootKey As String)
        Dim rootNode As nodeValue

        If Not oNodes.ContainsKey(oRootKey) Then
            Exit Sub
        End If

        Dim vKey As String
        Dim oNode As New TreeNodeEx
        rootNode = oNodes(oRootKey)

        oNode.Expanded = True
        oNode.Text = rootNode.text
        ' The node value keeps the T or O prefix rather than the bare department id.
        oNode.Value = oRootKey
        If ViewState("depts") <> "" Then
            ' Depts only gates this test; the ids compared are those in rootDeptId. Every T is
            ' removed from the key before the whole-item comparison, so T12 matches rootDeptId 12,
            ' while an O key keeps its prefix.
            If InStr("," & ViewState("rootDeptId") & ",", "," & oRootKey.Replace("T", "") & ",") > 0 Then
                oNode.Selected = True
            End If
        End If

        ' The node is added before its children so that the recursive calls attach them to its
        ' ChildNodes.
        nodes.Add(oNode)
        If rootNode.children Is Nothing Then Exit Sub

        For Each vKey In rootNode.children
            showTree(oNode.ChildNodes, oNodes, vKey)
        Next

    End Sub

#End Region


End Class
