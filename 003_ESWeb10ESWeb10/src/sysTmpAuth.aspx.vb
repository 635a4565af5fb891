' Builds a page for editing the access rights of the template named by the rtId query value, and
' for choosing among that template's tables and fields. On first load, InitData stores rtId and
' rtName in ViewState and hidden fields. InitInfo then fills the dropdowns and both tree views,
' and BuiltGrid renders the stored access list as an HTML table of 26 cells per row, most of them
' hidden. On save, linkSave_Click reads hidData line by line and parses each line with
' GetAciFromTable, which uses the same cell positions. It then stores the list with SetAcl and
' rebuilds the grid.
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Collections.Hashtable
Imports ESWeb10.ESWeb10.errWindow
Imports ESSa10

Partial Public Class sysTmpAuth
    Inherits ESBasePage

    'private enum declare
    Private Enum grd_col
        ''' <summary>
        ''' Cell positions of each grid row; BuiltTableHead, AddRowToTable and GetAciFromTable's
        ''' ps(n) indexes all follow this order, so moving a column means changing all three
        ''' together.
        ''' </summary>
        col_authTypeDesc    '0
        col_roleName        '1
        col_DeptScope       '2
        col_DeptIds         '3
        col_DeptNames       '4
        col_Fill            '5
        col_c               '6
        col_u               '7
        col_d               '8
        col_Read            '9
        col_prt             '10
        col_saveLocal       '11
        col_Export          '12
        col_readScope       '13
        col_partInProc      '14
        col_fillBySub       '15
        col_fillBySuper     '16
        col_fldsEditable    '17
        col_fldsHidden      '18
        col_authId          '19
        col_roleId          '20
        col_SelfUpd         '21
        col_byFlds          '22
        col_expSpec         '23
        col_expDesc         '24
        col_authType        '25
    End Enum

    ''' <summary>
    ''' Selects how addToRow renders a cell: plain text, encoded text followed by a "..." button, or
    ''' a checkbox.
    ''' </summary>
    Private Enum Fld_Type
        type_none
        type_input
        type_checkbox
    End Enum

    Private Sub Page_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Setup runs only on the first request; linkSave_Click calls BuiltGrid itself after a
        ' save.
        If Not IsPostBack Then

            'load res.
            If Not (mRm Is Nothing) Then
                ' Data binding runs only when the resource manager mRm is set.
                Page.DataBind()
            End If

            ' the conn must be already existed.
            If Session("conn") Is Nothing Then
                ' Without a session connection the page reports error 3859 and builds nothing.
                errDebug(Me, 3859, mRm.GetString("S00272"), True)
                Exit Sub
            End If

            ' InitData must run first, because BuiltTree (called from InitInfo) and BuiltGrid both
            ' read ViewState("rtId").
            InitData()
            InitInfo()
            BuiltGrid()

        End If

    End Sub

    Private Sub InitData()
        ' A missing query value becomes an empty string, so later CStr reads never get Nothing.
        If Not (Request.QueryString("rtId") Is Nothing) Then
            ViewState("rtId") = Request.QueryString("rtId")
        Else
            ViewState("rtId") = ""
        End If

        If Not (Request.QueryString("rtName") Is Nothing) Then
            ViewState("rtName") = Server.UrlDecode(Request.QueryString("rtName"))
        Else
            ViewState("rtName") = ""
        End If

        hidRtId.Value = CStr(ViewState("rtId"))
        hidRtName.Value = CStr(ViewState("rtName"))

    End Sub

    Private Sub InitInfo()
        ' Option values are fixed strings, separate from the localized display text.
        addListToSelect(selFld, "none", mRm.GetString("S00800")) 'no access
        addListToSelect(selFld, "new", mRm.GetString("S00709")) 'Add new record
        addListToSelect(selFld, "upd", mRm.GetString("S00216")) 'upd record
        addListToSelect(selFld, "del", mRm.GetString("S00087"))
        addListToSelect(selFld, "read", mRm.GetString("S00801")) 'read
        addListToSelect(selFld, "print", mRm.GetString("S00437"))
        addListToSelect(selFld, "savelocal", mRm.GetString("S00802"))
        addListToSelect(selFld, "import", mRm.GetString("S00803"))
        selFld.SelectedIndex = 0

        'dept scope
        addListToSelect(selReadScope, CStr(0), mRm.GetString("S00433"))
        ' Read-scope option values are the strings "0" to "4", in list order.
        addListToSelect(selReadScope, CStr(1), mRm.GetString("S00804"))
        addListToSelect(selReadScope, CStr(2), mRm.GetString("S00805"))
        addListToSelect(selReadScope, CStr(3), mRm.GetString("S00806"))
        addListToSelect(selReadScope, CStr(4), mRm.GetString("S00807"))
        selReadScope.SelectedIndex = 0

        addListToSelect(selhideScope, "none", mRm.GetString("S00061")) 'NO
        addListToSelect(selhideScope, "sel", mRm.GetString("S00808")) 'sel item.
        selhideScope.SelectedIndex = 0

        'display all tab items
        addListToSelect(selScope, "all", mRm.GetString("S00433"))
        addListToSelect(selScope, "sel", mRm.GetString("S00808"))
        selScope.SelectedIndex = 0
        'hide tab2 tab3
        tab2.Style.Add("display", "none")
        tab3.Style.Add("display", "none")

        Dim oHome As ESHome
        Dim bEnable As Boolean

        oHome = New ESHome

        oHome.conn(thisConn.m_state)
        bEnable = oHome.AllowOuter

        ' hidIsOuter is "1" or "0"; addToRow writes this value into each openDept call, so it must
        ' be set here before BuiltGrid runs.
        If bEnable Then
            hidIsOuter.Value = "1"
        Else
            hidIsOuter.Value = "0"
        End If

        oHome = Nothing

        ' BuiltTree also fills selFld1 to selFld4.
        BuiltTree()

    End Sub

    ''' <summary>
    ''' Items are appended in call order, so the first item added is the one that SelectedIndex = 0
    ''' picks.
    ''' </summary>
    Private Sub addListToSelect(ByVal name As HtmlSelect, ByVal value As String, ByVal text As String)

        Dim t_item As New ListItem

        With t_item
            .Value = value
            .Text = text
        End With

        name.Items.Add(t_item)

    End Sub

#Region "Aacl"
    ''' <summary>
    ''' Loads the access list for rtId, writes a header row, then one row per entry, and places the
    ''' table in divAcl.
    ''' </summary>
    Private Sub BuiltGrid()
        Dim tmp As ESCore.ESTmp = New ESCore.ESTmpClass_2
        Dim acl As ESCore.ESTmpAcl
        Dim aci As ESCore.ESTmpAci
        Dim table As New HtmlTable

        Try
            tmp.conn(thisConn.m_state)
            tmp.GetAcl(CStr(ViewState("rtId")))
            acl = tmp.Acl

            Dim i As Integer

            ' init Table
            Me.BuiltTableHead(table)

            ' An empty list produces a table with only the header row.
            If acl.Count > 0 Then

                ' The list is 1-based; passing i makes data row i equal to table.Rows(i), because
                ' the header is Rows(0).
                For i = 1 To acl.Count()
                    aci = acl.Item(i)
                    Me.AddRowToTable(acl.Item(i), table, i)
                    aci = Nothing
                Next i

            End If

            Me.divAcl.Controls.Add(table)

        Catch e As Exception
            ' Any failure is rethrown as a plain Exception whose message is the original's full
            ' ToString text.
            Throw New Exception(e.ToString)
        Finally
            tmp = Nothing
            acl = Nothing
            table = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Appends one cell to row; iRow is used only by type_input, to tell openDept which data row
    ''' the button belongs to.
    ''' </summary>
    Private Sub addToRow(ByRef row As HtmlTableRow, ByVal text As String, Optional ByVal type As Fld_Type = Fld_Type.type_none, Optional ByVal hidden As Boolean = False, Optional ByVal iRow As Integer = 1)
        Dim t_cell As New HtmlTableCell

        Try
            Select Case type
                Case Fld_Type.type_none
                    t_cell.InnerText = text
                Case Fld_Type.type_input
                    ' The text is HTML-encoded before the button markup is appended, so names
                    ' cannot break the markup.
                    t_cell.InnerHtml = Server.HtmlEncode(text) & "<input type='button' id='btn' style='width:30px' value='...' onclick='openDept(" & CStr(iRow) & "," & hidIsOuter.Value & ")'>"
                Case Fld_Type.type_checkbox
                    ' Boolean values arrive via CStr, which gives "True" or "False"; the lowercase
                    ' comparison turns "True" into a checked box.
                    t_cell.InnerHtml = "<input type='checkbox'  id='chk' " & IIf(text.ToLower = "true", "checked", "") & " >"
            End Select

            ' Hidden cells are still rendered, only styled display:none, so their values remain in
            ' the page.
            If hidden Then
                t_cell.Style.Add("display", "none")
            End If

            row.Cells.Add(t_cell)

        Catch ex As Exception
            ex.ToString()
        End Try

    End Sub

    ''' <summary>
    ''' Writes a header row with one cell per grd_col position; it hides the same positions that
    ''' AddRowToTable hides.
    ''' </summary>
    Private Sub BuiltTableHead(ByRef table As HtmlTable)

        With table
            .ID = "tbAcl"
            .Width = "100%"
            .CellPadding = 0
            .CellSpacing = 0
        End With

        Dim row As New HtmlTableRow

        row.Height = "24px"
        row.BgColor = "#c9d7e4"

        addToRow(row, mRm.GetString("S00809"))
        addToRow(row, mRm.GetString("S00664"))
        addToRow(row, "deptScope", , True)
        addToRow(row, "deptIds", , True)
        addToRow(row, mRm.GetString("S00810"))
        addToRow(row, mRm.GetString("S00811"), , True)
        addToRow(row, mRm.GetString("S00709"))
        addToRow(row, mRm.GetString("S00216"))
        addToRow(row, mRm.GetString("S00087"))
        addToRow(row, mRm.GetString("S00801")) 'read
        addToRow(row, mRm.GetString("S00437"))
        addToRow(row, mRm.GetString("S00802")) '"Save Local"
        addToRow(row, mRm.GetString("S00803"))
        addToRow(row, "readScope", , True)
        addToRow(row, "partInProc", , True)
        addToRow(row, "fillBySub", , True)
        addToRow(row, "fillBySuper", , True)
        addToRow(row, "fldsEditable", , True)
        addToRow(row, "fldsHidden", , True)
        addToRow(row, "authId", , True)
        addToRow(row, "roleId", , True)
        addToRow(row, "selfupd", , True)
        addToRow(row, "byFlds", , True)
        addToRow(row, "expSpec", , True)
        addToRow(row, "expDesc", , True)
        addToRow(row, "authType", , True)

        table.Rows.Add(row)
    End Sub

    ''' <summary>
    ''' Writes one data row per entry; iRow is the entry's 1-based position and is used in the
    ''' onclick handler and the dept button.
    ''' </summary>
    Private Sub AddRowToTable(ByVal aci As ESCore.ESTmpAci, ByRef table As HtmlTable, ByVal iRow As Integer)

        Dim row As New HtmlTableRow

        ' for my row select.
        row.Attributes.Add("onclick", "setCurruntRow(" + CStr(iRow) + ")")

        If iRow = 1 Then
            row.Style.Add("background-color", "#fff5d7")  'first row default background color.
        End If

        With aci
            'Role Name
            addToRow(row, IIf(.AuthType = 0, mRm.GetString("S00770"), mRm.GetString("S00771"))) 'user code or role name
            addToRow(row, IIf(.AuthType = 0, .roleName, .userName))
            addToRow(row, CStr(.DeptScope), , True)
            addToRow(row, .DeptIds, , True)
            ' An empty DeptNames shows the S00772 text instead, and only role entries get the
            ' "..." department button.
            addToRow(row, IIf(.DeptNames = "", mRm.GetString("S00772"), .DeptNames), IIf(.AuthType = 0, Fld_Type.type_input, Fld_Type.type_none), False, iRow) 'No

            ' Position 5 holds c Or u Or d, e.g. True, False, False gives "True"; GetAciFromTable
            ' does not read this position back.
            addToRow(row, CStr(.c Or .u Or .d), , True)

            addToRow(row, CStr(.c), Fld_Type.type_checkbox)
            addToRow(row, CStr(.u), Fld_Type.type_checkbox)
            addToRow(row, CStr(.d), Fld_Type.type_checkbox)
            addToRow(row, CStr(.r), Fld_Type.type_checkbox)
            addToRow(row, CStr(.prt), Fld_Type.type_checkbox)
            addToRow(row, CStr(.saveLocal), Fld_Type.type_checkbox)
            addToRow(row, CStr(.export), Fld_Type.type_checkbox)
            addToRow(row, CStr(.readScope), , True)
            addToRow(row, CStr(.partInProc), , True)
            addToRow(row, CStr(.fillBySub), , True)
            addToRow(row, CStr(.fillBySuper), , True)
            addToRow(row, CStr(.fldsEditable), , True)
            addToRow(row, CStr(.fldsHidden), , True)
            addToRow(row, CStr(.authId), , True)
            ' Position 20 holds RoleId for role entries and userId otherwise, matching the name in
            ' position 1.
            addToRow(row, CStr(IIf(.AuthType = 0, .RoleId, .userId)), , True)
            addToRow(row, CStr(.SelfUpd), , True)
            addToRow(row, CStr(.byFlds), , True)
            addToRow(row, CStr(.expSpec), , True)
            addToRow(row, CStr(.expDesc), , True)
            addToRow(row, CStr(.AuthType), , True)

        End With

        table.Rows.Add(row)

    End Sub


#End Region

#Region "Tmplbyfld"
    ''' <summary>
    ''' Tree entry kept in the hashtable under its key: the parent's key, the child keys in
    ''' insertion order, and the display text.
    ''' </summary>
    Public Structure nodeValue
        Dim parent As String
        Dim children() As String
        Dim text As String
    End Structure

    ''' <summary>
    ''' Keys are "All" for the root, "T" plus the table name for tables, and "F" plus the field id
    ''' for fields. For example, table Orders with field 7 named Qty gives
    ''' BuildData(...,"TOrders","All","Orders"), then BuildData(...,"F7","TOrders","Qty").
    ''' </summary>
    Private Sub BuiltTree()
        Dim tables As ESCore.ESxlTables = New ESCore.ESxlTablesClass
        Dim table As ESCore.ESxlTable
        Dim field As ESCore.ESxlField
        Dim oHash As New Hashtable

        Dim i, j As Integer
        Dim skey As String
        Dim t_node As Object

        Try
            tables.connect(thisConn.m_state)

            ' If loading fails, the error is reported and the trees and field lists stay empty.
            If tables.GetAll(CStr(ViewState("rtId"))) = False Then
                errDebug(Me, tables.errNumber, tables.errDescription, True)
                Exit Sub
            End If

            ' With no tables, no "All" entry is ever created, so leaving here also avoids reading
            ' it.
            If tables.Count = 0 Then
                Exit Sub
            End If

            For i = 1 To tables.Count

                table = tables.Item(i)
                skey = table.Name

                Call BuildData(oHash, "T" & skey, "All", table.Name)

                For j = 1 To table.Fields.Count

                    field = table.Fields.Item(j)
                    BuildData(oHash, "F" & field.Id, "T" & skey, field.Name)

                    ' Only VCHAR fields go into the four field selects; each option's value is the
                    ' field id and its text is "table.field".
                    If field.BaseType = ESCommon.CESEnum_BaseType.BaseType_VCHAR Then
                        addListToSelect(selFld1, CStr(field.Id), skey & "." & field.Name)
                        addListToSelect(selFld2, CStr(field.Id), skey & "." & field.Name)
                        addListToSelect(selFld3, CStr(field.Id), skey & "." & field.Name)
                        addListToSelect(selFld4, CStr(field.Id), skey & "." & field.Name)
                    End If

                    field = Nothing

                Next

                table = Nothing

            Next 'i

            t_node = oHash.Item("All")
            ' Whenever at least one table exists, "All" is present and has children, because every
            ' table key is linked under it.
            Dim oNode As nodeValue = IIf(t_node Is Nothing, New nodeValue, t_node)

            ' Both trees are built from the same hashtable, and each gets its own node objects.
            For Each skey In oNode.children
                Call showTree(tvTreeView.Nodes, oHash, skey)
                Call showTree(tv2.Nodes, oHash, skey)
            Next

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        Finally
            tables = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Adds sKey under sFKey, creating either entry if it is missing. When both already exist the
    ''' call returns without linking, so a repeated table name is not added twice. The first table's
    ''' call creates both "TOrders" and "All"; a later table finds "All" present but creates its own
    ''' key, so it is still linked.
    ''' </summary>
    Private Sub BuildData(ByRef oHash As Hashtable, ByVal sKey As String, ByVal sFKey As String, ByVal sText As String)
        Dim bC, bP As Boolean
        Dim oFNode, oCNode As nodeValue

        ' bC and bP stay True only when the child or parent entry already existed.
        bC = True : bP = True

        If Not oHash.ContainsKey(sKey) Then
            oHash.Add(sKey, New nodeValue)
            bC = False
        End If

        If Not oHash.ContainsKey(sFKey) Then
            oHash.Add(sFKey, New nodeValue)
            bP = False
        End If

        If bC And bP Then
            Exit Sub
        End If

        ' CType yields a copy of the structure, so changes apply to local copies until they are
        ' written back below.
        oCNode = CType(oHash.Item(sKey), nodeValue)

        With oCNode
            .parent = sFKey
            .text = sText
        End With

        oFNode = CType(oHash.Item(sFKey), nodeValue)

        'add son node
        With oFNode
            If (.children Is Nothing) Then
                ' The first child creates a one-element array; each later one grows it by one,
                ' keeping insertion order.
                ReDim .children(0)
            Else
                ReDim Preserve .children(UBound(.children) + 1)
            End If
            .children(UBound(.children)) = sKey
        End With

        ' nodeValue is a value type, so without these writes the hashtable would keep the old,
        ' unlinked entries.
        oHash.Item(sKey) = oCNode
        'add child node
        oHash.Item(sFKey) = oFNode

    End Sub

    ''' <summary>
    ''' Adds the node for oRootKey, then its children depth-first, in insertion order; an unknown
    ''' key adds nothing.
    ''' </summary>
    Sub showTree(ByVal nodes As TreeNodeCollection, ByRef oNodes As Hashtable, ByVal oRootKey As String)

        Dim tnode As New TreeNodeEx
        Dim oRoot As nodeValue
        Dim strNode As String

        If Not oNodes.ContainsKey(oRootKey) Then
            Exit Sub
        End If

        Dim t_value As Object = oNodes.Item(oRootKey)
        oRoot = IIf(t_value Is Nothing, New nodeValue, t_value)

        tnode.Expanded = False
        tnode.ShowCheckBox = True
        tnode.Checked = False

        tnode.Text = oRoot.text
        tnode.Value = oRootKey

        ' ViewState("dept") is a comma-separated list of texts. Wrapping both sides in commas
        ' means only whole entries match: ",A,BC," does not contain ",B,", so text "B" stays
        ' unchecked.
        If ViewState("dept") <> "" Then
            If InStr("," & ViewState("dept") & ",", "," & oRoot.text & ",") > 0 Then
                tnode.Checked = True
            End If
        End If

        nodes.Add(tnode)

        ' Field entries have no children, so recursion stops at them.
        If oRoot.children Is Nothing Then
            Exit Sub
        End If

        For Each strNode In oRoot.children
            Call showTree(tnode.ChildNodes, oNodes, strNode)
        Next

    End Sub
