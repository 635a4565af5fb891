' Shows finished work items in a paged, sortable main grid with per-row commands. With no template
' id they come from the work-item list for the user; with a template id they are that template's
' finished records, plus one extra grid per detail table for the selected row. setDbGrid is the
' central routine: it reads sort and page state from ViewState, fetches a recordset and hands it
' to showGrid to bind dbGrid1. adjustMenu then trims the command links, and newDetailTable adds
' the detail grids to panelMain. Session carries tid, repref and DataCond between pages, while
' ViewState carries paging, sorting and the column positions in thisColIndex. On postback
' Page_Load rebuilds the dynamic links and detail grids so their events fire, and
' Page_LoadComplete renders again after the event handlers have run.
Imports ESCore
Imports ESCommon
Imports ESSa10
Imports System.Collections
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports ESWeb10.ESWeb10.inc

Partial Public Class Appfunc_haveDone
    Inherits ESBasePage

    ''' <summary>
    ''' The page's own relative URL, passed as the return address when redirecting to main.aspx or
    ''' dataCond.aspx.
    ''' </summary>
    Private aepUrl As String
    ''' <summary>
    ''' Order field and order type filled by publicCls.getOrderInfo from a stored sort expression.
    ''' They are shared: newDetailTable overwrites them with each detail grid's own sort before its
    ''' query.
    ''' </summary>
    Private msOrdByFld As String = ""
    Private miOrdBy As Long = 0
    ''' <summary>
    ''' When the noCopy setting is 1, the open link runs window.open from an onclick instead of
    ''' carrying a plain href.
    ''' </summary>
    Private miNoCopy As Integer = 0
    ''' <summary>
    ''' Displayed cell text longer than this is cut to this many characters plus " ..."; a value of
    ''' 0 or less turns truncation off.
    ''' </summary>
    Private mIMaxLen As Integer = 50
    ''' <summary>
    ''' True when the HeaderStyleWrap setting is 0; when False, every header cell gets a nowrap
    ''' attribute in grid_itemDataBound.
    ''' </summary>
    Private mbStyleWrap As Boolean = False
    ''' <summary>
    ''' Count of leading command columns in dbGrid1 (the six colHeader entries). A recordset field
    ''' at position k is found in cell k + miFixCol, which is why every thisColIndex lookup adds it.
    ''' </summary>
    Private miFixCol As Integer = 6
    ''' <summary>
    ''' Template id taken from Session("tid"); 0 selects the work-item list path in setDbGrid, and
    ''' any other value selects the template-table path.
    ''' </summary>
    Private miTid As Integer = 0
    Private varrayList As New ArrayList
    ''' <summary>
    ''' Keyed by lowercased grid ID; holds the largest byte weight of any data row seen while
    ''' binding that grid, which SetGridWrapOrNo uses to decide wrapping.
    ''' </summary>
    Private m_hMaxCharCount As New Hashtable
    ''' <summary>
    ''' Comma list of hidden column positions for the grid currently being bound, set just before
    ''' DataBind so grid_itemDataBound can skip those columns when weighing rows.
    ''' </summary>
    Private m_sHiddenCols As String = ""
#Region "Page Command"
    ''' <summary>
    ''' Grid style settings read from Session("GridStyleStructure") on every load; page size,
    ''' colours, font sizes and flags all come from here.
    ''' </summary>
    Private thisstyle As styleInfo
    ''' <summary>
    ''' Tables of the current template as filled by ESVbPub.getTabs_: item 1 feeds the main grid and
    ''' items 2 onward are detail tables.
    ''' </summary>
    Private m_oTabs As ESxlTables = New ESxlTables
    ''' <summary>
    ''' Positions of system fields (work item, record, lock state, and so on) within the main
    ''' recordset. It is saved to ViewState in showGrid so postbacks can find the same cells again.
    ''' </summary>
    Private thisColIndex As colIndex
#End Region

    ''' <summary>
    ''' Derives the pager from ViewState. The current page shown is the zero-based index plus one,
    ''' and label and button pairs swap at either end. For example, index 0 with PageCount 1 shows
    ''' all four ends as plain labels. The comparisons of label text with numbers rely on VB's
    ''' late-bound conversion.
    ''' </summary>
    Sub ShowButton()
        btnGo.Visible = True
        lblCurPage.Text = CStr(ViewState("CurrentPageIndex") + 1)
        lblPageNum.Text = Me.ViewState("PageCount")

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
    End Sub   'ShowButton

    ''' <summary>
    ''' Sort handler attached to each detail grid in newDetailTable. The ViewState key "sort" plus
    ''' the grid id matches the "sortdbGrid" plus table id key that newDetailTable reads, because
    ''' those grids are named "dbGrid" plus the table id.
    ''' </summary>
    Sub dataGridSort(ByVal sender As Object, ByVal e As DataGridSortCommandEventArgs)
        Dim sSortExp As String = ViewState("sort" & sender.id)
        Dim sSortOrd As String
        ' An empty or direction-less stored expression starts at ascending. Otherwise a click on
        ' the same field flips the direction ("name asc" becomes "name desc" and back), and a
        ' click on a different field starts that field at ascending.
        If (sSortExp.ToLower.IndexOf(" desc") = -1 And sSortExp.ToLower.IndexOf(" asc") = -1) Then
            sSortOrd = " asc"
        Else
            Dim sFldName As String = sSortExp.Substring(0, sSortExp.IndexOf(" "))
            If sFldName = e.SortExpression Then
                If sSortExp.ToLower.IndexOf(" asc") = -1 Then
                    sSortOrd = " asc"
                Else
                    sSortOrd = " desc"
                End If
            Else
                sSortOrd = " asc"
            End If
        End If
        ViewState("sort" & sender.id) = e.SortExpression + sSortOrd
        ' The whole page is rebuilt so the detail grid is queried again with the new order.
        setDbGrid()
    End Sub

    ''' <summary>
    ''' Clamps the typed page number into 1..PageCount before storing it zero-based. For example,
    ''' with PageCount 4, typing 9 shows page 4 and stores index 3, and non-numeric text becomes
    ''' page 1.
    ''' </summary>
    Private Sub btnGo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGo.Click

        If Not (IsNumeric(txtCurPage.Text)) Then
            txtCurPage.Text = 1
        End If


        If txtCurPage.Text > ViewState("PageCount") Then
            txtCurPage.Text = ViewState("PageCount")
        Else
            If txtCurPage.Text < 1 Then
                txtCurPage.Text = 1
            End If
        End If

        Me.ViewState("CurrentPageIndex") = txtCurPage.Text - 1

        setDbGrid()
    End Sub

    ''' <summary>
    ''' Moves the one-based page held in lblCurPage; text arithmetic relies on VB string-to-number
    ''' conversion. No clamping is done here: ShowButton hides the buttons at the ends, and showGrid
    ''' pulls an index past PageCount back to the last page.
    ''' </summary>
    Sub PageChange(ByVal sender As Object, ByVal e As CommandEventArgs)
        Dim arg As String = e.CommandArgument.ToString().ToLower()
        If arg = "first" Then
            lblCurPage.Text = 1
        Else
            If arg = "pre" Then
                lblCurPage.Text -= 1
            ElseIf arg = "next" Then
                lblCurPage.Text += 1
            ElseIf arg = "last" Then
                lblCurPage.Text = Me.ViewState("PageCount")
            End If
        End If

        Me.ViewState("CurrentPageIndex") = lblCurPage.Text - 1

        setDbGrid()
    End Sub

    ''' <summary>
    ''' Restores the saved column positions as early as possible so later handlers can index row
    ''' cells.
    ''' </summary>
    Protected Sub Page_Init1(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Init
        If Not (ViewState("thisColIndex") Is Nothing) Then
            Me.thisColIndex = CType(ViewState("thisColIndex"), colIndex)
        End If
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        aepUrl = "../Appfunc/haveDone.aspx"
        ' Without a session connection the page reports an error and stops before any grid work.
        If Session("conn") Is Nothing Then
            errWindow.errDebug(Me, 3859, mRm.GetString("S00272"), True)
            If Not mRm Is Nothing Then
                Me.Page.DataBind()
            End If
            Exit Sub
        End If
        ' Display settings from the application's settings, each with its default when absent.
        miNoCopy = WebPubFunc.GetSettings("noCopy", 0)

        mIMaxLen = WebPubFunc.GetSettings("dataMaxLen", 50)
        mbStyleWrap = (WebPubFunc.GetSettings("HeaderStyleWrap", 0) = 0)
        thisstyle = CType(Session("GridStyleStructure"), styleInfo)
        ' The delete-process links that adjustMenu adds are made again (on the columns of the last render), so that the
        ' one clicked gets its postback.
        If Page.IsPostBack AndAlso ViewState("thisColIndex") IsNot Nothing Then
            thisColIndex = ViewState("thisColIndex")
            adjustMenu()
            ' So are the detail grids of the chosen row, so that a click on one's column header raises its SortCommand.
            miTid = Session("tid")
            If miTid <> 0 AndAlso dbGrid1.SelectedItem IsNot Nothing Then
                Dim oTabs As ESxlTables = New ESxlTables
                If ESVbPub.getTabs_(Me, oTabs, thisConn, CStr(Session("repref")), miTid) Then
                    ' Index 1 is the main table, so only tables 2 onward become detail grids.
                    For i As Integer = 2 To oTabs.Count
                        newDetailTable(oTabs.Item(i), dbGrid1.SelectedItem.Cells(thisColIndex.rcId + miFixCol).Text, dbGrid1.SelectedItem.Cells(thisColIndex.wiId + miFixCol).Text, _
                                CESEnum_wiState.wiState_done, CInt(dbGrid1.SelectedItem.Cells(thisColIndex.state1 + miFixCol).Text))
                    Next
                End If
                PubWeb.ReleaseComObject(oTabs)
            End If
        End If

        ' First request only: the page index starts at 0, and tid and repref come from the query
        ' string unless the page was reached from the condition page (ifHasCond set). In that case
        ' the session values from before are kept.
        If (Not Page.IsPostBack) Then
            If Not mRm Is Nothing Then
                Me.Page.DataBind()
            End If
            Me.ViewState("CurrentPageIndex") = 0
            Me.ViewState("ifHasCond") = Request.QueryString("ifHasCond")
            If Me.ViewState("ifHasCond") = "" Then
                If Not Request.QueryString("tid") Is Nothing Then
                    Session("tid") = Request.QueryString("tid")
                Else
                    Session("tid") = "0"
                End If

                If Not Request.QueryString("repref") Is Nothing Then
                    Session("repref") = Request.QueryString("repref")
                Else
                    Session("repref") = ""
                End If

            End If
            publicCls.SaveGrpFilterToSession(Me, Request)

            ' Any value other than "1" drops a stored query condition, so a fresh visit does not
            ' reuse an old filter.
            If (Me.ViewState("ifHasCond") <> "1") Then
                Session("DataCond") = ""
            End If

            ' An empty sort expression means the main grid starts in the default order.
            ViewState("sortdbGrid1") = ""
            setDbGrid()
        End If
        'Put user code to initialize the page here
    End Sub

    ''' <summary>
    ''' Fetches one page of finished items and renders it. On success it binds dbGrid1, adjusts the
    ''' command links and adds detail grids. Every failure or empty result ends at Init_error, which
    ''' hides the grid and resets paging to a single empty page.
    ''' </summary>
    Public Sub setDbGrid()

        Dim uOption As ESSa10.CESType_UserOption
        Dim i As Integer
        Dim rowCount As Integer
        Dim sHiddenCols As String = ""
        Dim oTab As ESxlTable
        Dim iTabCount As Integer
        Dim iColumn As Integer
        Dim ComFilter As String

        Dim sShowField As String
        Dim iCol As Integer
        Dim OpenCondition As String

        Dim sOrderBy As String
        Dim wi As ESCore.ESWorkItems
        Dim rs As ESCommon.IRecordset
        Dim mi_pageSize As Integer

        Dim lRowCount As Long = -1

        rowCount = 0

        sOrderBy = ViewState("sortdbGrid1")
        ' Splits the stored main-grid sort expression into msOrdByFld and miOrdBy for the queries
        ' below.
        publicCls.getOrderInfo(sOrderBy, msOrdByFld, miOrdBy)


        If Not Session("tid") Is Nothing Then
            miTid = Session("tid")
        End If

        Dim sRepRef As String = ""
        Dim iRecordCount As Integer

        sRepRef = Session("repref")
        ' Loads the template's tables into m_oTabs; failure to load them shows the empty state.
        If Not ESVbPub.getTabs_(Me, m_oTabs, thisConn, sRepRef, miTid) Then
            GoTo Init_error
        End If

        ' The detail column is hidden unless a template with more than one table is shown.
        dbGrid1.Columns(0).Visible = False
        mi_pageSize = thisstyle.pageSize
        iRecordCount = 0
        Dim wiState As ESCore.CESEnum_wiState
        wiState = ESCore.CESEnum_wiState.wiState_done

        If miTid = 0 Then
            sShowField = ESVbPub.GetShowField(Me, thisConn, "works")
            ComFilter = publicCls.getComFilter(thisConn, Me, False, uOption)
            ' "no" from the filter builder ends the method at once, leaving the grid as it was.
            If ComFilter = "no" Then
                Exit Sub
            End If
            wi = New ESWorkItems
            wi.connect(thisConn.m_state)

            ' The page number passed is one-based, hence the +1 on the stored zero-based index;
            ' the total count comes back through iRecordCount.
            rs = wi.GetList(thisConn.m_state.userId, wiState, Nothing,
                                     mi_pageSize, ViewState("CurrentPageIndex") + 1, sShowField, msOrdByFld, _
                                     CType(miOrdBy, ESCommon.CESEnum_OrdType), thisConn.replacerId, iRecordCount, ComFilter, "", 0)
            If wi.errNumber <> 0 Then
                errWindow.errDebug(Me, wi.errNumber - vbObjectError, wi.errDescription, True)
                GoTo Init_error
            End If
            ' An empty later page (for example after its last item was removed) steps back one
            ' page and renders again. An empty first page falls through to the EOF test after the
            ' If and so to Init_error.
            If rs.EOF AndAlso ViewState("CurrentPageIndex") > 0 Then
                ViewState("CurrentPageIndex") = ViewState("CurrentPageIndex") - 1
                setDbGrid()
                Exit Sub
            End If
        Else
            '''根据查询条件获取数据列表 
            Dim sCond As String = ""
            ' Only a condition arriving from the condition page is applied; its field names are
            ' replaced so the text can be used as an executable filter.
            If Me.ViewState("ifHasCond") = "1" Then
                '替换查询条件中的字段，返回可执行的sql
                sCond = m_oTabs.ReplaceFilterFlds(Session("DataCond"), False)
                If m_oTabs.errNumber <> 0 Then
                    errWindow.errDebug(Me, m_oTabs.errNumber - vbObjectError, m_oTabs.errDescription, True)
                    GoTo Init_error
                End If
            End If

            '显示字段
            sShowField = ESVbPub.GetShowField(Me, thisConn, "work")

            Dim ComFilterXml As String = publicCls.getComFilterXml(thisConn, Me)
            If ComFilterXml = "no" Then
                Exit Sub
            End If
            Dim t As ESCore.ESxlTable = m_oTabs.Item(1)
            ' Reads only finished, normal-state records of the template's main table for this
            ' page, with the same sort and paging as the work-item path; sHiddenCols is passed in
            ' to receive hidden column positions.
            rs = t.GetData(thisConn.m_state.userId, ComFilterXml, "", miTid, mi_pageSize, ViewState("CurrentPageIndex") + 1, _
                                    sCond, sShowField, CESEnum_wiState.wiState_done, ESCore.CESEnum_wiState1.wiState1_normal, _
                                    "", sHiddenCols, msOrdByFld, CType(miOrdBy, ESCommon.CESEnum_OrdType), iRecordCount, "")
            If t.errNumber <> 0 Then
                errWindow.errDebug(Me, t.errNumber - vbObjectError, t.errDescription, True)
                GoTo Init_error
            End If
            ' On the first page both empty-result paths end at Init_error: this one explicitly, and
            ' the tid 0 path through the EOF test below. On a later page the previous page is tried.
            If rs.EOF OrElse rs.BOF Then
                If ViewState("CurrentPageIndex") > 0 Then
                    ViewState("CurrentPageIndex") = ViewState("CurrentPageIndex") - 1
                    setDbGrid()
                    Exit Sub
                End If
                rs = Nothing
                GoTo Init_error
            End If

            ' A multi-table template shows the detail column so a row can be chosen to see its
            ' detail tables.
            If m_oTabs.Count > 1 Then
                dbGrid1.Columns(0).Visible = True
            End If
        End If

        If Not rs.EOF Then
            ' A zero count from the query is replaced by the recordset's own total so paging still
            ' works.
            If iRecordCount = 0 Then
                iRecordCount = rs.TotalCount
            End If
            dbGrid1.Visible = True
            ' showGrid also saves thisColIndex and sets PageCount, which adjustMenu and the
            ' detail-grid code below depend on.
            showGrid(dbGrid1, rs, sHiddenCols, iRecordCount)

            '''初始化按钮文字等
            adjustMenu()

            ' Detail grids from a previous render (including those rebuilt in Page_Load) are
            ' removed before new ones are added, so each table appears once.
            If panelMain.Controls.Count > 0 Then
                panelMain.Controls.Clear()
            End If
            If m_oTabs.Count > 1 Then   ''' 多表单联合
                ' Detail tables need a selected row; showGrid selects row 0 when none is, so this
                ' normally has one.
                If miTid <> 0 And m_oTabs.Count > 1 Then    ''' 不是默认表，并且有多个表单，这时一定有关联表单
                    If dbGrid1.SelectedItem Is Nothing Then
                        GoTo Init_error
                    End If
                    For iTabCount = 2 To m_oTabs.Count
                        oTab = m_oTabs.Item(iTabCount)
                        newDetailTable(oTab, dbGrid1.SelectedItem.Cells(thisColIndex.rcId + miFixCol).Text, _
                                dbGrid1.SelectedItem.Cells(thisColIndex.wiId + miFixCol).Text, CESEnum_wiState.wiState_done, _
                                CInt(dbGrid1.SelectedItem.Cells(thisColIndex.state1 + miFixCol).Text))
                    Next
                End If
            End If
            Exit Sub
        End If

' Shared empty state: one page, index 0, zero records, pager redrawn and no detail grids.
Init_error:
        dbGrid1.Visible = False
        lblRecordNum.Text = 0
        ViewState("PageCount") = 1
        ViewState("CurrentPageIndex") = 0
        ShowButton()
        If panelMain.Controls.Count > 0 Then
            panelMain.Controls.Clear()
        End If

    End Sub 'setDbGrid

    ''' <summary>
    ''' Cell positions of the six fixed command columns at the left of dbGrid1, in the order they
    ''' are captioned in showGrid.
    ''' </summary>
    Enum colHeader
        detail = 0
        proc = 1
        open = 2
        redo = 3
        undo = 4
        delete = 5
    End Enum

    ''' <summary>
    ''' Decides per row which command links stay, then shows a fixed column only when at least one
    ''' row kept its link. It reads the rendered table rows directly, so it must run after showGrid
    ''' has bound dbGrid1 and saved thisColIndex.
    ''' </summary>
    Public Sub adjustMenu()

        If dbGrid1.Items.Count = 0 Then
            Exit Sub
        End If

        Dim lastCol As Integer
        Dim bHasProcCol As Boolean
        Dim bHasRedoCol As Boolean
        Dim bHasUndoCol As Boolean
        Dim bHasDeleteCol As Boolean
        Dim bCanDelProc As Boolean
        Dim lockState As Integer = -1
        Dim lockDeleteState As Object = -1

        bHasProcCol = False
        bHasRedoCol = False
        bHasUndoCol = False
        bHasDeleteCol = False

        ' The grid's child table holds all its rows, including header and footer; only item,
        ' alternating and selected rows are changed below.
        For Each item As TableRow In dbGrid1.Controls(0).Controls
            ' The last cell holds the extra delProc column that showGrid adds for process
            ' administrators when work items are present.
            If (thisColIndex.wiId > 0 And thisConn.m_login.isProcessAdmin) Then
                '' 只有处理流程的管理员（isProcessAdmin），才会有删除棍子任务的权限
                lastCol = item.Cells.Count - 1
            End If
            If (CType(item, DataGridItem).ItemType = ListItemType.Item Or CType(item, DataGridItem).ItemType = ListItemType.AlternatingItem Or CType(item, DataGridItem).ItemType = ListItemType.SelectedItem) Then
                Dim bProc As Boolean = False
                Dim bRedo As Boolean = False
                Dim bUndo As Boolean = False
                Dim bDel As Boolean = False

                lockState = item.Cells(thisColIndex.lockState + miFixCol).Text
                lockDeleteState = item.Cells(thisColIndex.lockDeleteState + miFixCol).Text

                ' A DataGrid renders an empty cell as "&nbsp;", so that value also counts as
                ' having no work item.
                Dim bHasWi As Boolean = If(item.Cells(thisColIndex.wiId + miFixCol).Text = "" OrElse item.Cells(thisColIndex.wiId + miFixCol).Text = "&nbsp;", False, True)
                ' Lock states 0, 3 and 4 allow actions, and a lock-delete state of 0 is also
                ' needed for redo, undo, delete or the delete-process link.
                Dim bHasState As Boolean = If(lockState = 0 OrElse lockState = 3 OrElse lockState = 4, True, False)

                Dim bHasDeleteState As Boolean = If(bHasState = True AndAlso lockDeleteState = 0, True, False)
                bProc = bHasWi
                ' Rules by example: a row with a work item, lock state 3, lock-delete state 0 and
                ' isFirst "2" keeps proc, redo, undo and delete. A row without a work item, lock
                ' state 0, lock-delete state 0 and CanDelete "1" keeps only delete.
                If Not bHasWi Then
                    If bHasDeleteState Then
                        bDel = (If(item.Cells(thisColIndex.CanDelete + miFixCol).Text = 0, False, True))
                    End If
                ElseIf bHasWi Then
                    If bHasDeleteState Then
                        bRedo = True
                        bUndo = True
                        If item.Cells(thisColIndex.isFirst + miFixCol).Text = "2" Then
                            bDel = True
                        End If

                    End If
                End If
                ' The delete-process link needs both a work item and the process administrator
                ' flag.
                bCanDelProc = ((bHasWi And thisConn.m_login.isProcessAdmin) <> 0)

                If bCanDelProc Then
                    If bHasDeleteState Then
                        ' Every link shares the server ID "delProc" inside its own row's naming
                        ' container. The separate client id attribute carries the row index so
                        ' each one can be told apart in the page.
                        Dim LinkButton As New LinkButton With {.ID = "delProc"}
                        LinkButton.Attributes.Add("id", "delProc" & CType(item, DataGridItem).ItemIndex.ToString)
                        LinkButton.Text = mRm.GetString("S00307")

                        LinkButton.CommandName = "delProc"
                        LinkButton.Attributes.Add("onclick", "javascript:return confirm(""" & mRm.GetString("S00306") & """)")
                        With item.Cells(lastCol).Controls
                            .Clear()
                            .Add(LinkButton)
                        End With
                        With item.Cells(lastCol).Controls
                            .Clear()
                            .Add(LinkButton)
                        End With
                    End If
                End If

                ' The delete-process cell stays in the page but hidden, so its link can still post
                ' back.
                If lastCol > 0 Then
                    item.Cells(lastCol).Style.Add("display", "none")
                End If

                ' Clearing controls empties a single cell; the matching column only disappears
                ' below when no row needed it.
                If Not bProc Then
                    item.Cells(colHeader.proc).Controls.Clear()
                Else
                    bHasProcCol = True
                End If
                If Not bRedo Then
                    item.Cells(colHeader.redo).Controls.Clear()
                Else
                    bHasRedoCol = True
                End If
                If Not bUndo Then
                    item.Cells(colHeader.undo).Controls.Clear()
                Else
                    bHasUndoCol = True
                End If

                If Not bDel Then
                    item.Cells(colHeader.delete).Controls.Clear()
                Else
                    bHasDeleteCol = True
                End If
            End If
        Next item

        dbGrid1.Columns(colHeader.proc).Visible = bHasProcCol
        dbGrid1.Columns(colHeader.redo).Visible = bHasRedoCol
        dbGrid1.Columns(colHeader.undo).Visible = bHasUndoCol
        dbGrid1.Columns(colHeader.delete).Visible = bHasDeleteCol

    End Sub

    ''' <summary>
    ''' Copies the recordset into a DataTable, sets captions, paging and style, and binds the grid.
    ''' It also records column positions in ViewState and then hides the system columns. Any
    ''' exception during binding reports the error and resets the pager to one empty page.
    ''' </summary>
    Private Sub showGrid(ByVal g As DataGrid, ByRef rs As ESCommon.IRecordset, ByVal hiddenCols As String, ByVal rowCount As Integer)
        Dim j, i As Integer
        Dim sField As String = ""
        Dim sColumn As String = ""
        Dim colList As New ArrayList
        Dim sHiddenCols As String = ""
        Dim msg As String


        Dim dataTable As DataTable
        Dim dataView As DataView
        Dim pageSize, pageCount, CurrentPageIndex As Integer
        If (rs.EOF = True) Then
            Exit Sub
        End If
        Try
            ' The hidden-column list and the thisColIndex positions come from the recordset, and
            ' the positions are saved at once so adjustMenu and postbacks can find the system
            ' cells.
            sHiddenCols = ESVbPub.GetHiddenCols([rs], [thisColIndex], hiddenCols, True, [rowCount])
            ViewState("thisColIndex") = thisColIndex

            dataTable = New DataTable
            For j = 0 To rs.FieldCount - 1
                sField = rs.FieldName(CShort(j))
                ' The template of a row (the open link's repref when the list is not one template's).
                If sField.ToLower = "_rtid" Then ViewState("RepRefColIndex") = j
                dataTable.Columns.Add(sField)
                dataTable.Columns(dataTable.Columns.Count - 1).AllowDBNull = True
                ' Date fields are typed so grid_itemDataBound can recognise them when shortening
                ' midnight times.
                If rs.FieldType(j) = ESCommon.CESEnum_DataType.DATA_TYPE_DATETIME Then
                    dataTable.Columns(dataTable.Columns.Count - 1).DataType = System.Type.GetType("System.DateTime")
                End If
            Next

            ' The proc column's link takes its value from the _wiId field, and process
            ' administrators get an extra empty delProc column for adjustMenu's link.
            If (thisColIndex.wiId > 0) Then
                CType(g.Columns(colHeader.proc), System.Web.UI.WebControls.HyperLinkColumn).DataNavigateUrlField = "_wiId"
                If (thisConn.m_login.isProcessAdmin <> 0) Then
                    '只有处理流程的管理员（isProcessAdmin），才会有删除棍子任务的权限
                    dataTable.Columns.Add("delProc")
                End If
            End If

            pageSize = thisstyle.pageSize
            lblRecordNum.Text = rowCount
            ' PageCount is the rounded-up ratio of records to page size, never below 1. For
            ' example, 45 records with page size 20 give 3 pages, and 0 records give 1. An index
            ' past the end is pulled back to the last page.
            ViewState("PageCount") = Math.Max(1, Math.Ceiling(CDbl(lblRecordNum.Text) / pageSize))
            If ViewState("CurrentPageIndex") + 1 > ViewState("PageCount") Then
                ViewState("CurrentPageIndex") = ViewState("PageCount") - 1
            End If
            i = 0
            ' Rows are copied by position, so DataTable column j matches recordset field j.
            While rs.EOF = False And rs.BOF = False
                Dim dRow As DataRow
                dRow = dataTable.NewRow
                For j = 0 To rs.FieldCount - 1
                    Dim value As Object = rs.Fields(j)
                    dRow(j) = value
                Next
                dataTable.Rows.Add(dRow)
                Call rs.moveNext()
                i = i + 1
            End While

            dataView = New DataView(dataTable)

            With g

                ' Captions for fixed columns 0 to 5 are set relative to j = 2.
                j = 2

                CType(g.Columns(j - 2), System.Web.UI.WebControls.ButtonColumn).Text = mRm.GetString("S00086")
                CType(g.Columns(j - 1), System.Web.UI.WebControls.HyperLinkColumn).Text = mRm.GetString("S00274")
                CType(g.Columns(j), System.Web.UI.WebControls.ButtonColumn).Text = mRm.GetString("S00047")
                CType(g.Columns(j + 1), System.Web.UI.WebControls.ButtonColumn).Text = mRm.GetString("S00089")
                CType(g.Columns(j + 2), System.Web.UI.WebControls.ButtonColumn).Text = mRm.GetString("S00644")
                CType(g.Columns(j + 3), System.Web.UI.WebControls.ButtonColumn).Text = mRm.GetString("S00087")
                publicCls.DataStyleSet(g, thisstyle)

                .DataSource = dataView
                .PageSize = pageSize

                ' grid_itemDataBound runs alongside dbGrid1_ItemDataBound for this grid during
                ' DataBind.
                AddHandler g.ItemDataBound, AddressOf grid_itemDataBound

                ' The weight counter is reset before DataBind, grid_itemDataBound raises it row by
                ' row, and the result is read right after DataBind.
                publicCls.InitMaxCharCount(m_hMaxCharCount, .ID)

                m_sHiddenCols = sHiddenCols

                .DataBind()

                publicCls.SetGridWrapOrNo(g, thisstyle, CInt(m_hMaxCharCount(.ID.ToLower)))

                If (.AllowSorting) Then
                    publicCls.setGridHeaderText(g, CStr(ViewState("sortdbGrid1")))
                End If
                .Attributes.Add("style", _
                    "border:1px;margin-top: 20px;margin-left: 20px;margin-bottom: 10px;border-top:1px #666 solid;border-right:1px #666 solid;border-left:1px #666 solid;")
            End With
        Catch ex As System.Xml.XmlException
            errWindow.errDebug(Me, ex.LineNumber, ex.Message, True)
            lblRecordNum.Text = 0
            ViewState("PageCount") = 1
            ViewState("CurrentPageIndex") = 0
            ShowButton()
            Exit Sub
        Catch ex As Exception
            errWindow.errDebug(Me, -3001, ex.Message, True)
            lblRecordNum.Text = 0
            ViewState("PageCount") = 1
            ViewState("CurrentPageIndex") = 0
            ShowButton()

            Exit Sub
        End Try


        Dim iColCount As Integer
        ' With turnflag "1" rows alternate between the two configured colours, so
        ' grid_itemDataBound does not add the mouse-over colouring.
        If thisstyle.turnflag = "1" Then
            iColCount = g.Items.Count
            For i = 0 To iColCount - 1
                If i Mod 2 = 0 Then
                    g.Items(i).BackColor = System.Drawing.Color.FromName(thisstyle.turnColor1)
                Else
                    g.Items(i).BackColor = System.Drawing.Color.FromName(thisstyle.turnColor2)
                End If
            Next
        End If


        ShowButton()

        ' Row 0 becomes the selection when none exists or the old one is past the rows of this
        ' page, so detail grids always have a row to follow.
        If g.SelectedIndex = -1 And g.Items.Count > 0 Then
            g.SelectedIndex = 0
        End If
        If g.SelectedIndex > g.Items.Count - 1 Then
            g.SelectedIndex = 0
        End If

        ' System columns listed in sHiddenCols are hidden last, after all binding work.
        ESVbPub.setGridHiddenCols(g, sHiddenCols, 0, False)

    End Sub

    '创建表单的详细信息
    Public Sub newDetailTable(ByVal Tab As ESCore.ESxlTable, ByVal rcId As String, ByVal wiId As String, ByVal state As ESCore.CESEnum_wiState, ByVal state1 As ESCore.CESEnum_wiState1)
        Dim dataTable As DataTable
        Dim dataView As DataView
        Dim iColumn As Integer

        Dim lblTab As New Label
        With lblTab
            .ID = "lbl" & Tab.Id
            .Text = "[ " & IIf(Tab.Alias <> "", Tab.Alias, Tab.Name) & " ]"
            .Font.Bold = True
            .Attributes.Add("align", "left")
            .ForeColor = System.Drawing.Color.FromName("#FF9900")
            .Style.Add("margin-left", "40px")
        End With
        panelMain.Controls.Add(lblTab)

        Dim m_DBGrid As New DataGrid

        ' Each detail table keeps its own sort under "sortdbGrid" plus its id, the same key
        ' dataGridSort writes for grid "dbGrid" plus that id.
        If (ViewState("sortdbGrid" & Tab.Id) Is Nothing) Then
            ViewState("sortdbGrid" & Tab.Id) = ""
        End If

        Dim sOrderBy As String = ViewState("sortdbGrid" & Tab.Id)

        publicCls.getOrderInfo(sOrderBy, msOrdByFld, miOrdBy)

        Dim sHiddenCols As String = ""

        Dim msg As String
        ' Page size 0 and page 1 are passed, and rows are limited by rcId and wiId, so the grid
        ' lists the related rows for the selected main row.
        Dim rs As ESCommon.IRecordset = Tab.GetData(thisConn.m_state.userId, Nothing, rcId, miTid, 0, 1, "", "", _
                    state, state1, wiId, sHiddenCols, msOrdByFld, CType(miOrdBy, ESCommon.CESEnum_OrdType), 0, "")
        If Tab.errNumber <> 0 Then
            errWindow.errDebug(Me, Tab.errNumber - vbObjectError, Tab.errDescription, True)
            dbGrid1.Visible = False
            If panelMain.Controls.Count > 0 Then
                panelMain.Controls.Clear()
            End If
            Exit Sub
        End If

        ' An empty detail table leaves no caption or grid behind.
        If rs.EOF = True OrElse rs.BOF = True Then
            panelMain.Controls.Remove(lblTab)

            Exit Sub
        End If

        dataTable = New DataTable
        For iColumn = 0 To rs.FieldCount - 1
            dataTable.Columns.Add(rs.FieldName(CShort(iColumn)))
            dataTable.Columns(dataTable.Columns.Count - 1).AllowDBNull = True
            ' Dates and numbers get typed columns; the values below are stored as strings and
            ' converted by the DataTable to the column type.
            If rs.FieldType(iColumn) = ESCommon.CESEnum_DataType.DATA_TYPE_DATETIME Then
                dataTable.Columns(dataTable.Columns.Count - 1).DataType = System.Type.GetType("System.DateTime")
            ElseIf rs.FieldType(iColumn) = ESCommon.CESEnum_DataType.DATA_TYPE_NUMERIC Then
                dataTable.Columns(dataTable.Columns.Count - 1).DataType = System.Type.GetType("System.Double")
            End If
        Next

        Dim dRow As DataRow
        Dim j As Object
        While rs.EOF = False And rs.BOF = False

            dRow = dataTable.NewRow
            For iColumn = 0 To rs.FieldCount - 1
                If (IsDBNull(rs.Fields(iColumn))) Then
                    dRow(iColumn) = DBNull.Value
                Else
                    dRow(iColumn) = rs.Fields(iColumn).ToString
                End If
            Next
            dataTable.Rows.Add(dRow)
            Call rs.moveNext()
        End While

        dataView = New DataView(dataTable)
        If (dataView.Count = 0) Then
            Exit Sub
        End If


        Try
            With m_DBGrid
                ' This ID ties the grid to its sort key, its weight entry in m_hMaxCharCount and
                ' the SortCommand routing on the next postback.
                .ID = "dbGrid" & Tab.Id
                .AllowPaging = False
                .AllowSorting = True
                .AutoGenerateColumns = True

                publicCls.DataStyleSet(m_DBGrid, thisstyle)

                .CellPadding = 3
                .CellSpacing = 0
                .BorderWidth = System.Web.UI.WebControls.Unit.Pixel(1)
                .Width = System.Web.UI.WebControls.Unit.Parse("96%")
                .DataSource = dataView
                AddHandler .ItemDataBound, AddressOf grid_itemDataBound

                '' 还没生成DataGrid呢，就计算出这个表单中哪个字段的内容最长
                publicCls.InitMaxCharCount(m_hMaxCharCount, .ID)

                m_sHiddenCols = sHiddenCols

                .DataBind()

                If (.AllowSorting) Then
                    publicCls.setGridHeaderText(m_DBGrid, CStr(ViewState("sortdbGrid" & Tab.Id)))
                End If
                ' The handler is attached on every build because the grid is recreated on each
                ' request.
                AddHandler .SortCommand, AddressOf dataGridSort

                .Attributes.Add("style", _
                    "margin-top: 5px;margin-bottom: 10px;margin-left:20px;border:1px;border-top:1px #666 solid;border-right:1px #666 solid;border-left:1px #666 solid;")

                publicCls.SetGridWrapOrNo(m_DBGrid, thisstyle, CInt(m_hMaxCharCount(.ID.ToLower)))


            End With
        Catch ex As Exception
            errWindow.errDebug(Me, -3001, ex.Message, True)
        End Try

        ' The grid is added even when styling or binding threw, after the error has been shown.
        panelMain.Controls.Add(m_DBGrid)

        ' Hidden columns for detail grids are worked out after binding and applied only when there
        ' are any.
        sHiddenCols = ESVbPub.GetHiddenCols([rs], [thisColIndex], sHiddenCols, False, 0)

        If sHiddenCols.Length > 0 Then
            ESVbPub.setGridHiddenCols(m_DBGrid, sHiddenCols, 0, False)
        End If


    End Sub 'newDetailTable


    ''' <summary>
    ''' Handles the row commands. Redo and undo both withdraw the work item through Undo; redo then
    ''' opens it for editing, while undo, delete and delete-process refresh the list and show a
    ''' client-side message box.
    ''' </summary>
    Private Sub dbGrid1_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles dbGrid1.ItemCommand
        Dim pm As ESM
        Dim wiId As String
        Dim redoScript As String
        Dim errMsg As String
        Dim unDoScript As String
        Dim delScript As String
        Dim rcId As String
        Dim delProcScript As String

        ' Reloaded here so the cell positions are known even if ViewState changed since Init.
        If Not (ViewState("thisColIndex") Is Nothing) Then
            Me.thisColIndex = CType(ViewState("thisColIndex"), colIndex)
        End If

        wiId = e.Item.Cells(thisColIndex.wiId + miFixCol).Text

        Dim iErr As Integer

        pm = New ESM
        ' Every command goes through this connected object; its errNumber and errDescription
        ' report why a call returned False.
        pm.connect(thisConn.m_state, "", 1)

        rcId = e.Item.Cells(thisColIndex.rcId + miFixCol).Text
        Select Case e.CommandName
            Case "redo", "undo"
                If Not pm.Undo(wiId, Nothing, Nothing, True, "", False, Nothing) Then
                    ' The fixed text is used only when the failed call reports no error number of
                    ' its own.
                    errMsg = "本工作项目下一步已处理，不能撤回。"
                    If pm.errNumber <> 0 Then
                        errMsg = pm.errDescription
                    End If
                    errWindow.errDebug(Me, pm.errNumber - vbObjectError, errMsg, True)
                    Exit Sub
                End If
                If e.CommandName = "redo" Then
                    ' Opens the withdrawn item editable (isReadOnly=0) with this page as the
                    ' return URL; Session("dowi") is set before the redirect.
                    redoScript = "main.aspx?repref=" & HttpUtility.UrlEncode(CStr(Session("repref"))) & "&rcId=" & HttpUtility.UrlEncode(rcId) & "&wiId=" & HttpUtility.UrlEncode(wiId) & "&aepUrl=" & aepUrl & "&tid=" & HttpUtility.UrlEncode(CStr(Session("tid"))) & "&isReadOnly=0"
                    Session("dowi") = True
                    Response.Redirect(redoScript)
                Else
                    setDbGrid()
                    ' The message is emitted as a VBScript MsgBox through errWindow.innerScript
                    ' once the list has been rebuilt.
                    unDoScript = "MsgBox space(5) & """ & mRm.GetString("S00188") & """ & space(15), vbInformation+vbOKOnly,""" & mRm.GetString("S00147") & """" & vbCr
                    errWindow.innerScript(Me, unDoScript, "vbscript", "showMsgClientScript", True, 0)
                End If
            Case "delete"
                ' Same flow as undo, but it calls RepearWorkItem and shows its own fixed fallback
                ' text on failure.
                If Not pm.RepearWorkItem(wiId, True, "") Then
                    errMsg = "本工作项目下一步已处理，不能删除。"
                    If pm.errNumber <> 0 Then
                        errMsg = pm.errDescription
                    End If

                    errWindow.errDebug(Me, pm.errNumber - vbObjectError, errMsg, True)
                    Exit Sub
                End If
                setDbGrid()
                delScript = "MsgBox space(5) & """ & mRm.GetString("S00188") & """ & space(15), vbInformation+vbOKOnly,""" & mRm.GetString("S00147") & """" & vbCr
                errWindow.innerScript(Me, delScript, "vbscript", "showMsgClientScript", True, 0)

            Case "delProc"
                ' Only the delete-process links built in adjustMenu carry this command, and those
                ' exist only for process administrators.
                If Not pm.DeleteProc(wiId, Nothing, Nothing) Then
                    errWindow.errDebug(Me, pm.errNumber - vbObjectError, pm.errDescription, True)
                    Exit Sub
                End If

                setDbGrid()
                delProcScript = "MsgBox space(5) & """ & mRm.GetString("S00348") & """ & space(15), vbInformation+vbOKOnly,""" & mRm.GetString("S00147") & """" & vbCr
                errWindow.innerScript(Me, delProcScript, "vbscript", "showMsgClientScript", True, 0)

        End Select

    End Sub 'dbGrid1_ItemCommand

#Region "main data_grid and detail_grid command"
    ''' <summary>
    ''' Changing the selected row renders again so the detail grids follow the new row.
    ''' </summary>
    Private Sub dbgrid1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dbGrid1.SelectedIndexChanged
        setDbGrid()
    End Sub

    ''' <summary>
    ''' On dbGrid1 the detail, proc, redo, undo and delete cells are hidden with display:none, and
    ''' the last cell of every row is hidden too. The hidden links still render, with the ids that
    ''' grid_itemDataBound gives them. This also applies to the header row.
    ''' </summary>
    Private Sub dbGrid1_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles dbGrid1.ItemDataBound
        If CType(sender, DataGrid).ID.ToLower = "dbgrid1" Then e.Item.Cells(5).Style.Add("display", "none")
        If CType(sender, DataGrid).ID.ToLower = "dbgrid1" Then e.Item.Cells(3).Style.Add("display", "none")
        If CType(sender, DataGrid).ID.ToLower = "dbgrid1" Then e.Item.Cells(4).Style.Add("display", "none")
        If CType(sender, DataGrid).ID.ToLower = "dbgrid1" Then e.Item.Cells(0).Style.Add("display", "none")
        If CType(sender, DataGrid).ID.ToLower = "dbgrid1" Then e.Item.Cells(1).Style.Add("display", "none")
        e.Item.Cells(e.Item.Cells.Count - 1).Style.Add("display", "none")

        If (e.Item.ItemType = ListItemType.AlternatingItem Or
            e.Item.ItemType = ListItemType.Item Or
            e.Item.ItemType = ListItemType.SelectedItem) Then
            ' Each action link asks for confirmation in the browser before posting back; these
            ' three casts expect a LinkButton as the first control of each cell.
            CType(e.Item.Cells(colHeader.redo).Controls(0), LinkButton).Attributes.Add("onclick", "javascript:return confirm(""" _
                & mRm.GetString("S00304") & """)")
            CType(e.Item.Cells(colHeader.undo).Controls(0), LinkButton).Attributes.Add("onclick", "javascript:return confirm(""" _
                & mRm.GetString("S00305") & """)")
            CType(e.Item.Cells(colHeader.delete).Controls(0), LinkButton).Attributes.Add("onclick", "javascript:return confirm(""" _
                & mRm.GetString("S00213") & """)")

            Dim aHrefPath As String
            ' The open link is read-only. Its repref is the session's, or, when that is empty, the
            ' row's _rtid cell, whose position showGrid saved in RepRefColIndex.
            aHrefPath = "main.aspx?repref=" & HttpUtility.UrlEncode(CStr(IIf(Session("repref") = "", e.Item.Cells(ViewState("RepRefColIndex") + miFixCol).Text,
                           Session("repref")))) & "&rcId=" & HttpUtility.UrlEncode(e.Item.Cells(thisColIndex.rcId + miFixCol).Text) &
                            "&wiId=" & HttpUtility.UrlEncode(e.Item.Cells(thisColIndex.wiId + miFixCol).Text) & "&flag=" & HttpUtility.UrlEncode(CStr(Session("flag"))) &
                            "&aepUrl=rcFrame.aspx&isReadOnly=1"

            ' With noCopy set to 1 the link opens a chromeless popup through script; otherwise it
            ' is a plain link opening a new tab.
            If miNoCopy = 1 Then
                With CType(e.Item.Cells(colHeader.open).Controls(0), LinkButton).Attributes
                    .Remove("href")
                    .Add("href", "#")
                    .Remove("target")
                    .Add("target", "_self")
                    .Remove("onclick")
                    .Add("onclick", "javascript:window.open('" & HttpUtility.JavaScriptStringEncode(aHrefPath) & "', 'answer', 'scrollbars=1,directories=no,location=no,menubar=no,resizable=1,status=no,toolbar=no');")
                End With
            Else
                With CType(e.Item.Cells(colHeader.open).Controls(0), LinkButton).Attributes
                    .Remove("href")
                    .Add("href", aHrefPath)
                    .Remove("target")
                    .Add("target", "_blank")
                End With
            End If

        End If

    End Sub

    ''' <summary>
    ''' Shared item-bound handler for the main and detail grids. It applies fonts and colours, gives
    ''' command links client ids built from caption and row index, shortens dates and long text in
    ''' data cells, and records the heaviest row's byte count per grid.
    ''' </summary>
    Private Sub grid_itemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs)
        Dim strTmp As String
        Dim iColCount As Long
        Dim j As Long
        iColCount = e.Item.Cells.Count

        For j = 0 To iColCount - 1
            With e.Item.Cells(j)
                .Style.Add("font-size", thisstyle.HbgFontSize.ToString)
                .Style.Add("color", thisstyle.HbgFontColor)
                ' Links are identified by their caption text, so they must match the captions set
                ' in showGrid and adjustMenu.
                If (.Controls.Count > 0) Then
                    If String.Compare(.Controls(0).GetType.Name, "linkbutton", True) = 0 Or
                       String.Compare(.Controls(0).GetType.Name, "datagridlinkbutton", True) = 0 Then
                        With CType(.Controls(0), LinkButton)
                            .Style.Add("font-size", thisstyle.HbgFontSize.ToString)
                            .Style.Add("color", thisstyle.HbgFontColor)
                            strTmp = .Text

                            If (strTmp = mRm.GetString("S00047")) Then
                                .Attributes.Add("id", "openLnk" & e.Item.ItemIndex.ToString)
                            ElseIf (strTmp = mRm.GetString("S00089")) Then
                                .Attributes.Add("id", "reDo" & e.Item.ItemIndex.ToString)
                            ElseIf (strTmp = mRm.GetString("S00644")) Then
                                .Attributes.Add("id", "unDo" & e.Item.ItemIndex.ToString)
                            ElseIf (strTmp = mRm.GetString("S00087")) Then
                                .Attributes.Add("id", "delete" & e.Item.ItemIndex.ToString)
                            ElseIf (strTmp = mRm.GetString("S00086")) Then
                                .Attributes.Add("id", "detail" & e.Item.ItemIndex.ToString)
                            ElseIf (strTmp = mRm.GetString("S00307")) Then
                                .Attributes.Add("id", "delProc" & e.Item.ItemIndex.ToString)
                            End If

                        End With
                    ElseIf String.Compare(.Controls(0).GetType.Name, "HyperLink", True) = 0 Then
                        With CType(.Controls(0), HyperLink)
                            .Style.Add("font-size", thisstyle.HbgFontSize.ToString)
                            .Style.Add("color", thisstyle.HbgFontColor)
                            strTmp = .Text
                            If (strTmp = mRm.GetString("S00274")) Then
                                .Attributes.Add("id", "proc" & e.Item.ItemIndex.ToString)
                            End If
                        End With
                    End If
                End If
            End With
        Next
        Dim iStringLen As Integer
        Dim iString As Integer
        Dim iLen As Integer
        Dim rowString As String

        ' Rows without a data item (header and footer) get the header font settings instead of the
        ' body ones.
        If (e.Item.DataItem Is Nothing) Then
            iColCount = e.Item.Cells.Count
            For j = 0 To iColCount - 1
                With e.Item.Cells(j)
                    .Style.Add("font-size", thisstyle.thbgFontSize.ToString)
                    .Style.Add("color", thisstyle.thbgFontColor)
                    If (.Controls.Count > 0) Then
                        If String.Compare(.Controls(0).GetType.Name, "linkbutton", True) = 0 Or
                            String.Compare(.Controls(0).GetType.Name, "datagridlinkbutton", True) = 0 Then
                            With CType(.Controls(0), LinkButton)
                                .Style.Add("font-size", thisstyle.thbgFontSize.ToString)
                                .Style.Add("color", thisstyle.thbgFontColor)
                            End With
                        ElseIf String.Compare(.Controls(0).GetType.Name, "HyperLink", True) = 0 Then
                            With CType(.Controls(0), HyperLink)
                                .Style.Add("font-size", thisstyle.thbgFontSize.ToString)
                                .Style.Add("color", thisstyle.thbgFontColor)
                            End With
                        End If
                    End If
                End With
            Next
            If Not mbStyleWrap Then
                iColCount = e.Item.Cells.Count
                For j = 0 To iColCount - 1
                    With e.Item.Cells(j)
                        .Attributes.Remove("nowrap")
                        .Attributes.Add("nowrap", "nowrap")
                    End With
                Next
            End If
        Else
            iColCount = e.Item.Cells.Count
            ' In dbGrid1 the fixed command columns are skipped, so cell j maps to data field j -
            ' iFix.
            Dim iFix As Integer = If(TryCast(sender, DataGrid).ID.ToLower = "dbgrid1", miFixCol, 0)
            For j = iFix To iColCount - 1
                Dim iVal As Integer
                Dim lngVal As Long
                If e.Item.Cells(j).Visible Then
                    rowString = e.Item.Cells(j).Text.Trim()

                    If rowString <> "" Then
                        ' Date values at exactly midnight are shown as a short date without the
                        ' time part.
                        If IsDate(rowString) And e.Item.DataItem(CInt(j - iFix)).GetType.ToString.ToLower = "system.datetime" Then
                            If Hour(CDate(rowString)) = 0 And
                                Minute(CDate(rowString)) = 0 And
                                Second(CDate(rowString)) = 0 Then
                                e.Item.Cells(j).Text = CDate(rowString).ToShortDateString
                            End If
                        ElseIf Len(rowString) > mIMaxLen And mIMaxLen > 0 Then
                            e.Item.Cells(j).Text = Left(rowString, mIMaxLen) + " ..."
                        End If

                    End If
                End If
            Next
            If thisstyle.turnflag = "1" Then

            Else
                publicCls.SetGridBgColorOnMouseover(e.Item, thisstyle.thselBgColor, thisstyle.thoverColor, thisstyle.thoutColor)
            End If

            ' Unless setHWeight is "1", the row weight is the total default-encoding byte count of
            ' its non-hidden cells. Hidden positions count from the first data column, hence j -
            ' miFixCol.
            If thisstyle.setHWeight <> "1" Then
                Dim iWeight As Integer
                iWeight = 0
                For j = 0 To iColCount - 1
                    If m_sHiddenCols.Length = 0 OrElse Not pubfunc.f_itemExists(CStr(j - miFixCol), m_sHiddenCols, ",") Then
                        iWeight += Text.Encoding.Default.GetByteCount(e.Item.Cells(j).Text)
                    End If
                Next
                ' Only the maximum per grid is kept; showGrid and newDetailTable read it after
                ' DataBind.
                If iWeight > m_hMaxCharCount(TryCast(sender, DataGrid).ID.ToLower) Then
                    m_hMaxCharCount(TryCast(sender, DataGrid).ID.ToLower) = iWeight
                End If
            End If
        End If

    End Sub

#End Region

#Region "condition"
    ''' <summary>
    ''' Without a template the condition page for work items is used, and with a template the
    ''' data-condition page, which is given this page as its return URL.
    ''' </summary>
    Private Sub btnGotoCond_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGotoCond.Click
        If Session("repref") = "" Then
            Response.Redirect("DoWiCond.aspx")
        Else
            Response.Redirect("dataCond.aspx?aepUrl=" & aepUrl)
        End If
    End Sub
#End Region

    ''' <summary>
    ''' On every postback the list is rebuilt after the event handlers have run, replacing the
    ''' detail grids that Page_Load recreated only so that their events could fire.
    ''' </summary>
    Private Sub Page_LoadComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LoadComplete
        If IsPostBack Then
            setDbGrid()
        End If
    End Sub
End Class
