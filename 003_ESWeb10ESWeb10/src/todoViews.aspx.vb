' Lists the current user's pending work items in a paged, sortable grid and lets the user open,
' process, reclaim or release them. When no table id is in session, it reads the user's work item
' list; otherwise it reads the first table of the table set and builds one extra detail grid for
' each later table, filtered to the selected row. Page index, page count, sort strings and the
' column index map live in ViewState, while the connection, table id, report reference, filters
' and grid style come from Session. Every paging, sorting, selection or command handler ends by
' calling setDbGrid, which rebuilds the main grid, its pager and the detail grids.
Imports System.Xml
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports ESCal10.settings
Imports ESCBL10
Imports ESCore
Imports ESEXTLib
Imports ESBP.PubWeb
Imports ESWeb10.ESWeb10.inc
Imports ESWeb10.Resources


Public Class Main_todoViews
    Inherits ESBasePage
    ''' <summary>
    ''' Rows per page: the session's iPageSize when it is positive, else the grid style's pageSize;
    ''' set in Page_Load1.
    ''' </summary>
    Dim iPageSizes As Integer
    ''' <summary>
    ''' Return address passed to the processing and condition pages so they can come back to this
    ''' list.
    ''' </summary>
    Dim aepUrl As String
    ''' <summary>
    ''' Sort field and direction decoded by getOrderInfo from a stored sort string; both are
    ''' overwritten before every data read.
    ''' </summary>
    Dim msOrdByFld As String = ""
    Dim miOrdBy As Long = 0
    ''' <summary>
    ''' Number of declared columns in front of the data columns; a field's cell index is its
    ''' thisColIndex offset plus this value. Page_Init1 takes it from the grid's declared columns.
    ''' </summary>
    Dim miFixCol As Integer = 5
    ''' <summary>
    ''' Table id from Session("tid1"); zero selects the plain work item list, any other value
    ''' selects the table-based view with detail grids.
    ''' </summary>
    Dim miTid As Integer = 0
    ''' <summary>
    ''' True when the HeaderStyleWrap setting is 0; when False, grid_itemDataBound marks header
    ''' cells nowrap.
    ''' </summary>
    Dim mbStyleWrap As Boolean = False
    ''' <summary>
    ''' Longest cell text shown before it is cut and given " ..."; 0 or less turns cutting off.
    ''' </summary>
    Dim mIMaxLen As Integer = 50
    ''' <summary>
    ''' Byte length of each bound data row, collected by grid_itemDataBound and used by showGrid to
    ''' size the grid when the style does not fix its width.
    ''' </summary>
    Dim varrayList As New ArrayList
    Dim thisstyle As styleInfo
    Dim m_oTabs As New ESxlTables
    ''' <summary>
    ''' Positions of the key fields (wiId, rcId, state1, isFirst, dlDate) among the data columns,
    ''' filled by GetHiddenCols and kept in ViewState across postbacks.
    ''' </summary>
    Dim thisColIndex As colIndex
    Public lNum As Long
    Public lNoNum As Long
    Public lDealNum As Long
    ''' <summary>
    ''' Indexes of the declared leading grid columns; chkbox, detail, dowi, proc, undo and open are
    ''' reached through these rather than by field offset.
    ''' </summary>
    Private Enum colHeader
        chkbox = 0
        undo = 4
        detail = 1
        proc = 3
        dowi = 2
        open = 5
    End Enum


    ''' <summary>
    ''' Derives the pager from ViewState: the label shows the one-based page, and first/previous
    ''' links turn into plain labels on page 1 while next/last turn into labels on the last page.
    ''' With index 0 and PageCount 1, both pairs show as labels.
    ''' </summary>
    Private Sub ShowButton()
        btnGo.Visible = True
        lblCurPage.Text = ViewState("CurrentPageIndex") + 1
        lblPageNum.Text = ViewState("PageCount")

        '总页数:第一页和最后一页的上翻和下翻按钮不可显示
        If lblCurPage.Text = 1 Then
            lblFirst.Visible = True
            lblPre.Visible = True
            btnFirst.Visible = False
            btnPre.Visible = False
        Else
            lblFirst.Visible = False
            lblPre.Visible = False
            btnFirst.Visible = True
            btnPre.Visible = True
        End If

        '最后一页，则“下一页”和“最后一页”链接不可用
        If lblCurPage.Text = lblPageNum.Text Then

            btnNext.Visible = False
            btnLast.Visible = False
            lblNext.Visible = True
            lblLast.Visible = True
        Else
            btnNext.Visible = True
            btnLast.Visible = True
            lblNext.Visible = False
            lblLast.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Sort handler shared by the main grid and every detail grid; the sort string is kept per grid
    ''' under "sort" plus the grid's id, which matches the "sortdbGrid..." keys read back in
    ''' setDbGrid and newDetailTable.
    ''' </summary>
    Public Sub dataGridSort(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs)

        ' 取出前一个排序
        Dim prev As String = ViewState("sort" & sender.id)
        Dim sortDir As String

        Dim prevExpr As String           ' 前一排序字段
        ' A stored string without " asc" or " desc" (such as the empty string set on first load)
        ' starts an ascending sort.
        If prev.ToLower.IndexOf(" desc") = -1 And prev.ToLower.IndexOf(" asc") = -1 Then
            sortDir = " asc"
        Else
            prevExpr = prev.Substring(0, prev.IndexOf(" "))

            ' Clicking the same field flips direction; for example "wiTitle asc" followed by a
            ' click on wiTitle gives "wiTitle desc", and a click on another field restarts at "
            ' asc".
            If prevExpr = e.SortExpression Then
                If prev.ToLower.IndexOf(" asc") = -1 Then
                    sortDir = " asc"
                Else
                    sortDir = " desc"
                End If
            Else
                sortDir = " asc"
            End If
        End If
        ' 保存全局变量
        ViewState("sort" & sender.id) = e.SortExpression & sortDir
        ' The grids are rebuilt so the new order is read from the stored string.
        setDbGrid()
    End Sub

    ''' <summary>
    ''' Clamps the typed page into 1..PageCount before storing its zero-based index; for example "7"
    ''' with 5 pages becomes 5, stored as index 4, and non-numeric text becomes 1.
    ''' </summary>
    Private Sub btnGo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGo.Click
        If Not (IsNumeric(txtCurPage.Text)) Then
            txtCurPage.Text = 1
        End If
        '页码不能大于页总数
        If txtCurPage.Text > ViewState("PageCount") Then
            txtCurPage.Text = ViewState("PageCount")
        ElseIf txtCurPage.Text < 1 Then
            txtCurPage.Text = 1
        End If
        '没有小于1的
        ViewState("CurrentPageIndex") = txtCurPage.Text - 1
        setDbGrid()

    End Sub

    '翻页
    Public Sub PageChange(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.CommandEventArgs)

        ' Works from the page label, which ShowButton keeps one-based; for example label "3" with
        ' "next" becomes 4 and is stored as index 3. ShowButton hides previous on page 1 and next
        ' on the last page, so these steps stay in range.
        Select Case e.CommandArgument.ToString.ToLower

            Case "first"
                lblCurPage.Text = 1

            Case "pre"
                lblCurPage.Text -= 1


            Case "next"
                lblCurPage.Text += 1


            Case "last"
                lblCurPage.Text = ViewState("PageCount")

        End Select
        ViewState("CurrentPageIndex") = lblCurPage.Text - 1

        setDbGrid()


    End Sub

    ''' <summary>
    ''' Takes the fixed column offset from the grid's declared columns before any data columns are
    ''' bound, so cell lookups in later handlers line up.
    ''' </summary>
    Protected Sub Page_Init1(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        miFixCol = dbGrid1.Columns.Count
        If ViewState("thisColIndex") IsNot Nothing Then thisColIndex = ViewState("thisColIndex")
    End Sub


    Protected Sub Page_Load1(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Without a session connection, nothing can be read: the error is reported and only the
        ' page's own bindings run.
        If Session("conn") Is Nothing Then
            errWindow.errDebug(Me, 3859, res.S00272, True)
            If mRm Is Nothing Then Exit Sub
            Me.Page.DataBind()
            Exit Sub
        End If
        If ViewState("thisColIndex") IsNot Nothing Then thisColIndex = ViewState("thisColIndex")
        aepUrl = "../Main/todoViews.aspx"

        ' Both settings fall back to their defaults (50 characters, wrapping on) when not
        ' configured.
        mIMaxLen = GetSettings("dataMaxLen", 50)
        mbStyleWrap = (GetSettings("HeaderStyleWrap", 0) = 0)

        thisstyle = Session("GridStyleStructure")
        Session("lastTime") = Now
        ' A positive page size in session wins over the grid style's own page size.
        If Session("iPageSize") > 0 Then
            iPageSizes = Session("iPageSize")
        Else
            iPageSizes = thisstyle.pageSize
        End If
        ' First request: read the query string into ViewState and Session, reset sort and paging,
        ' then build the grid.
        If Not IsPostBack Then
            If mRm IsNot Nothing Then Me.Page.DataBind()

            If Not Request.QueryString("ifHasCond") Is Nothing Then
                ViewState("ifHasCond") = Request.QueryString("ifHasCond")
            Else
                ViewState("ifHasCond") = ""
            End If
            ' Coming back from the condition page (ifHasCond set) keeps the current tid1 and
            ' repref; otherwise they are taken from the query string with defaults "0" and "".
            If ViewState("ifHasCond") = "" Then
                '问题单：743
                If Request.QueryString("tid1") IsNot Nothing Then
                    Session("tid1") = Request.QueryString("tid1")
                Else
                    Session("tid1") = "0"
                End If
                If Not Request.QueryString("repref") Is Nothing Then
                    Session("repref") = Request.QueryString("repref")
                Else
                    Session("repref") = ""
                End If
            End If

            ' The condition button is offered only when a report reference is present, since
            ' dataCond.aspx works on it.
            If Session("repref") = "" Then
                btnGotoCond.Visible = False
            Else
                btnGotoCond.Visible = True
            End If
            SaveGrpFilterToSession(Me, Request)

            '问题单：9419
            '   修复分组中的查询信息未清除问题
            If ViewState("ifHasCond") <> "1" Then
                Session("DataCond") = ""
            End If
            ViewState("sortdbGrid1") = ""
            ViewState("CurrentPageIndex") = 0
            setDbGrid()
        Else
            ' The detail grids of the chosen row are made again before the postback events, so that a click on one's
            ' column header raises its SortCommand.
            miTid = Session("tid1")
            If miTid <> 0 AndAlso dbGrid1.SelectedItem IsNot Nothing Then
                Dim oTabs As ESxlTables = New ESxlTables
                If getTabs_(Me, oTabs, thisConn, Session("repref"), miTid) Then
                    ' Table 1 is shown by the main grid; tables 2 and up are the detail grids.
                    For i As Integer = 2 To oTabs.Count
                        newDetailTable(oTabs.Item(i), dbGrid1.SelectedItem.Cells(thisColIndex.rcId + miFixCol).Text, dbGrid1.SelectedItem.Cells(thisColIndex.wiId + miFixCol).Text,
                                       CESEnum_wiState.WFISSUPEND Or CESEnum_wiState.WFISRUNNING, CESEnum_wiState1.WFISNOTACTION)
                    Next
                End If
                ' The table set wraps COM objects and is released once the detail grids are built.
                PubWeb.ReleaseComObject(oTabs)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Rebuilds the main grid for the current page and sort, then the detail grids for the selected
    ''' row; on any read error or empty result it jumps to cleanGrid, which hides the grid and
    ''' resets paging to one page.
    ''' </summary>
    Sub setDbGrid()
        Dim rs As ESCommon.IRecordset
        Dim i As Integer
        Dim sCurRepref As String = ""
        Dim rowCount As Long = -1
        Dim nHasNext As Integer = 0
        msOrdByFld = ""
        ' The main grid's sort string is decoded into field and direction before either data read
        ' below.
        getOrderInfo(ViewState("sortdbGrid1"), msOrdByFld, miOrdBy)
        If Not Session("tid1") Is Nothing Then
            miTid = Session("tid1")
        End If

        Dim repref As String = ""
        repref = Session("repref")
        ' Loads the table set for the report reference and table id into m_oTabs; failure leaves
        ' nothing to show.
        If Not getTabs_(Me, m_oTabs, thisConn, repref, miTid) Then GoTo cleanGrid
        dbGrid1.Columns.Item(colHeader.chkbox).Visible = False
        dbGrid1.Columns.Item(colHeader.detail).Visible = False

        '2、过程中心视图只能设置“items”。

        ' 要是3张视图表，应该设置成 working,working-1,working-2,如果视图2，3没有属性会出错的！
        Dim iCount As Integer
        iCount = iPageSizes
        ' Table id 0 reads the user's work item list with the "workings" field list; the page
        ' number passed is one-based, so index 0 asks for page 1.
        If miTid = 0 Then
            Dim fldList As String
            fldList = GetShowField(Me, thisConn, "workings")
            Dim wi As ESWorkItems
            wi = New ESWorkItems
            wi.connect(thisConn.m_state)
            rs = wi.GetList(thisConn.m_state.userId, , , iCount, ViewState("CurrentPageIndex") + 1, _
                    fldList, msOrdByFld, miOrdBy, thisConn.replacerId, nHasNext, "", "", 0)
            If wi.errNumber <> 0 Then
                ' Subtracting &H80040000 gives errDebug the error offset instead of the full
                ' COM-style error number.
                errWindow.errDebug(Me, wi.errNumber - &H80040000, wi.errDescription, True)
                GoTo cleanGrid
            End If
            dbGrid1.Columns.Item(colHeader.chkbox).Visible = False
            btnBatchDowi.Visible = False
        Else
            Dim dtl As ESxlTable
            Dim cond As String = ""
            Dim filter As String
            Dim show As String
            ' A condition from the condition page is rewritten by ReplaceFilterFlds into one
            ' GetData accepts; it is used only when ifHasCond is "1".
            If ViewState("ifHasCond") = "1" Then
                cond = m_oTabs.ReplaceFilterFlds(Session("DataCond"), False)
                If (m_oTabs.errNumber <> 0) Then
                    errWindow.errDebug(Me, m_oTabs.errNumber - &H80040000, m_oTabs.errDescription, True)
                    GoTo cleanGrid
                End If
            End If
            show = GetShowField(Me, thisConn, "working")
            filter = Session("grpFilter")
            If filter Is Nothing Then filter = ""
            dtl = m_oTabs.Item(1)
            ' Reads only suspended or running items that are not actioned, limited by the group
            ' filter, the condition and the current page.
            rs = dtl.GetData(thisConn.m_state.userId, filter, "", miTid, iCount, ViewState("CurrentPageIndex") + 1, cond,
                             show, CESEnum_wiState.WFISSUPEND Or CESEnum_wiState.WFISRUNNING, CESEnum_wiState1.WFISNOTACTION,
                             "", sCurRepref, msOrdByFld, miOrdBy, nHasNext, "")
            If dtl.errNumber <> 0 Then
                errWindow.errDebug(Me, dtl.errNumber - &H80040000, dtl.errDescription, True)
                GoTo cleanGrid
            End If

            ' An empty table-based result leaves the checkbox column and batch button hidden and
            ' goes straight to cleanGrid.
            If (rs.EOF OrElse rs.BOF) Then
                rs = Nothing
                GoTo cleanGrid
            End If
            '问题单5426，在界面左下方，显示“没有找到符合条件的记录”时，点“两种主题”，导致左上角的按钮显示不正常
            'found record,let btndowi visible
            dbGrid1.Columns.Item(colHeader.chkbox).Visible = True
            btnBatchDowi.Visible = True

            ' The detail column is shown only when the table set has more than one table, since
            ' only then are detail grids built.
            If m_oTabs.Count > 1 Then dbGrid1.Columns.Item(colHeader.detail).Visible = True
        End If
        ' The work item list path reaches this point without an empty check, so its empty result
        ' is caught here.
        If rs.EOF Then GoTo cleanGrid

        ' GetList or GetData may leave nHasNext at 0; then the recordset's total count is used as
        ' the record count for paging.
        If nHasNext = 0 Then nHasNext = rs.TotalCount
        dbGrid1.Visible = True
        showGrid(dbGrid1, rs, sCurRepref, nHasNext)
        adjustMenu()

        ' The panel is emptied before the detail grids are rebuilt, so grids made earlier in this
        ' request are not shown twice.
        If panelMain.Controls.Count > 0 Then
            panelMain.Controls.Clear()
        End If
        ' The detail column: each table after the first, for the selected row.
        If miTid <> 0 Then
            ' SelectedItem is set by showGrid to the first row when none is chosen, so the detail
            ' grids follow that row.
            For i = 2 To m_oTabs.Count
                newDetailTable(m_oTabs.Item(i), dbGrid1.SelectedItem.Cells(thisColIndex.rcId + miFixCol).Text, dbGrid1.SelectedItem.Cells(thisColIndex.wiId + miFixCol).Text,
                               CESEnum_wiState.WFISSUPEND Or CESEnum_wiState.WFISRUNNING, CESEnum_wiState1.WFISNOTACTION)
            Next
        End If
        Exit Sub