#End Region

    ''' <summary>
    ''' Saves the rights that the page's table holds: hidData has one line per row, each of the 26 "|" fields
    ''' that AddRowToTable writes; then shows the table as saved.
    ''' </summary>
    Private Sub linkSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles linkSave.Click
        Dim tmp As ESCore.ESTmp = New ESCore.ESTmpClass_2
        Dim aclNew As New ESCore.ESTmpAcl
        Try
            ' Splitting on both CR and LF with RemoveEmptyEntries drops the empty pieces left by
            ' CRLF breaks and by blank lines; an empty hidData saves an empty list.
            For Each s As String In hidData.Value.Split(New Char() {vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)
                aclNew.Add(GetAciFromTable(s))
            Next
            tmp.conn(thisConn.m_state)
            tmp.Acl = aclNew
            ' If SetAcl fails, the error is reported and the grid is not rebuilt.
            If Not tmp.SetAcl(CStr(ViewState("rtId"))) Then
                errDebug(Me, tmp.errNumber, tmp.errDescription, True)
                Exit Sub
            End If
            ' Rebuilds the table from the stored list, so the page shows what was actually saved.
            BuiltGrid()
        Catch ex As Exception
            ' Other failures, such as a line with too few fields or a non-boolean flag, are
            ' reported as error -3001 with the exception message.
            errDebug(Me, -3001, ex.Message, True)
        Finally
            tmp = Nothing
        End Try
    End Sub

#Region "common"
    ''' <summary>
    ''' Builds one entry from a "|" line in grd_col order; fewer than 26 fields makes an index
    ''' access throw.
    ''' </summary>
    Private Function GetAciFromTable(ByVal s As String) As ESCore.ESTmpAci
        Dim ps() As String
        Dim aci As New ESCore.ESTmpAci

        ps = s.Split("|")

        With aci
            ' An empty authId becomes 0.
            .authId = IIf(ps(19) = "", 0, ps(19))
            ' AuthType 1 is a user entry, so RoleId becomes 0 and roleName empty; any other value
            ' is kept as a role entry.
            .AuthType = ps(25)
            .RoleId = IIf(.AuthType <> 1, ps(20), 0)
            .roleName = IIf(.AuthType <> 1, ps(1), "")
            .userId = IIf(.AuthType = 1, ps(20), 0)
            .userName = IIf(.AuthType = 1, ps(1), "")
            .DeptIds = ps(3)
            .DeptNames = ps(4)
            ' DeptScope is not read from position 2; it is derived as 1 when DeptIds is non-empty,
            ' otherwise 0.
            .DeptScope = IIf(ps(3) <> "", 1, 0)
            ' CBool accepts the "True"/"False" text that AddRowToTable wrote; other text throws.
            .c = CBool(ps(6))
            .u = CBool(ps(7))
            .d = CBool(ps(8))
            .r = CBool(ps(9))
            .prt = CBool(ps(10))
            .saveLocal = CBool(ps(11))
            .export = CBool(ps(12))
            .partInProc = CBool(ps(14))
            .fillBySub = CBool(ps(15))
            .fillBySuper = CBool(ps(16))
            ' readScope, fldsEditable, fldsHidden, byFlds and the exp values are assigned from the
            ' strings as they stand.
            .readScope = ps(13)
            .fldsEditable = ps(17)
            .fldsHidden = ps(18)
            .SelfUpd = CBool(ps(21))
            .byFlds = ps(22)
            .expSpec = ps(23)
            .expDesc = ps(24)
        End With

        GetAciFromTable = aci

    End Function
#End Region
End Class