cleanGrid:
        dbGrid1.Visible = False
        lblRecordNum.Text = 0
        '翻页设置
        ViewState("PageCount") = 1
        ViewState("CurrentPageIndex") = 0
        ShowButton()
        If panelMain.Controls.Count > 0 Then
            panelMain.Controls.Clear()
        End If
    End Sub
    ''' <summary>
    ''' Copies the recordset into a DataTable, binds it to the grid, computes the page count, sizes
    ''' the grid and selects a row; rowCount is the total record count used for paging, not the
    ''' count on this page.
    ''' </summary>
    Private Sub showGrid(ByVal g As DataGrid, ByRef rs As ESCommon.IRecordset, ByVal hiddenCols As String, ByVal rowCount As Integer)
        If rs.EOF Then Exit Sub
        Dim i, j As Integer
        Dim sHiddenCols As String = ""
        Try
            ' GetHiddenCols fills thisColIndex with the key field positions; saving it to
            ' ViewState lets item commands find wiId and rcId on later postbacks.
            sHiddenCols = GetHiddenCols(rs, thisColIndex, hiddenCols, True, rowCount)
            ViewState("thisColIndex") = thisColIndex

            Dim Dtbl As System.Data.DataTable = New System.Data.DataTable
            Dim fldName As String
            For i = 0 To rs.FieldCount - 1
                fldName = rs.FieldName(i)
                Dtbl.Columns.Add(fldName)
                Dtbl.Columns(Dtbl.Columns.Count - 1).AllowDBNull = True
                ' Date fields get a DateTime column type so grid_itemDataBound can detect them and
                ' format or blank them.
                If rs.FieldType(i) = ESCommon.CESEnum_FieldType.ES_iDateTime Then
                    Dtbl.Columns(Dtbl.Columns.Count - 1).DataType = System.Type.GetType("System.DateTime")
                End If
            Next
            ' When a work item id column exists, the open link column navigates with the "_wiId"
            ' field.
            If thisColIndex.wiId > 0 Then
                DirectCast(g.Columns(3), System.Web.UI.WebControls.HyperLinkColumn).DataNavigateUrlField = "_wiId"
            End If
            Dim iCount As Integer = iPageSizes
            ' add 2005-2-24
            ' 计算页码
            lblRecordNum.Text = rowCount
            ' Page count is records over page size rounded up, and never below 1; for example 23
            ' records at 10 per page gives 3 pages, and an index of 5 is then pulled back to 2.
            ViewState("PageCount") = Math.Max(1, Math.Ceiling(lblRecordNum.Text / iCount))  'to avoid 0 record return pageCount = 0, will cause pagecount() error
            If ViewState("CurrentPageIndex") + 1 > ViewState("PageCount") Then
                ViewState("CurrentPageIndex") = ViewState("PageCount") - 1
            End If
            Dim dataValue As Object
            i = 0

            While Not (rs.EOF Or rs.BOF)
                Dim dRowNew As DataRow
                dRowNew = Dtbl.NewRow()
                For j = 0 To rs.FieldCount - 1
                    dataValue = rs.Fields(j)
                    dRowNew.Item(j) = dataValue
                Next
                Dtbl.Rows.Add(dRowNew)

                rs.moveNext()
                i = i + 1
            End While

            Dim dv As DataView = New DataView(Dtbl)
            With g
                ' Declared link columns get their captions from resources before binding.
                CType(.Columns(1), ButtonColumn).Text = res.S00086
                CType(.Columns(2), ButtonColumn).Text = res.S00046
                CType(.Columns(3), HyperLinkColumn).Text = res.S00274
                CType(.Columns(4), ButtonColumn).Text = res.S00047
                DataStyleSet(g, thisstyle)
                .DataSource = dv
                .PageSize = iCount
                ' The handler collects row byte lengths into varrayList during DataBind, which the
                ' width calculation below depends on.
                AddHandler .ItemDataBound, AddressOf grid_itemDataBound
                .DataBind()

                ' A setHWeight of "1" fixes the width; otherwise the longest row times (font size
                ' minus 1) is used for both header and body sizes and the larger wins, for example
                ' 40 bytes with sizes 12 and 10 gives 440 against 360, so 440.
                If thisstyle.setHWeight = "1" Then
                    .Width = Unit.Parse("96%")
                Else
                    Dim maxlen As Integer = 0
                    For i = 0 To varrayList.Count - 1
                        If Val(varrayList(i)) > maxlen Then
                            maxlen = Val(varrayList(i))
                        End If
                    Next
                    Dim maxHeadPixcels As Integer
                    Dim maxtdPxcels As Integer
                    maxHeadPixcels = maxlen * (Val(thisstyle.thbgFontSize) - 1)
                    maxtdPxcels = maxlen * (Val(thisstyle.HbgFontSize) - 1)
                    If maxHeadPixcels > maxtdPxcels Then
                        .Width = Unit.Parse(maxHeadPixcels.ToString())
                    Else
                        .Width = Unit.Parse(maxtdPxcels.ToString())
                    End If
                End If

                ' Header captions are updated to show the current sort.
                If .AllowSorting Then
                    setGridHeaderText(g, ViewState("sortdbGrid1"))
                End If
            End With
        Catch ex As XmlException
            errWindow.errDebug(Me, ex.LineNumber, ex.Message, True)

            lblRecordNum.Text = 0
            '翻页设置
            ViewState("PageCount") = 1
            ViewState("CurrentPageIndex") = 0
            ShowButton()
            Exit Sub
        Catch ex As Exception
            errWindow.errDebug(Me, -491, ex.Message, True)
            lblRecordNum.Text = 0
            '翻页设置
            ViewState("PageCount") = 1
            ViewState("CurrentPageIndex") = 0

            Exit Sub
        End Try

        '交替着色
        'AlternateItemStyle
        If thisstyle.turnflag = "1" Then

            Dim itemCount As Integer
            itemCount = g.Items.Count
            For i = 0 To itemCount - 1
                If i Mod 2 = 0 Then
                    g.Items(i).BackColor = System.Drawing.Color.FromName(thisstyle.turnColor1)
                Else
                    g.Items(i).BackColor = System.Drawing.Color.FromName(thisstyle.turnColor2)
                End If
            Next
        End If
        ShowButton()

        ' A grid with rows always ends with a selected row, and a selection past the end goes back
        ' to the first row, so the detail grids and item commands have a row to read.
        If g.SelectedIndex = -1 And g.Items.Count > 0 Then g.SelectedIndex = 0
        If g.SelectedIndex > g.Items.Count - 1 Then
            g.SelectedIndex = 0
        End If
        ' The offset is re-read from the grid's columns after binding, before the hidden columns
        ' are applied.
        miFixCol = g.Columns.Count
        setGridHiddenCols(g, sHiddenCols, 0, False)
    End Sub

    ''' <summary>
    ''' Puts a text and confirmation on the undo link of each data row that allows it, removes the
    ''' link from others, and shows the undo column only when at least one row has one.
    ''' </summary>
    Public Sub adjustMenu()
        If dbGrid1.Items.Count = 0 Then Exit Sub ' 无符合条件的记录时，程序跳出，且遍历循环中添加判断，只显示有menu的grid
        Dim bDo As Boolean
        Dim tmpStr As String = ""
        Dim bHasMenu As Boolean = False
        Dim oTr As TableRow
        ' The grid's first control is its inner table, whose rows are the DataGridItems, header
        ' and footer included; the type check keeps only data rows.
        For Each oTr In dbGrid1.Controls(0).Controls
            If DirectCast(oTr, DataGridItem).ItemType = ListItemType.Item Or DirectCast(oTr, DataGridItem).ItemType = ListItemType.AlternatingItem Or DirectCast(oTr, DataGridItem).ItemType = ListItemType.SelectedItem Then
                bDo = False

                ' A row gets a link when its state1 cell equals the actioned state or its isFirst
                ' cell is "2"; cell text is compared after implicit conversion.
                If oTr.Cells(thisColIndex.state1 + miFixCol).Text = CESEnum_wiState1.WFISACTIONED Or oTr.Cells(thisColIndex.isFirst + miFixCol).Text = "2" Then
                    bDo = True
                End If
                If Not bDo Then
                    oTr.Cells(4).Controls.Clear()
                Else
                    ' isFirst "2" takes precedence over the actioned state; the link text set here
                    ' is what the "undo" branch of dbGrid_ItemCommand matches to choose reclaim or
                    ' release.
                    If oTr.Cells(thisColIndex.isFirst + miFixCol).Text = "2" Then
                        tmpStr = res.S00087
                        DirectCast(oTr.Cells(colHeader.undo).Controls(0), LinkButton).Attributes.Add("onclick", "javascript:return confirm(""" & res.S01039 & """)")
                    Else
                        If oTr.Cells(thisColIndex.state1 + miFixCol).Text = CESEnum_wiState1.WFISACTIONED Then
                            tmpStr = res.S01038
                            DirectCast(oTr.Cells(colHeader.undo).Controls(0), LinkButton).Attributes.Add("onclick", "javascript:return confirm(""" & res.S01040 & """)")
                        End If
                    End If
                    DirectCast(oTr.Cells(colHeader.undo).Controls(0), LinkButton).Text = tmpStr
                    bHasMenu = True
                End If
            End If
        Next
        dbGrid1.Columns.Item(colHeader.undo).Visible = bHasMenu
    End Sub
    Private Sub maskWi_wait()
        Dim tmpItem As DataGridItem
        Dim wiTitle As String
        Dim ig As HtmlImage
        Dim lb As Label
        Dim ig1 As HtmlImage
        Dim lb1 As Label
        For Each tmpItem In dbGrid1.Items
            If tmpItem.ItemType = ListItemType.Item Or tmpItem.ItemType = ListItemType.AlternatingItem Or tmpItem.ItemType = ListItemType.SelectedItem Then
                wiTitle = tmpItem.Cells(2).Text
                If tmpItem.Cells(thisColIndex.state1 + miFixCol).Text = "2" Then
                    lb = New Label
                    With lb
                        .Text = wiTitle
                    End With
                    tmpItem.Cells(2).Controls.Add(lb)
                    ig = New HtmlImage()
                    With ig
                        .Height = 16
                        .Width = 16
                        .Src = "../images/redo_red.bmp"
                    End With
                    tmpItem.Cells(2).Controls.Add(ig)
                Else
                    If IsDate(tmpItem.Cells(thisColIndex.dlDate + miFixCol).Text) Then
                        If tmpItem.Cells(thisColIndex.dlDate + miFixCol).Text < Now Then
                            If CDate(tmpItem.Cells(thisColIndex.dlDate + miFixCol).Text).ToOADate > 0 Then
                                lb1 = New Label
                                With lb1
                                    .Text = wiTitle
                                End With
                                tmpItem.Cells(2).Controls.Add(lb1)
                                ig1 = New HtmlImage()
                                With ig1
                                    .Height = 16
                                    .Width = 16
                                    .Src = "../images/DELAY.bmp"
                                End With
                                tmpItem.Cells(2).Controls.Add(ig1)
                            End If
                        End If
                    End If
                End If


            End If
        Next
    End Sub
    ''' <summary>
    ''' Builds one detail grid for a later table of the set, filtered by the selected row's rcId and
    ''' wiId, under a bold label showing the table's alias or, failing that, its name.
    ''' </summary>
    Public Sub newDetailTable(ByVal Tab As ESxlTable, ByVal rcId As String, ByVal wiId As String, ByVal state As CESEnum_wiState, ByVal state1 As CESEnum_wiState1)
        Dim rs As ESCommon.IRecordset
        Dim dTbl1 As System.Data.DataTable
        Dim dataView1 As System.Data.DataView
        Dim lb As New Label()
        With lb
            ' The label and grid ids include the table id so controls rebuilt on postback keep the
            ' same ids and receive their events.
            .ID = "lbl" & Tab.Id
            .Text = "[ " & IIf(Tab.Alias <> "", Tab.Alias, Tab.Name) & " ]"
            .Font.Bold = True
            .Attributes.Add("align", "left")
            .ForeColor = System.Drawing.Color.FromName("#FF9900")
            .Style.Add("margin-left", "40px")
        End With
        panelMain.Controls.Add(lb)

        Dim dg As DataGrid = New DataGrid
        Dim i, j As Integer
        Dim ex As System.Exception
        ' Each detail grid keeps its own sort string, keyed like the one dataGridSort writes for a
        ' grid whose id is "dbGrid" plus the table id.
        If ViewState("sortdbGrid" & Tab.Id) Is Nothing Then ViewState("sortdbGrid" & Tab.Id) = ""
        msOrdByFld = ""
        getOrderInfo(ViewState("sortdbGrid" & Tab.Id), msOrdByFld, miOrdBy)

        Dim sCurRepref As String
        sCurRepref = ""
        rs = Tab.GetData(thisConn.m_state.userId, , rcId, miTid, , , , , state, state1, wiId, sCurRepref, msOrdByFld, miOrdBy)

        ' A read error clears every detail grid already built and hides the main grid.
        If Tab.errNumber() <> 0 Then
            errWindow.errDebug(Me, Tab.errNumber - &H80040000, Tab.errDescription, True)
            dbGrid1.Visible = False
            If panelMain.Controls.Count > 0 Then
                panelMain.Controls.Clear()
            End If
            Exit Sub
        End If
        ' An empty result removes the label just added, so tables without rows leave nothing on
        ' the page.
        If rs.EOF OrElse rs.BOF Then
            panelMain.Controls.Remove(lb)
            Exit Sub
        End If


        dTbl1 = New System.Data.DataTable

        For i = 0 To rs.FieldCount - 1
            dTbl1.Columns.Add(rs.FieldName(i))
            dTbl1.Columns(dTbl1.Columns.Count - 1).AllowDBNull = True
            If rs.FieldType(i) = ESCommon.CESEnum_FieldType.ES_iDateTime Then
                dTbl1.Columns(dTbl1.Columns.Count - 1).DataType = System.Type.GetType("System.DateTime")
            ElseIf rs.FieldType(i) = ESCommon.CESEnum_FieldType.ES_iLong Then
                dTbl1.Columns(dTbl1.Columns.Count - 1).DataType = System.Type.GetType("System.Double")
            End If
        Next
        While Not (rs.EOF Or rs.BOF)
            Dim dRowNew As DataRow
            dRowNew = dTbl1.NewRow()
            For j = 0 To rs.FieldCount - 1
                If IsDBNull(rs.Fields(j)) Then
                    dRowNew.Item(j) = System.DBNull.Value
                Else
                    ' Values are stored as text and converted by the column type, while nulls stay
                    ' DBNull.
                    dRowNew.Item(j) = rs.Fields(j).ToString
                End If
            Next
            dTbl1.Rows.Add(dRowNew)
            rs.moveNext()
        End While

        dataView1 = New System.Data.DataView(dTbl1)
        ' The stored sort string is applied both to the data read and to this in-memory view.
        dataView1.Sort = ViewState("sortdbGrid" & Tab.Id)
        If dataView1.Count = 0 Then Exit Sub
        Try
            With dg
                .ID = "dbGrid" & Tab.Id
                .AllowPaging = False
                .AllowSorting = True
                .AutoGenerateColumns = True
                .CellPadding = 3
                .CellSpacing = 0
                .BorderWidth = Unit.Pixel(1)
                DataStyleSet(dg, thisstyle)
                .DataSource = dataView1
                AddHandler .ItemDataBound, AddressOf grid_itemDataBound
                .DataBind()
                If .AllowSorting Then
                    setGridHeaderText(dg, ViewState("sortdbGrid" & Tab.Id))
                End If
                ' Sort clicks on this grid go to dataGridSort, which stores the new order and
                ' rebuilds.
                AddHandler .SortCommand, AddressOf dataGridSort
                .Attributes.Add("style", "margin-top: 5px;margin-bottom: 10px;margin-left:20px;border:1px;border-top:1px #666 solid;border-right:1px #666 solid;border-left:1px #666 solid;")
            End With
        Catch ex
            errWindow.errDebug(Me, -3001, ex.Message, True)
        End Try

        panelMain.Controls.Add(dg)

        ' Hidden fields of the detail table are computed from the same recordset and applied after
        ' binding.
        sCurRepref = GetHiddenCols(rs, thisColIndex, sCurRepref, False, 0)
        If sCurRepref.Length > 0 Then setGridHiddenCols(dg, sCurRepref, 0, False)
    End Sub

    ''' <summary>
    ''' Handles row commands of the main grid by reading the row's work item and record ids from the
    ''' cells at thisColIndex offsets plus the fixed column count.
    ''' </summary>
    Private Sub dbGrid_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles dbGrid1.ItemCommand
        If ViewState("thisColIndex") IsNot Nothing Then thisColIndex = ViewState("thisColIndex")
        Dim tmpItem As DataGridItem
        tmpItem = e.Item
        Dim oDes As XmlElement
        oDes = Session("goOp")
        Dim wiId As String
        wiId = e.Item.Cells(thisColIndex.wiId + miFixCol).Text
        Dim isFirst As Boolean
        isFirst = (e.Item.Cells(thisColIndex.isFirst + miFixCol).Text = "2")
        Dim rcId As String
        rcId = e.Item.Cells(thisColIndex.rcId + miFixCol).Text
        ' A row without a work item id runs no command.
        If wiId = "" Then Exit Sub
        Dim oEsm As ESM
        oEsm = New ESM
        oEsm.connect(thisConn.m_state, thisConn.localDBKey, 1)
        Select Case e.CommandName
            Case "dowi"
                Dim url As String

                ' Processing opens the editable form in this window, passing the table id and
                ' return address so it can come back to this list.
                url = "../Appfunc/main.aspx?repref=" & Session("repref") & "&rcId=" & rcId & "&wiId=" & wiId & "&aepUrl=" & aepUrl & "&tid1=" & miTid & "&isReadOnly=0"
                Session("dowi") = True
                Response.Redirect(url)
            Case "undo"
                Dim btnText As String
                btnText = DirectCast(e.CommandSource, LinkButton).Text
                Dim bOK As Boolean
                ' The undo link's text, set by adjustMenu, decides the action: S00087 reclaims the
                ' work item and S01038 releases it.
                Select Case btnText
                    Case res.S00087
                        bOK = oEsm.RepearWorkItem(wiId, True)
                        If Not bOK Then
                            errWindow.errDebug(Me, oEsm.errNumber - &H80040000, rmFunc(res.S01041, btnText), True)
                            Exit Sub
                        End If

                    Case res.S01038
                        bOK = oEsm.ReleaseWorkItem(wiId)
                        If Not bOK Then
                            errWindow.errDebug(Me, oEsm.errNumber - &H80040000, rmFunc(res.S01041, btnText), True)
                            Exit Sub
                        End If
                End Select

                ' On success the grid is rebuilt before a VBScript message box confirms the
                ' action.
                setDbGrid()

                Dim strJs As String
                strJs = "MsgBox space(5) & """ & rmFunc(res.S01041, btnText) & """ & space(15), vbInformation+vbOKOnly,""" & res.S00147 & """" & vbCr
                errWindow.innerScript(Me, strJs, "vbscript", "showMsgClientScript", True, 0)

            Case "open"
                Dim url As String
                ' Read-only opening uses a new window; the URL is JavaScript-encoded because it is
                ' written into a script block.
                url = "../Appfunc/main.aspx?repref=" & Server.UrlEncode(CStr(Session("repref"))) & "&rcId=" & Server.UrlEncode(rcId) & "&aepUrl=" & aepUrl & "&isReadOnly=1"
                Response.Write("<script type='text/javascript' language='javascript'>window.open('" & System.Web.HttpUtility.JavaScriptStringEncode(url) & "','_blank')</script>")
                setDbGrid()
        End Select


    End Sub

    ''' <summary>
    ''' Styles each bound item and, for data rows, formats dates, cuts long text and records the
    ''' row's byte length for grid sizing; used by the main grid and by every detail grid.
    ''' </summary>
    Private Sub grid_itemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs)
        Dim i As Long, thecolCount As Long
        thecolCount = e.Item.Cells.Count
        ' Body font size and colour go on every item first, including inner link buttons and
        ' hyperlinks.
        For i = 0 To thecolCount - 1
            With e.Item.Cells(i)
                .Style.Add("font-size", thisstyle.HbgFontSize.ToString())
                .Style.Add("color", thisstyle.HbgFontColor)
                If .Controls.Count > 0 Then
                    If String.Compare(.Controls(0).GetType.Name, "linkbutton", True) = 0 Or
                       String.Compare(.Controls(0).GetType.Name, "datagridlinkbutton", True) = 0 Then
                        DirectCast(.Controls(0), LinkButton).Style.Add("font-size", thisstyle.HbgFontSize.ToString())
                        DirectCast(.Controls(0), LinkButton).Style.Add("color", thisstyle.HbgFontColor)
                    ElseIf String.Compare(.Controls(0).GetType.Name, "HyperLink", True) = 0 Then
                        DirectCast(.Controls(0), HyperLink).Style.Add("font-size", thisstyle.HbgFontSize.ToString())
                        DirectCast(.Controls(0), HyperLink).Style.Add("color", thisstyle.HbgFontColor)
                    End If
                End If
            End With
        Next

        ' Items without a DataItem are the header and footer; they get the header font and, when
        ' wrapping is off, nowrap cells.
        If e.Item.DataItem Is Nothing Then
            thecolCount = e.Item.Cells.Count
            For i = 0 To thecolCount - 1
                With e.Item.Cells(i)
                    .Style.Add("font-size", thisstyle.thbgFontSize.ToString())
                    .Style.Add("color", thisstyle.thbgFontColor)
                    If .Controls.Count > 0 Then
                        If String.Compare(.Controls(0).GetType.Name, "linkbutton", True) = 0 Or
                           String.Compare(.Controls(0).GetType.Name, "datagridlinkbutton", True) = 0 Then
                            DirectCast(.Controls(0), LinkButton).Style.Add("font-size", thisstyle.thbgFontSize.ToString())
                            DirectCast(.Controls(0), LinkButton).Style.Add("color", thisstyle.thbgFontColor)
                        ElseIf String.Compare(.Controls(0).GetType.Name, "HyperLink", True) = 0 Then
                            DirectCast(.Controls(0), HyperLink).Style.Add("font-size", thisstyle.thbgFontSize.ToString())
                            DirectCast(.Controls(0), HyperLink).Style.Add("color", thisstyle.thbgFontColor)
                        End If
                    End If
                End With
            Next
            If Not mbStyleWrap Then
                thecolCount = e.Item.Cells.Count
                For i = 0 To thecolCount - 1
                    With e.Item.Cells(i)
                        .Attributes.Remove("nowrap")
                        .Attributes.Add("nowrap", "nowrap")
                    End With
                Next
            End If
            Exit Sub
        Else
            ' end of the building header---
            thecolCount = e.Item.Cells.Count
            Dim strCellText As String
            ' Only data cells are changed; cell i maps to data column i minus the fixed column
            ' count.
            For i = miFixCol To thecolCount - 1
                If Not e.Item.Cells(i).Visible Then Continue For
                strCellText = e.Item.Cells(i).Text.Trim
                If strCellText = "" Then Continue For
                If IsDate(strCellText) Then
                    ' Only values from DateTime columns are formatted: an OLE Automation value of
                    ' zero or below is blanked, and midnight times show just the short date.
                    If e.Item.DataItem(CInt(i - miFixCol)).GetType().ToString.ToLower = "system.datetime" Then
                        If CDate(strCellText).ToOADate <= 0 Then
                            e.Item.Cells(i).Text = ""
                            Continue For
                        Else
                            If Hour(CDate(strCellText)) = 0 AndAlso Minute(CDate(strCellText)) = 0 AndAlso Second(CDate(strCellText)) = 0 Then
                                e.Item.Cells(i).Text = CDate(strCellText).ToShortDateString
                            End If
                            Continue For
                        End If
                    End If
                End If
                ' For example with mIMaxLen 50, a 60-character value becomes its first 50
                ' characters plus " ...".
                If Len(strCellText) > mIMaxLen And mIMaxLen > 0 Then
                    e.Item.Cells(i).Text = Left(strCellText, mIMaxLen) & " ..."
                End If
            Next
            Dim byteLen As Integer = 0
            Dim encode As System.Text.Encoding
            ' Sums the byte length of every cell's text in the system default encoding; showGrid
            ' takes the largest of these values.
            For i = 0 To thecolCount - 1
                encode = System.Text.Encoding.Default
                byteLen += encode.GetByteCount(CStr(e.Item.Cells.Item(i).Text))
            Next
            varrayList.Add(byteLen.ToString())


            If thisstyle.turnflag <> "1" Then
                SetGridBgColorOnMouseover(e.Item, thisstyle.thselBgColor, thisstyle.thoverColor, thisstyle.thoutColor)
            End If
        End If
    End Sub

    ''' <summary>
    ''' A newly selected row needs new detail grids, so the whole grid is rebuilt.
    ''' </summary>
    Private Sub dbGrid1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dbGrid1.SelectedIndexChanged
        setDbGrid()
    End Sub

    ''' <summary>
    ''' Opens the condition page, which returns to this list through aepUrl.
    ''' </summary>
    Private Sub btnGotoCond_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnGotoCond.Click
        Response.Redirect("../Appfunc/dataCond.aspx?aepUrl=" & aepUrl)
    End Sub
End Class
