' Displays one page of records from a report's main table in dbGrid0, with per-row action links,
' and for the selected row shows each further table of the report as its own sorted detail grid in
' panelMain. setdbgrid does the central rebuild: it loads the tables, fetches the current page
' with filter and sort, hands the recordset to showGrid for binding, lets adjustMenu decide each
' row's actions, then calls newDetailTable for every table after the first. Pager, sort and
' selection events, and actions that succeed, update ViewState or the server and then call
' setdbgrid again. Paging, sort strings, column positions and the fillable flag live in ViewState,
' while the report reference, connection and filter condition come from Session. On postback,
' Page_Load recreates the dynamic menu links and detail grids so their events can fire, and
' Page_LoadComplete rebuilds the whole view after the handlers have run.
Option Strict Off
Imports ESCommon
Imports ESCore
Imports ESWeb10.ESWeb10.inc
Imports System.Runtime.InteropServices
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Xml
Imports ESWeb10.ESWeb10.inc.pubfunc

Public Class Appfunc_dataQuery
    Inherits ESBasePage

    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents btnGotoCond As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents export As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lbl0 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents dbGrid0 As Global.System.Web.UI.WebControls.DataGrid
    Protected WithEvents lblRecordNum As Global.System.Web.UI.WebControls.Label
    Protected WithEvents btnFirst As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblFirst As Global.System.Web.UI.WebControls.Label
    Protected WithEvents btnPre As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblPre As Global.System.Web.UI.WebControls.Label
    Protected WithEvents btnNext As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblNext As Global.System.Web.UI.WebControls.Label
    Protected WithEvents btnLast As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblLast As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblCurPage As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblPageNum As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtCurPage As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents btnGo As Global.System.Web.UI.WebControls.Button
    Protected WithEvents panelMain As Global.System.Web.UI.WebControls.Panel

    ''' <summary>
    ''' Order field and direction parsed from a sort string by publicCls.getOrderInfo. setdbgrid and
    ''' newDetailTable share them, and each overwrites them before its own GetData call.
    ''' </summary>
    Private sOrdByFld As String = ""
    Private iOrdBy As Int64 = 0

    Private aepUrl As String

    ''' <summary>
    ''' Set from the noCopy app setting. A value of 1 makes each row's open link use a window.open
    ''' popup instead of a plain href.
    ''' </summary>
    Dim miNoCopy As Integer = 0
    ''' <summary>
    ''' Maximum number of characters shown in a data cell before it is cut and ' ...' appended. A
    ''' numeric dataMaxLen setting overrides it, and a value of 0 or less turns truncation off.
    ''' </summary>
    Dim mIMaxLen As Integer = 50
    ''' <summary>
    ''' True when the HeaderStyleWrap setting equals 0. While it is false, grid_itemDataBound adds
    ''' nowrap to every cell of non-data rows.
    ''' </summary>
    Dim mbStyleWrap As Boolean = False
    Dim miMultiUpd As Integer = -1
    ''' <summary>
    ''' Index of the first data cell in dbGrid0 rows. setdbgrid resets it to the number of declared
    ''' columns, and each thisColIndex position is added to it to reach the matching cell.
    ''' </summary>
    Dim miFixCol As Integer = 9

    ''' <summary>
    ''' setdbgrid queries the export ACL only when this is true. Otherwise bAllow stays False, which
    ''' hides the checkbox column and the export control.
    ''' </summary>
    Dim mbCanExport As Boolean = False

    Dim selbgcolor As String = ""
    ''' <summary>
    ''' Copied from the session grid style. A value of '1' makes showGrid paint alternating row
    ''' colors instead of using the mouseover highlight that grid_itemDataBound adds.
    ''' </summary>
    Dim turnflag As String = ""

    ''' <summary>
    ''' For each grid ID in lower case, the largest byte width of a row seen during binding.
    ''' InitMaxCharCount resets it before DataBind, and SetGridWrapOrNo reads it afterwards.
    ''' </summary>
    Dim m_hMaxCharCount As Hashtable = New Hashtable

    ''' <summary>
    ''' Hidden column list for the grid currently being bound. It is set just before each DataBind
    ''' because grid_itemDataBound reads it to leave hidden cells out of its width sum.
    ''' </summary>
    Dim m_sHiddenCols As String = ""

    Dim thisstyle As styleInfo
    ''' <summary>
    ''' Tables of the current report, filled by getTabs_. Item 1 is the main table and items 2
    ''' onward are detail tables.
    ''' </summary>
    Dim m_oTabs As ESxlTables = New ESxlTables
    ''' <summary>
    ''' Set by showGrid when any fetched row has a non-empty work-item field.
    ''' </summary>
    Dim m_bHasWi As Boolean
    ''' <summary>
    ''' Positions of special fields within the main recordset. showGrid stores them in ViewState so
    ''' postback handlers can locate the rcId, wiId, lock and permission cells.
    ''' </summary>
    Dim thisColIndex As colIndex

    ''' <summary>
    ''' Whether the report template allows web filling. When false, the redo, undo and update links
    ''' are removed from every row.
    ''' </summary>
    Dim m_bWebFillable As Boolean = True

    ''' <summary>
    ''' Cell positions of the declared columns of dbGrid0. adjustMenu clears links in these cells
    ''' and sets column visibility by them.
    ''' </summary>
    Public Enum colHeader As Integer
        chkbox = 0
        rcId = 1
        detail = 2
        proc = 3
        open = 4
        redo = 5
        undo = 6
        update = 7
        delete = 8
    End Enum

    ''' <summary>
    ''' Refreshes the pager from ViewState; the page label is 1-based while CurrentPageIndex is
    ''' 0-based. On the first page the first/previous links are swapped for plain labels, and on the
    ''' last page the next/last links are. With a single page, both pairs show as labels. The
    ''' comparisons rely on late-bound string-to-number conversion under Option Strict Off.
    ''' </summary>
    Private Sub ShowButton()

        '显示分页按钮以及页码
        btnGo.Visible = True
        lblCurPage.Text = Me.ViewState("CurrentPageIndex") + 1
        lblPageNum.Text = Me.ViewState("PageCount")

        If lblCurPage.Text = 1 Then      '第一页时，显示文本，隐藏按钮
            lblFirst.Visible = True
            lblPre.Visible = True
            btnFirst.Visible = False
            btnPre.Visible = False
        Else
            lblFirst.Visible = False
            lblPre.Visible = False
            btnFirst.Visible = True    '正常页时，显示按钮，隐藏文本
            btnPre.Visible = True
        End If

        If lblCurPage.Text = lblPageNum.Text Then    '最后页时，显示文本，隐藏按钮
            btnNext.Visible = False
            btnLast.Visible = False
            lblNext.Visible = True
            lblLast.Visible = True
        Else                                                   '正常页时，显示按钮，隐藏文本
            btnNext.Visible = True
            btnLast.Visible = True
            lblNext.Visible = False
            lblLast.Visible = False
        End If
    End Sub
    '排序
    Public Sub dataGridSort(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs)
        Dim oldstr As String = CStr(Me.ViewState("sort" & sender.id))
        Dim sname As String, newstr As String
        If oldstr.ToLower.IndexOf(" desc") = -1 And oldstr.ToLower.IndexOf(" asc") = -1 Then
            newstr = " asc"
        Else
            ' The stored field name is the text before the direction suffix.
            sname = oldstr.Substring(0, oldstr.IndexOf(" "))
            If sname <> e.SortExpression Then
                newstr = " asc"
            Else
                If oldstr.ToLower.IndexOf(" asc") = -1 Then
                    newstr = " asc"
                Else
                    newstr = " desc"
                End If

            End If
        End If
        Me.ViewState("sort" & sender.id) = e.SortExpression + newstr
        setdbgrid(CStr(Session("repref")))
    End Sub

    ''' <summary>
    ''' Normalizes the typed page number before it is used. Non-numeric input becomes 1, and numbers
    ''' are clamped into 1..PageCount; for example, with PageCount 5, entering 9 shows page 5, which
    ''' is index 4.
    ''' </summary>
    Private Sub btnGo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGo.Click
        '按下“GO”按钮之后，对非法输入的处理，使实际显示页与录入页相同

        If Not (IsNumeric(txtCurPage.Text)) Then
            txtCurPage.Text = 1
        End If

        If txtCurPage.Text > Me.ViewState("PageCount") Then
            txtCurPage.Text = Me.ViewState("PageCount")
        ElseIf txtCurPage.Text < 1 Then
            txtCurPage.Text = 1
        End If
        Me.ViewState("CurrentPageIndex") = txtCurPage.Text - 1  '将当前的页数CurrentPageIndex设置为从0开始的

        setdbgrid(CStr(Session("repref")))  '重新设置dataGrid显示
    End Sub
    '页面改变，每按一个键触发一次该事件
    Public Sub PageChange(ByVal sender As Object, ByVal e As CommandEventArgs)       '点击相应键，执行相应的操作
        ' Moves relative to the 1-based page shown in lblCurPage and stores the 0-based index.
        ' ShowButton hides first/previous on page 1 and next/last on the last page, so 'pre' and
        ' 'next' stay within range. Any other argument keeps the current page and simply rebuilds.
        Select Case e.CommandArgument
            Case "first"
                lblCurPage.Text = 1
            Case "pre"
                lblCurPage.Text = lblCurPage.Text - 1
            Case "next"
                lblCurPage.Text = lblCurPage.Text + 1
            Case "last"
                lblCurPage.Text = Me.ViewState("PageCount")
        End Select
        Me.ViewState("CurrentPageIndex") = lblCurPage.Text - 1
        setdbgrid(CStr(Session("repref")))   '重新设置dataGrid显示
    End Sub

    '实行页面的清空回收
    Protected Sub Page_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Disposed
        ' The data source is late-bound. showGrid sets it to a DataTable, whose Clear and Dispose
        ' are called here so its rows are released with the page.
        If Not dbGrid0.DataSource Is Nothing Then
            dbGrid0.DataSource.clear()
            dbGrid0.DataSource.dispose()
        End If
        dbGrid0.Dispose()
    End Sub
    Protected Sub Page_Init1(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Init
        ' Restores column positions when ViewState already holds them. Page_Load and both command
        ' handlers repeat this restore before using thisColIndex.
        If (Not Me.ViewState("thisColIndex") Is Nothing) Then
            Me.thisColIndex = CType(Me.ViewState("thisColIndex"), colIndex)
        End If
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Return address that btnGotoCond_Click passes to the condition page.
        aepUrl = "../Appfunc/dataQuery.aspx"
        ' Optional web.config settings. Each keeps its field default when missing, and dataMaxLen
        ' and HeaderStyleWrap are also ignored when they are not numeric.
        If (Not System.Configuration.ConfigurationManager.AppSettings.Item("noCopy") Is Nothing) Then
            miNoCopy = CInt(System.Configuration.ConfigurationManager.AppSettings.Item("noCopy"))
        End If

        If (Not System.Configuration.ConfigurationManager.AppSettings.Item("dataMaxLen") Is Nothing) AndAlso IsNumeric(System.Configuration.ConfigurationManager.AppSettings.Item("dataMaxLen")) Then
            mIMaxLen = CInt(System.Configuration.ConfigurationManager.AppSettings.Item("dataMaxLen"))
        End If

        If (Not System.Configuration.ConfigurationManager.AppSettings.Item("HeaderStyleWrap") Is Nothing) AndAlso IsNumeric(System.Configuration.ConfigurationManager.AppSettings.Item("HeaderStyleWrap")) Then
            mbStyleWrap = (CDbl(System.Configuration.ConfigurationManager.AppSettings.Item("HeaderStyleWrap")) = 0)
        End If

        ' Export is enabled by a nonzero exprotExlToLocal setting, which defaults to 0.
        Me.mbCanExport = (WebPubFunc.GetSettings("exprotExlToLocal", 0) <> 0)
        ' The grid style comes from the session; its colors, fonts, page size and striping flag
        ' are used throughout binding.
        Me.thisstyle = CType(Session("GridStyleStructure"), styleInfo)
        Me.selbgcolor = thisstyle.thselBgColor
        Me.turnflag = thisstyle.turnflag

        If Not IsPostBack Then
            If Not mRm Is Nothing Then
                Me.Page.DataBind()
            End If
            ' A fresh visit starts at page index 0 with no sort on the main grid. With ifHasCond=1
            ' the filter condition already in Session('DataCond') is kept; otherwise it is
            ' cleared, so setdbgrid applies no condition.
            Me.ViewState("CurrentPageIndex") = 0 '将返回的DataGrid页码设置为1
            Me.ViewState("ifHasCond") = Request.QueryString("ifHasCond")

            Me.ViewState("sortdbGrid0") = ""
            If Me.ViewState("ifHasCond") <> "1" Then
                Session("DataCond") = ""
            End If
            Dim thisRepRef As String

            ' Without a session connection the page shows an error and builds nothing further.
            If Session("conn") Is Nothing Then
                errWindow.errDebug(Me, 3859, mRm.GetString("S00272"), True)
                Exit Sub
            End If
            thisRepRef = CStr(Session("repref"))
            ' Session('webFillable') caches 'repref,flag' for one report. If its first part
            ' matches the current report, the second part being '1' decides fillability and the
            ' template lookup is skipped.
            If Not (Session("webFillable") Is Nothing) Then
                If Session("webFillable").split(",")(0) = thisRepRef Then
                    m_bWebFillable = Session("webFillable").split(",")(1) = "1"
                    GoTo SetFillable
                End If
            End If

            ' Otherwise the template properties are read from the local store or, failing that,
            ' fetched from the server by GetOne. A failed fetch shows the error and stops the
            ' load.
            Dim pTmp As New ESTmp
            If Not pTmp.GetProp_Local(thisConn.localDBKey, thisRepRef) Then
                pTmp.conn(thisConn.m_state, "")
                If Not pTmp.GetOne(thisRepRef, 1) Then
                    errWindow.errDebug(Me, pTmp.errNumber, pTmp.errDescription, True)
                    Exit Sub
                End If
            End If
            m_bWebFillable = (pTmp.Prop.WebFillable <> 0)
SetFillable:
            ' Kept in ViewState so postbacks can restore it without another template lookup.
            Me.ViewState("TmpWebFillable") = m_bWebFillable
            setdbgrid(thisRepRef)
        Else
            If Session("conn") Is Nothing Then
                errWindow.errDebug(Me, 3859, mRm.GetString("S00272"), True)
                Exit Sub
            End If
            ' On postback the page is not rebuilt here. The fillable flag and column positions are
            ' restored, adjustMenu recreates the per-row lock/open and delete-process links, and
            ' detail grids are recreated for the selected row. This lets commands from those
            ' dynamic controls raise their events, and Page_LoadComplete later rebuilds the whole
            ' view.
            m_bWebFillable = CType(Me.ViewState("TmpWebFillable"), Boolean)
            Me.thisColIndex = CType(Me.ViewState("thisColIndex"), colIndex)
            adjustMenu()
            If Not dbGrid0.SelectedItem Is Nothing Then
                Dim oTabs As ESxlTables = New ESxlTables
                If ESVbPub.getTabs_(Me, oTabs, thisConn, CStr(Session("repref")), 0) Then
                    ' Tables from index 2 onward are details, and the selected row's rcId cell
                    ' keys each of them.
                    For i As Integer = 2 To oTabs.Count()
                        newDetailTable(oTabs.Item(i), dbGrid0.SelectedItem.Cells(thisColIndex.rcId + miFixCol).Text)
                    Next
                End If
                PubWeb.ReleaseComObject(oTabs)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the main grid and the detail grids for a report reference. Errors and empty results
    ''' jump to GoCodeErr, which hides the grid, resets paging to one page and hides the export
    ''' control, then jumps to GoCodeRst to release the recordset.
    ''' </summary>
    Public Sub setdbgrid(ByVal repref As String)
        Dim bAllow As Boolean, bAllowAll As Boolean
        Dim oRs As ESCommon.IRecordset
        Dim sHiddenCols As String
        m_bHasWi = False
        miFixCol = dbGrid0.Columns.Count
        ' Flag TW shows the empty state instead of data.
        If Session("flag") = "TW" Then
            GoTo GoCodeErr
        End If
        If Session("flag") <> "TR" Then
            miMultiUpd = 0
        End If
        If ESVbPub.getTabs_(Me, m_oTabs, thisConn, repref, 0) = False Then
            GoTo GoCodeErr
        End If

        ' With no tables the sub exits without changing anything. A single table has no details,
        ' so the detail button column at index 2 is hidden.
        If m_oTabs.Count() = 0 Then
            Exit Sub
        ElseIf m_oTabs.Count() = 1 Then
            dbGrid0.Columns(2).Visible = False
        End If
        Dim pTabMain As ESxlTable = m_oTabs.Item(1)
        Dim Tab As ESxlTable
        Dim i As Integer
        With lbl0
            .Text = "[ " & IIf(Not (pTabMain.Alias = ""), pTabMain.Alias, pTabMain.Name) & " ]"
            .Attributes.Add("align", "left")
            .ForeColor = System.Drawing.Color.FromName("#FF9900")
            .Style.Add("margin-left", "40px")
        End With
        ' The main grid's sort lives under 'sortdbGrid0', which Page_Load resets to empty on a
        ' fresh visit.
        Dim sortOKstr As String = CStr(Me.ViewState("sortdbGrid0"))
        publicCls.getOrderInfo(sortOKstr, sOrdByFld, iOrdBy)
        Dim iPageSize As Integer = thisstyle.pageSize
        '过滤
        Dim myFilter As String = ""
        ' With ifHasCond=1, the stored condition has its field names translated for the tables. A
        ' translation error shows a message and the empty state.
        If (Me.ViewState("ifHasCond") = "1") Then
            myFilter = m_oTabs.ReplaceFilterFlds(CStr(Session("DataCond")), False)
            If m_oTabs.errNumber <> 0 Then
                errWindow.errDebug(Me, m_oTabs.errNumber - vbObjectError, m_oTabs.errDescription, True)
                GoTo GoCodeErr
            End If
        End If

        Dim lRecordNum As Integer
        Dim oFixFldList As String
        oFixFldList = ESVbPub.GetShowField(Me, thisConn, "report")

        oRs = Nothing

        ' grpFilter from the session restricts which rows the user sees, and a missing value means
        ' no restriction.
        Dim ownFilter As String = CStr(Session("grpFilter"))

        If ownFilter Is Nothing Then
            ownFilter = ""
        End If

        lRecordNum = 0

        ' Fetches one page, using the page size from the style and a 1-based page number of
        ' CurrentPageIndex + 1, together with the user and condition filters and the sort. After
        ' the call, sHiddenCols and lRecordNum are read as the hidden column list and the record
        ' count.
        oRs = pTabMain.GetData(thisConn.m_state.userId, ownFilter, "", 0, iPageSize, CInt(Me.ViewState("CurrentPageIndex") + 1), myFilter, oFixFldList, CESEnum_wiState.wiState_ALL, CESEnum_wiState1.wiState_NONE, "", sHiddenCols, sOrdByFld, iOrdBy, lRecordNum, "")

        If pTabMain.errNumber <> 0 Then
            errWindow.errDebug(Me, pTabMain.errNumber - vbObjectError, pTabMain.errDescription, True)
            GoTo GoCodeErr
        End If

        ' An empty page shows the empty state. A zero count from GetData falls back to the
        ' recordset's TotalCount.
        If oRs.EOF Then GoTo GoCodeErr
        If oRs.BOF Then GoTo GoCodeErr
        If lRecordNum = 0 Then lRecordNum = oRs.TotalCount()
        dbGrid0.Visible = True
        showGrid(dbGrid0, oRs, sHiddenCols, lRecordNum)
        adjustMenu()


        ' UserTmpAcl fills bAllow only when export is enabled. If bAllow stays False, the checkbox
        ' column and the export control are hidden.
        If Me.mbCanExport Then
            Dim otmp As New ESACMgrClass
            otmp.connect(thisConn.m_state)
            otmp.UserTmpAcl(thisConn.m_state.userId, CStr(Session("repref")), bAllow, bAllowAll, False, False)
            PubWeb.ReleaseComObject(otmp)
        End If
        If bAllow = False Then
            dbGrid0.Columns(0).Visible = False
            export.Visible = False
        End If
        ' Detail grids are dynamic and rebuilt every time, so old ones are removed before new ones
        ' are added.
        If panelMain.Controls.Count > 0 Then
            panelMain.Controls.Clear()
        End If


        If m_oTabs.Count() <= 1 Then GoTo GoCodeRst

        ' Every detail table is keyed by the selected row's rcId. showGrid runs first and selects
        ' row 0 when no row is selected, and this loop depends on that.
        For i = 2 To m_oTabs.Count()
            Tab = m_oTabs.Item(i)
            newDetailTable(Tab, dbGrid0.SelectedItem.Cells(thisColIndex.rcId + miFixCol).Text)
        Next

GoCodeRst:
        PubWeb.ReleaseComObject(oRs)
        Exit Sub
' Empty state: lblRecordNum shows 0 and there is one page at index 0. The condition link stays
' visible only when a condition is active, so it can still be changed.
GoCodeErr:
        dbGrid0.Visible = False
        lblRecordNum.Text = 0
        ViewState("PageCount") = 1
        Me.ViewState("CurrentPageIndex") = 0
        ShowButton()
        If panelMain.Controls.Count > 0 Then
            panelMain.Controls.Clear()
        End If
        If Me.ViewState("ifHasCond") <> "1" Then
            btnGotoCond.Visible = False
        End If
        export.Visible = False
        GoTo GoCodeRst
    End Sub

    ''' <summary>
    ''' Copies the recordset into an untyped DataTable, binds it to the grid, and finishes paging,
    ''' row selection and hidden columns. thisColIndex is passed to GetHiddenCols and saved to
    ''' ViewState right after, so later postbacks locate special fields by the same positions. Any
    ''' exception shows an error and leaves a single empty page.
    ''' </summary>
    Private Sub showGrid(ByVal g As System.Web.UI.WebControls.DataGrid, ByRef rs As ESCommon.IRecordset, ByVal hiddenCols As String, ByVal lRecordNum As Integer)

        If rs.EOF Then Exit Sub

        Dim i As Integer
        Dim j As Integer
        Dim FieldName As String
        Dim currentDate, excelDate As DateTime
        Dim tmp As Object
        Dim dt As System.Data.DataTable
        Dim dr As DataRow
        Dim pageSize As Integer
        Dim sHiddenCols As String = ""
        Try
            sHiddenCols = ESVbPub.GetHiddenCols(rs, thisColIndex, hiddenCols, True, lRecordNum)
            Me.ViewState("thisColIndex") = thisColIndex
            dt = New DataTable
            For i = 0 To rs.FieldCount() - 1
                FieldName = rs.FieldName(CShort(i))
                dt.Columns.Add(FieldName)
                dt.Columns(dt.Columns.Count - 1).AllowDBNull = True
            Next

            ' With a work-item field, the process column links by '_wiId'. Extra columns are
            ' appended after the data: 'delProc' for process admins, then 'lock' in every case.
            ' adjustMenu relies on this order, using the last cell for lock/open and the
            ' second-to-last for delete-process.
            If (thisColIndex.wiId > 0) Then
                CType(g.Columns(3), System.Web.UI.WebControls.HyperLinkColumn).DataNavigateUrlField = "_wiId"
                If thisConn.m_login.isProcessAdmin Then
                    dt.Columns.Add("delProc")
                End If

            End If

            dt.Columns.Add("lock")
            pageSize = thisstyle.pageSize
            ViewState("PageCount") = thisstyle.pageSize
            lblRecordNum.Text = lRecordNum

            ' Page count is ceiling(records / page size) but at least 1; for example, 45 records
            ' at 20 per page give 3 pages, and 0 records give 1. A stored index past the end is
            ' pulled back to the last page.
            Me.ViewState("PageCount") = Math.Max(1.0, Math.Ceiling(CDbl(lblRecordNum.Text) / pageSize))
            If Me.ViewState("CurrentPageIndex") + 1 > Me.ViewState("PageCount") Then
                Me.ViewState("CurrentPageIndex") = Me.ViewState("PageCount") - 1
            End If

            i = 0
            ' 1899-12-30 is the OLE Automation zero date. A date-type field (type 4) on that day
            ' carries only a time, so it is shown as 'H:m:s', and 08:05:00 becomes '8:5:0'; other
            ' dates are stored as their string form.
            currentDate = #1899/12/30#


            While rs.EOF = False And rs.BOF = False
                dr = dt.NewRow()
                For j = 0 To rs.FieldCount() - 1
                    tmp = rs.Fields(j)
                    If Not IsDBNull(tmp) Then
                        If rs.FieldType(j) = 4 Then
                            excelDate = CDate(tmp)

                            If excelDate.Date() = currentDate Then
                                tmp = Format(CDate(tmp), "H:m:s")
                            End If
                            tmp = CStr(tmp)
                        End If
                    End If
                    dr.Item(j) = tmp
                    ' Sets m_bHasWi when any row's work-item field, found by data index, is
                    ' non-empty.
                    If j = thisColIndex.wiId AndAlso Not IsDBNull(tmp) AndAlso tmp <> "" Then
                        m_bHasWi = True
                    End If
                Next
                dt.Rows.Add(dr)
                rs.moveNext()
                i = i + 1
            End While

            With g
                ' The button texts come from resources, and grid_itemDataBound maps the same texts
                ' back to menu names, so each text must stay distinct.
                CType(.Columns(2), System.Web.UI.WebControls.ButtonColumn).Text = mRm.GetString("S00086")
                CType(.Columns(3), System.Web.UI.WebControls.HyperLinkColumn).Text = mRm.GetString("S00274")
                CType(.Columns(4), System.Web.UI.WebControls.ButtonColumn).Text = mRm.GetString("S00047")
                CType(.Columns(5), System.Web.UI.WebControls.ButtonColumn).Text = mRm.GetString("S00089")
                CType(.Columns(6), System.Web.UI.WebControls.ButtonColumn).Text = mRm.GetString("S00644")
                CType(.Columns(7), System.Web.UI.WebControls.ButtonColumn).Text = mRm.GetString("S00216")
                CType(.Columns(8), System.Web.UI.WebControls.ButtonColumn).Text = mRm.GetString("S00087")
                publicCls.DataStyleSet(g, thisstyle)
                .DataSource = dt
                .PageSize = pageSize
                AddHandler .ItemDataBound, New System.Web.UI.WebControls.DataGridItemEventHandler(AddressOf grid_itemDataBound)
                ' Width tracking is reset and the hidden list is set before DataBind, because
                ' grid_itemDataBound uses both for each row. The collected maximum then drives
                ' SetGridWrapOrNo.
                publicCls.InitMaxCharCount(m_hMaxCharCount, .ID)

                m_sHiddenCols = sHiddenCols
                .DataBind()

                publicCls.SetGridWrapOrNo(g, thisstyle, m_hMaxCharCount(.ID.ToLower))

                If .AllowSorting Then
                    publicCls.setGridHeaderText(g, CStr(Me.ViewState("sortdbGrid0")))
                End If
                .Attributes.Add("style", "border:1px;margin-top: 20px;margin-left: 20px;margin-bottom: 10px;border-top:1px #666 solid;border-right:1px #666 solid;border-left:1px #666 solid;")
            End With
        Catch xmle As XmlException
            errWindow.errDebug(Me, xmle.LineNumber, xmle.Message, True)
            lblRecordNum.Text = 0
            ViewState("PageCount") = 1
            Me.ViewState("CurrentPageIndex") = 0
            ShowButton()
            Exit Sub
        Catch ee As Exception
            errWindow.errDebug(Me, -3001, ee.Message, True)
            lblRecordNum.Text = 0
            ViewState("PageCount") = 1
            Me.ViewState("CurrentPageIndex") = 0
            ShowButton()
            Exit Sub
        End Try
        Dim l As Integer, cc As Integer

        ' With turnflag '1', rows at even indexes get turnColor1 and rows at odd indexes get
        ' turnColor2.
        If Me.turnflag = "1" Then
            cc = g.Items.Count
            For l = 0 To cc - 1
                If l Mod 2 = 0 Then
                    g.Items(l).BackColor = System.Drawing.Color.FromName(Me.thisstyle.turnColor1)
                Else
                    g.Items(l).BackColor = System.Drawing.Color.FromName(Me.thisstyle.turnColor2)
                End If

            Next
        End If
        ShowButton()

        ' Row 0 becomes selected when no row is selected, or when the old index lies past this
        ' page's rows, such as index 7 on a last page of 3 rows.
        If g.SelectedIndex = -1 And g.Items.Count > 0 Then
            g.SelectedIndex = 0
        End If
        If g.SelectedIndex > g.Items.Count - 1 Then
            g.SelectedIndex = 0
        End If
        ESVbPub.setGridHiddenCols(g, sHiddenCols, 0, False)
    End Sub

    ''' <summary>
    ''' Decides which actions apply to each data row, using the row's lock state, lock-delete state,
    ''' work-item id, last filler and permission cells, and clears the links that do not apply. The
    ''' lock/open and delete-process links are created here as dynamic controls, so this must run on
    ''' postback before events are raised. A declared action column is shown only if at least one
    ''' row kept its link. At the end, consecutive rows with the same rcId are merged into the top
    ''' row by RowSpan.
    ''' </summary>
    Public Sub adjustMenu()
        If dbGrid0.Items.Count = 0 Then
            Exit Sub
        End If

        Dim cellIndex As Integer, menuCellIndex As Integer
        Dim lockState As Integer = -1
        Dim LockDelSt As Object = -1


        Dim bCanProc As Boolean = False, bCanReDo As Boolean = False, bCanUnDo As Boolean = False, bCanUpdate As Boolean = False, bCanDelete As Boolean = False
        Dim bCanProcCol As Boolean = False, bCanReDoCol As Boolean = False, bCanUnDoCol As Boolean = False, bCanUpdateCol As Boolean = False, bCanDeleteCol As Boolean = False
        Dim bHasWi As Boolean, bFirst As Boolean, bLockDelOk As Boolean
        Dim bProcAdmin As Boolean
        Dim cellIndex1 As Integer


        Dim bCanLock As Boolean = False, bCanUnLock As Boolean = False
        Dim cell0ctrlCollectionSource As TableRow
        Dim thelink As LinkButton = Nothing
        Dim gItem As DataGridItem
        ' Iterates the grid's inner table rows. Header and data rows are told apart by ItemType,
        ' and footer and pager rows are skipped.
        For Each cell0ctrlCollectionSource In dbGrid0.Controls(0).Controls
            If CType(cell0ctrlCollectionSource, DataGridItem).ItemType = ListItemType.Header Then
                '列表头
                cellIndex = cell0ctrlCollectionSource.Cells.Count - 1
                With cell0ctrlCollectionSource.Cells(cellIndex)
                    .Controls.Clear()
                    .Text = mRm.GetString("S00303")
                    .Style.Add("display", "none")
                End With
                If (Me.thisColIndex.wiId > 0) And thisConn.m_login.isProcessAdmin Then
                    menuCellIndex = cell0ctrlCollectionSource.Cells.Count - 2
                    With cell0ctrlCollectionSource.Cells(menuCellIndex)
                        .Controls.Clear()
                        .Text = mRm.GetString("S00307")
                        .Style.Add("display", "none")
                    End With
                End If
            ElseIf CType(cell0ctrlCollectionSource, DataGridItem).ItemType = ListItemType.Item Or CType(cell0ctrlCollectionSource, DataGridItem).ItemType = ListItemType.AlternatingItem Or CType(cell0ctrlCollectionSource, DataGridItem).ItemType = ListItemType.SelectedItem Then
                bCanProc = False
                bCanReDo = False : bCanUnDo = False : bCanUpdate = False : bCanDelete = False
                bCanLock = False : bCanUnLock = False
                lockState = CInt(cell0ctrlCollectionSource.Cells(Me.thisColIndex.lockState + miFixCol).Text)
                LockDelSt = cell0ctrlCollectionSource.Cells(Me.thisColIndex.lockDeleteState + miFixCol).Text
                If (cell0ctrlCollectionSource.Cells(Me.thisColIndex.wiId + miFixCol).Text = "") OrElse (cell0ctrlCollectionSource.Cells(Me.thisColIndex.wiId + miFixCol).Text = "&nbsp;") Then
                    bHasWi = False
                Else
                    bHasWi = True
                End If
                ' Lock states 0, 3 and 4 set bFirst, which is needed for update, delete, redo,
                ' undo and the lock link. A row in any other state can get only the open link,
                ' plus the process link when it has a work item. Delete also needs a lock-delete
                ' state of 0, which is compared late-bound against the cell text.
                Select Case lockState
                    Case 0, 3, 4
                        bFirst = True
                    Case Else
                        bFirst = False
                End Select
                bLockDelOk = bFirst AndAlso (LockDelSt = 0)
                bCanProc = bHasWi

                ' Without a work item, update and delete follow the row's canUpdate and CanDelete
                ' cells, and delete additionally needs bLockDelOk.
                If bHasWi = False Then
                    '没有工作项目
                    If bFirst Then
                        bCanUpdate = (cell0ctrlCollectionSource.Cells(Me.thisColIndex.canUpdate + miFixCol).Text <> 0)
                        bCanDelete = (cell0ctrlCollectionSource.Cells(Me.thisColIndex.CanDelete + miFixCol).Text <> 0) AndAlso bLockDelOk
                    End If
                Else
                    '有工作项目
                    If bHasWi Then

                        ' With a work item, redo and undo need bLockDelOk and the last filler must
                        ' be the current user. Delete is added only when isFirst is '2'.
                        If bLockDelOk And (cell0ctrlCollectionSource.Cells(Me.thisColIndex.lstFiller + miFixCol).Text = thisConn.m_state.userId) Then
                            bCanReDo = True
                            bCanUnDo = True
                            If cell0ctrlCollectionSource.Cells(Me.thisColIndex.isFirst + miFixCol).Text = "2" Then
                                bCanDelete = True
                            End If
                        End If
                    End If
                End If

                thelink = Nothing
                ' A bFirst row gets a 'lock' link when canLock is nonzero, and any other row gets
                ' an 'open' link when canUnlock is nonzero. The link carries the rcId and is
                ' handled by lockApp.
                If bFirst Then
                    '新建
                    bCanLock = (CDbl(cell0ctrlCollectionSource.Cells(Me.thisColIndex.canLock + miFixCol).Text) <> 0)
                    If bCanLock Then
                        thelink = New LinkButton
                        thelink.Text = mRm.GetString("S00297")
                        thelink.CommandName = "lock"
                    End If
                Else
                    bCanUnLock = (cell0ctrlCollectionSource.Cells(Me.thisColIndex.canUnlock + miFixCol).Text <> 0)
                    If bCanUnLock Then
                        thelink = New LinkButton
                        thelink.Text = mRm.GetString("S00298")
                        thelink.CommandName = "open"

                    End If
                End If

                If Not (thelink Is Nothing) Then
                    thelink.ForeColor = System.Drawing.Color.FromName(Me.thisstyle.HbgFontColor)
                    thelink.CommandArgument = cell0ctrlCollectionSource.Cells(Me.thisColIndex.rcId + miFixCol).Text
                    ' The id, such as 'lock-3' (command name and item index), and the cell's
                    ' menuId follow the naming that grid_itemDataBound uses for the declared
                    ' buttons.
                    thelink.Attributes.Add("id", thelink.CommandName & "-" & CType(cell0ctrlCollectionSource, DataGridItem).ItemIndex.ToString)
                    cell0ctrlCollectionSource.Cells(cellIndex).Attributes.Add("menuId", thelink.CommandName)
                    With cell0ctrlCollectionSource.Cells(cellIndex).Controls
                        .Clear()
                        .Add(thelink)
                    End With
                    AddHandler thelink.Command, AddressOf lockApp
                End If

                ' The lock and delete-process cells are hidden with display:none. Their links stay
                ' in the page with their id and menuId attributes.
                If cellIndex > 0 Then
                    cell0ctrlCollectionSource.Cells(cellIndex).Style.Add("display", "none")
                End If

                ' Delete-process is offered only to process admins, on rows that have a work item
                ' and bLockDelOk, and it asks for confirmation first.
                bProcAdmin = bHasWi And thisConn.m_login.isProcessAdmin

                If bProcAdmin Then
                    If bLockDelOk Then
                        thelink = New LinkButton
                        thelink.Text = mRm.GetString("S00307")
                        thelink.CommandName = "delProc"
                        thelink.ForeColor = System.Drawing.Color.FromName(Me.thisstyle.HbgFontColor)

                        thelink.Attributes.Add("onclick", "javascript:return confirm(""" + mRm.GetString("S00306") + """)")
                        thelink.Attributes.Add("id", "delProc-" & CType(cell0ctrlCollectionSource, DataGridItem).ItemIndex.ToString)
                        cell0ctrlCollectionSource.Cells(menuCellIndex).Attributes.Add("menuId", thelink.CommandName)
                        With cell0ctrlCollectionSource.Cells(menuCellIndex).Controls
                            .Clear()
                            .Add(thelink)
                        End With
                    End If
                End If

                If menuCellIndex > 0 Then
                    cell0ctrlCollectionSource.Cells(menuCellIndex).Style.Add("display", "none")
                End If

                ' Redo, undo and update also need a fillable template, but delete does not. Each
                ' column flag set here marks that at least one row still needs that column.
                If bCanProc = False Then
                    cell0ctrlCollectionSource.Cells(colHeader.proc).Controls.Clear()
                Else
                    bCanProcCol = True
                End If
                If Not bCanReDo Or Not m_bWebFillable Then
                    cell0ctrlCollectionSource.Cells(colHeader.redo).Controls.Clear()
                Else
                    bCanReDoCol = True
                End If
                If Not bCanUnDo Or Not m_bWebFillable Then
                    cell0ctrlCollectionSource.Cells(colHeader.undo).Controls.Clear()
                Else
                    bCanUnDoCol = True
                End If
                If Not bCanUpdate Or Not m_bWebFillable Then
                    cell0ctrlCollectionSource.Cells(colHeader.update).Controls.Clear()
                Else
                    bCanUpdateCol = True
                End If

                If Not bCanDelete Then
                    cell0ctrlCollectionSource.Cells(colHeader.delete).Controls.Clear()
                Else
                    bCanDeleteCol = True
                End If
            End If
        Next
        ' When no row has a work item, the delete-process data column is hidden too. Its cell
        ' index is converted to a data index by subtracting miFixCol.
        If Not bCanProcCol Then
            ESVbPub.setGridHiddenCols(dbGrid0, menuCellIndex - miFixCol, 0, False)  ' 工作项目又没有, 不能删工作项目, 那么隐藏操作列.

        End If
        dbGrid0.Columns(colHeader.proc).Visible = bCanProcCol
        dbGrid0.Columns(colHeader.redo).Visible = bCanReDoCol
        dbGrid0.Columns(colHeader.undo).Visible = bCanUnDoCol
        dbGrid0.Columns(colHeader.update).Visible = bCanUpdateCol
        dbGrid0.Columns(colHeader.delete).Visible = bCanDeleteCol

        Dim lastcase As String = "", nowCase As String = ""
        Dim ind As Integer = 0, nextind As Integer = 0

        ' Rows with the same non-empty rcId as the row above are merged. For example, if rows 0, 1
        ' and 2 share rcId 17, row 0 ends with RowSpan 3 (0 counts as 1, then +1 twice) and the
        ' declared cells of rows 1 and 2 are hidden. Only declared columns, the lock cell and,
        ' when bProcAdmin as left by the last row above is set, the menu cell are spanned; data
        ' cells stay visible.
        For Each gItem In dbGrid0.Items
            nowCase = gItem.Cells(Me.thisColIndex.rcId + miFixCol).Text
            If nowCase = lastcase And nowCase <> "" Then

                '同一记录的后续行合并到首行。
                For cellIndex1 = 0 To dbGrid0.Columns.Count - 1
                    gItem.Cells(cellIndex1).Visible = False
                    dbGrid0.Items(ind).Cells(cellIndex1).RowSpan = Math.Max(1, dbGrid0.Items(ind).Cells(cellIndex1).RowSpan) + 1
                Next
                gItem.Cells(cellIndex).Visible = False
                dbGrid0.Items(ind).Cells(cellIndex).RowSpan = Math.Max(1, dbGrid0.Items(ind).Cells(cellIndex).RowSpan) + 1

                If bProcAdmin Then
                    gItem.Cells(menuCellIndex).Visible = False
                    dbGrid0.Items(ind).Cells(menuCellIndex).RowSpan = Math.Max(1, dbGrid0.Items(ind).Cells(menuCellIndex).RowSpan) + 1
                End If
            Else
                lastcase = nowCase
                ind = nextind
            End If
            nextind = nextind + 1

        Next
    End Sub

    ''' <summary>
    ''' Adds a caption and an auto-column grid to panelMain for one detail table. The grid holds all
    ''' the table's rows for the given rcId without paging and is sorted in memory by its own
    ''' ViewState sort. An empty result removes the caption and adds nothing, and a GetData error
    ''' other than 4220 hides the main grid and clears the panel.
    ''' </summary>
    Public Sub newDetailTable(ByVal Tab As ESxlTable, ByVal rcId As String)
        Dim i As Integer
        Dim lbl As New Label
        Dim thisgrid As DataGrid
        Dim dt As DataTable
        Dim dv As DataView
        Dim dr As DataRow

        Dim rs As ESCommon.IRecordset

        With lbl
            ' Label and grid IDs derive from Tab.Id, so dataGridSort's key, 'sort' plus the grid
            ' ID, equals 'sortdbGrid' plus Tab.Id.
            .ID = "lbl" & Tab.Id
            .Text = "[ " & IIf(Tab.Alias <> "", Tab.Alias, Tab.Name) & " ]"
            .Font.Bold = True
            .Attributes.Add("align", "left")
            .ForeColor = System.Drawing.Color.FromName("#FF9900")
            .Style.Add("margin-left", "40px")
        End With
        panelMain.Controls.Add(lbl)
        thisgrid = New DataGrid

        If Me.ViewState("sortdbGrid" & Tab.Id) Is Nothing Then
            Me.ViewState("sortdbGrid" & Tab.Id) = ""
        End If
        Dim sortOKstr As String = CStr(Me.ViewState("sortdbGrid" & Tab.Id))
        publicCls.getOrderInfo(sortOKstr, sOrdByFld, iOrdBy)

        Dim myFilter As String = "", oFixFldList As String = ""

        ' Filters by rcId with page size 0 and page 1. oFixFldList sits in the argument position
        ' where setdbgrid passes sHiddenCols, and it is used below as this grid's hidden column
        ' list.
        rs = Tab.GetData(thisConn.m_state.userId, Nothing, rcId, 0, 0, 1, "", "", CESEnum_wiState.wiState_ALL, CESEnum_wiState1.wiState_NONE, "", oFixFldList, sOrdByFld, iOrdBy, 0, "")

        If Tab.errNumber <> 0 AndAlso Tab.errNumber - vbObjectError <> 4220 Then
            errWindow.errDebug(Me, Tab.errNumber - vbObjectError, Tab.errDescription, True)
            dbGrid0.Visible = False
            If Not panelMain.Controls.Count = 0 Then
                panelMain.Controls.Clear()
            End If
            PubWeb.ReleaseComObject(rs)
            Exit Sub

        End If

        If rs.EOF OrElse rs.BOF Then
            panelMain.Controls.Remove(lbl)
            PubWeb.ReleaseComObject(rs)
            Exit Sub
        End If

        dt = New DataTable

        For i = 0 To rs.FieldCount() - 1
            dt.Columns.Add(rs.FieldName(CShort(i)))
            dt.Columns(dt.Columns.Count - 1).AllowDBNull = True

            ' Numeric fields (type 3) get a Double column so the DataView sorts 9 before 10. Other
            ' columns stay strings, where '10' comes before '9'.
            If rs.FieldType(i) = 3 Then
                dt.Columns(dt.Columns.Count - 1).DataType = System.Type.GetType("System.Double")
            End If
        Next

        While rs.EOF = False And rs.BOF = False
            dr = dt.NewRow
            For i = 0 To rs.FieldCount() - 1
                If IsDBNull(rs.Fields(i)) Then
                    dr(i) = System.DBNull.Value
                Else
                    If rs.FieldType(i) = 4 Then
                        dr(i) = CStr(rs.Fields(i))
                    Else
                        dr(i) = CStr(rs.Fields(i).ToString)
                    End If
                End If

            Next
            dt.Rows.Add(dr)
            rs.moveNext()
        End While
        dv = New DataView(dt)
        ' The sort string, such as 'amount desc', uses DataView.Sort syntax. An empty string keeps
        ' the row order from GetData.
        dv.Sort = CStr(Me.ViewState("sortdbGrid" & Tab.Id))
        If dv.Count = 0 Then
            PubWeb.ReleaseComObject(rs)
            Exit Sub
        End If
        Try
            With thisgrid
                .ID = "dbGrid" & Tab.Id
                .AllowPaging = False
                .AllowSorting = True
                .AutoGenerateColumns = True
                .CellPadding = 3
                .CellSpacing = 0
                .BorderWidth = System.Web.UI.WebControls.Unit.Pixel(1)
                publicCls.DataStyleSet(thisgrid, thisstyle)

                .DataSource = dv
                AddHandler .ItemDataBound, New System.Web.UI.WebControls.DataGridItemEventHandler(AddressOf grid_itemDataBound)

                publicCls.InitMaxCharCount(m_hMaxCharCount, .ID)

                ' Set before DataBind so grid_itemDataBound leaves this grid's hidden cells out of
                ' its width sum.
                m_sHiddenCols = oFixFldList
                .DataBind()
                If .AllowSorting Then
                    publicCls.setGridHeaderText(thisgrid, CStr(Me.ViewState("sortdbGrid" & Tab.Id)))
                End If
                ' Header clicks reach dataGridSort. On postback the grid is recreated in
                ' Page_Load, before events are raised, so the handler is attached in time.
                AddHandler .SortCommand, AddressOf Me.dataGridSort
                .Attributes.Add("style", "margin-top: 5px;margin-bottom: 10px;margin-left:20px;border:1px;border-top:1px #666 solid;border-right:1px #666 solid;border-left:1px #666 solid;")

                publicCls.SetGridWrapOrNo(thisgrid, thisstyle, m_hMaxCharCount(.ID.ToLower))
            End With
        Catch ee As Exception
            errWindow.errDebug(Me, -3001, ee.Message, True)
        End Try

        panelMain.Controls.Add(thisgrid)

        Dim sHiddenCols As String
        Dim tabColIndex As colIndex
        ' Column positions for the detail table go into a local that is discarded; only the hidden
        ' list is applied.
        sHiddenCols = ESVbPub.GetHiddenCols(rs, tabColIndex, oFixFldList, False, 1)
        If sHiddenCols.Length > 0 Then
            ESVbPub.setGridHiddenCols(thisgrid, sHiddenCols, 0, False)
        End If
        PubWeb.ReleaseComObject(rs)


    End Sub

    ''' <summary>
    ''' A new selection changes which rcId keys the detail grids, so everything is rebuilt.
    ''' </summary>
    Private Sub dbGrid0_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dbGrid0.SelectedIndexChanged
        '选择改变时，重新设置dataGrid
        setdbgrid(CStr(Session("repref")))
    End Sub


    Private Sub btnGotoCond_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles btnGotoCond.Click
        ' Sends this page's address along so the condition page knows where to return.
        Response.Redirect("dataCond.aspx?aepUrl=" & aepUrl)
    End Sub

    ''' <summary>
    ''' Deletes a row. If the row has a work item, RepearWorkItem handles that item; otherwise
    ''' deleteCase deletes the record. Only on success is the grid rebuilt and the action logged
    ''' with sCase, which only deleteCase fills. COM errors report the failing method's type and
    ''' name.
    ''' </summary>
    Private Sub dbGrid0_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles dbGrid0.DeleteCommand
        If Not (Me.ViewState("thisColIndex") Is Nothing) Then
            Me.thisColIndex = CType(Me.ViewState("thisColIndex"), colIndex)
        End If
        Dim sCase As String = ""
        Dim wiId() As String = New String(2) {}
        Dim lRet As Boolean

        Try
            Dim wiId1 As String
            Dim rcId As String
            Dim sDbError As String
            wiId1 = e.Item.Cells(Me.thisColIndex.wiId + miFixCol).Text
            rcId = e.Item.Cells(Me.thisColIndex.rcId + miFixCol).Text
            ' Empty grid cells render as '&nbsp;', so both forms mean the row has no work item.
            If wiId1 <> "" And wiId1 <> "&nbsp;" Then
                Dim pESM As ESM = New ESMClass
                pESM.connect(thisConn.m_state, "", 1)
                lRet = pESM.RepearWorkItem(wiId1, True, "")

                If Not lRet Then
                    ' Falls back to a resource message when the failure sets no error number.
                    sDbError = mRm.GetString("S00310")
                    If pESM.errNumber <> 0 Then
                        sDbError = pESM.errDescription
                    End If

                    errWindow.errDebug(Me, pESM.errNumber - vbObjectError, sDbError, True)
                    PubWeb.ReleaseComObject(pESM)
                    Exit Try
                End If
                PubWeb.ReleaseComObject(pESM)
            Else
                lRet = deleteCase(rcId, sCase)
            End If
            If Not lRet Then
                Exit Try
            End If
            setdbgrid(CStr(Session("repref")))
            ESVbPub.AddLog(thisConn, mRm.GetString("S00290") & " - " & mRm.GetString("S00183"), sCase)
        Catch COMErr As COMException
            errWindow.errDebug(Me, COMErr.ErrorCode, COMErr.TargetSite.DeclaringType.FullName & "." & COMErr.TargetSite.Name & ": " & COMErr.Message, True)
        Catch e2 As Exception
            errWindow.errDebug(Me, -934, e2.Message & e2.TargetSite.Name, True)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes a record only after checkState succeeds, reports the record usable through lState,
    ''' and reports Hace as false. Each refusal shows its own message and returns False. sDesc
    ''' receives the record description from checkState for the caller's log, and an empty rcId
    ''' returns False without a message.
    ''' </summary>
    Private Function deleteCase(ByVal sRcId As String, ByRef sDesc As String) As Boolean
        If sRcId = "" Then Return False
        Dim Hace As Boolean
        Dim lret As Boolean
        Dim ObjCase As ESCore.ESRepCase
        ObjCase = New ESCore.ESRepCase
        Dim rcFullName As String
        Dim lState As Boolean
        ObjCase.connect(thisConn.m_state)
        rcFullName = ""

        ' Each COM object is released before the next step, on both the success and failure paths.
        If Not ObjCase.checkState(sRcId, Nothing, Nothing, Nothing, Hace, rcFullName, sDesc, thisConn.m_state.userId, lState) Then
            errWindow.errDebug(Me, ObjCase.errNumber - vbObjectError, ObjCase.errDescription, True)
            PubWeb.ReleaseComObject(ObjCase)
            Return False
        End If

        PubWeb.ReleaseComObject(ObjCase)

        If lState = False Then
            errWindow.errDebug(Me, 817, mRm.GetString("S00309"), True)
            Return False
        End If

        If Hace Then
            errWindow.errDebug(Me, 823, PubWeb.rmFunc(mRm.GetString("S00233"), New String() {rcFullName}), True)
            Return False
        End If
        Dim pESM As ESM
        pESM = New ESM
        pESM.connect(thisConn.m_state, "", 1)
        lret = pESM.CaseDelete(sRcId, CStr(Session("repref")), Nothing)
        If Not lret Then
            errWindow.errDebug(Me, pESM.errNumber - vbObjectError, pESM.errDescription, True)
            PubWeb.ReleaseComObject(pESM)
            Return False
        End If

        PubWeb.ReleaseComObject(pESM)

        Return True
    End Function


    ''' <summary>
    ''' Styles every row of both the main grid and the detail grids. Buttons and links are
    ''' recognized by their localized text and given an id of 'name-index' and a menuId attribute.
    ''' Rows without a DataItem (header, footer, pager) get the header font and optional nowrap and
    ''' stop there. Data rows get confirm prompts, open/update URLs, and date and length formatting,
    ''' and they add their byte width to m_hMaxCharCount.
    ''' </summary>
    Private Sub grid_itemDataBound(ByVal sender As Object, ByVal e As DataGridItemEventArgs)

        Dim j As Long, intSum As Integer, ItemValue As String
        Dim i As Long
        If CType(sender, DataGrid).ID.ToLower = "dbgrid0" Then
            ' In the main grid, cell 1 (rcId) is hidden in every row, including the header.
            e.Item.Cells(1).Style.Add("display", "none")

        End If

        j = e.Item.Cells.Count
        For i = 0 To j - 1 Step 1

            With e.Item.Cells(CInt(i))

                .Style.Add("font-size", Me.thisstyle.HbgFontSize & "")
                .Style.Add("color", Me.thisstyle.HbgFontColor)

                Dim ccllname As String = ""
                Dim cellInnerText As String = ""
                Dim subCtrl As Object
                If .Controls.Count > 0 Then
                    subCtrl = .Controls.Item(0)
                    ' Type names are compared case-insensitively, so both LinkButton and the
                    ' DataGrid's own link button type match.
                    If String.Compare(.Controls(0).GetType().Name, "linkbutton", True) = 0 Or String.Compare(.Controls(0).GetType().Name, "datagridlinkbutton", True) = 0 Then
                        CType(.Controls.Item(0), LinkButton).Style.Add("font-size", Me.thisstyle.HbgFontSize & "")
                        CType(.Controls.Item(0), LinkButton).Style.Add("color", Me.thisstyle.HbgFontColor)
                        cellInnerText = CType(.Controls.Item(0), LinkButton).Text

                    ElseIf String.Compare(.Controls(0).GetType().Name, "HyperLink", True) = 0 Then
                        CType(.Controls.Item(0), HyperLink).Style.Add("font-size", Me.thisstyle.HbgFontSize & "")
                        CType(.Controls.Item(0), HyperLink).Style.Add("color", Me.thisstyle.HbgFontColor)
                        cellInnerText = CType(.Controls.Item(0), HyperLink).Text

                    End If

                    Select Case cellInnerText
                        Case mRm.GetString("S00047")
                            ccllname = "openLnk"
                        Case mRm.GetString("S00089")
                            ccllname = "reDo"
                        Case mRm.GetString("S00644")
                            ccllname = "unDo"
                        Case mRm.GetString("S00216")
                            ccllname = "update"
                        Case mRm.GetString("S00087")
                            ccllname = "delete"
                        Case mRm.GetString("S00086")
                            ccllname = "detail"
                        Case mRm.GetString("S00274")
                            ccllname = "proc"
                        Case mRm.GetString("S00307")
                            ccllname = "delProc"
                    End Select
                    If ccllname.Length > 0 Then
                        subCtrl.Attributes.Add("id", ccllname & "-" & CType(e.Item, DataGridItem).ItemIndex.ToString)
                        .Attributes.Add("menuId", ccllname)
                    End If
                End If
            End With
        Next
        ' Only bound data rows carry a DataItem.
        If Not e.Item.DataItem Is Nothing Then
            GoTo GoOn
        End If

        j = e.Item.Cells.Count
        '不是行数据
        For i = 0 To j - 1 Step 1

            With e.Item.Cells(CInt(i))
                .Style.Add("font-size", Me.thisstyle.thbgFontSize & "")
                .Style.Add("color", Me.thisstyle.thbgFontColor)
                If .Controls.Count > 0 Then
                    If String.Compare(.Controls(0).GetType().Name, "linkbutton", True) = 0 Or String.Compare(.Controls(0).GetType().Name, "datagridlinkbutton", True) = 0 Then
                        CType(.Controls.Item(0), LinkButton).Style.Add("font-size", Me.thisstyle.thbgFontSize & "")
                        CType(.Controls.Item(0), LinkButton).Style.Add("color", Me.thisstyle.thbgFontColor)
                    ElseIf String.Compare(.Controls(0).GetType().Name, "HyperLink", True) = 0 Then
                        CType(.Controls.Item(0), HyperLink).Style.Add("font-size", Me.thisstyle.thbgFontSize & "")
                        CType(.Controls.Item(0), HyperLink).Style.Add("color", Me.thisstyle.thbgFontColor)
                    End If
                End If
            End With
        Next
        If Not mbStyleWrap Then
            j = e.Item.Cells.Count
            For i = 0 To j - 1 Step 1
                With e.Item.Cells(CInt(i))
                    .Attributes.Remove("nowrap")
                    .Attributes.Add("nowrap", "nowrap")
                End With
            Next
        End If
        Exit Sub
GoOn:

        ' Indexes 8, 5 and 6 are the delete, redo and undo columns of colHeader. Each gets a
        ' confirm prompt when its link survived adjustMenu.
        If CType(sender, DataGrid).ID.ToLower = "dbgrid0" And (e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.SelectedItem) Then
            If e.Item.Cells(8).Controls.Count > 0 AndAlso e.Item.Cells(8).Controls.Item(0).GetType().Name.ToLower = "DataGridLinkButton".ToLower Then
                CType(e.Item.Cells(8).Controls.Item(0), LinkButton).Attributes.Add("onclick", "javascript:return confirm(""" & mRm.GetString("S00213") & """)")
            End If
            If e.Item.Cells(5).Controls.Count > 0 AndAlso e.Item.Cells(5).Controls.Item(0).GetType().Name.ToLower = "DataGridLinkButton".ToLower Then
                CType(e.Item.Cells(5).Controls.Item(0), LinkButton).Attributes.Add("onclick", "javascript:return confirm(""" & mRm.GetString("S00304") & """)")
            End If
            If e.Item.Cells(6).Controls.Count > 0 AndAlso e.Item.Cells(6).Controls.Item(0).GetType().Name.ToLower = "DataGridLinkButton".ToLower Then
                CType(e.Item.Cells(6).Controls.Item(0), LinkButton).Attributes.Add("onclick", "javascript:return confirm(""" & mRm.GetString("S00305") & """)")
            End If
            Dim pageUrl As String
            ' The open link in cell 4 targets a read-only main.aspx for this rcId and work item.
            ' With noCopy=1 the href becomes '#' and a popup opens through window.open; otherwise
            ' the link opens in a new window.
            pageUrl = "main.aspx?repref=" & Session("repref") & "&rcId=" & e.Item.Cells(Me.thisColIndex.rcId + miFixCol).Text & "&flag=" & Session("flag") & "&aepUrl=rcFrame.aspx&isReadOnly=1" & "&openWiId=" & e.Item.Cells(Me.thisColIndex.wiId + miFixCol).Text
            If miNoCopy = 1 Then
                With CType(e.Item.Cells(4).Controls(0), LinkButton).Attributes
                    .Remove("href")
                    .Add("href", "#")
                    .Remove("target")
                    .Add("target", "_self")
                    .Remove("onclick")
                    .Add("onclick", "javascript:window.open('" & pageUrl & "', 'answer', 'scrollbars=1,directories=no,location=no,menubar=no,resizable=1,status=no,toolbar=no');")
                End With
            Else
                With CType(e.Item.Cells(4).Controls(0), LinkButton).Attributes
                    .Remove("href")
                    .Add("href", pageUrl)
                    .Remove("target")
                    .Add("target", "_blank")
                End With
            End If
            ' The update link in cell 7 opens the same page in editable mode, without a work item.
            If e.Item.Cells(7).Controls.Count > 0 AndAlso e.Item.Cells(7).Controls.Item(0).GetType().Name.ToLower = "DataGridLinkButton".ToLower Then
                pageUrl = "main.aspx?repref=" & Session("repref") & "&rcId=" & e.Item.Cells(Me.thisColIndex.rcId + miFixCol).Text & "&flag=" & Session("flag") & "&aepUrl=rcFrame.aspx&isReadOnly=0"
                With CType(e.Item.Cells(7).Controls(0), LinkButton).Attributes
                    .Remove("href")
                    .Add("href", pageUrl)
                    .Remove("target")
                    .Add("target", "_blank")

                End With
            End If
        End If


        ' Mouseover highlighting is added only when rows are not striped.
        If Me.turnflag = "1" Then
        Else
            publicCls.SetGridBgColorOnMouseover(e.Item, thisstyle.thselBgColor, thisstyle.thoverColor, thisstyle.thoutColor)
        End If

        j = e.Item.Cells.Count
        ' Only the main grid has the declared columns before its data; a detail grid's data starts at cell 0.
        Dim fixCol As Integer = If(CType(sender, DataGrid).ID.ToLower = "dbgrid0", miFixCol, 0)
        For i = fixCol To j - 1
            ' The first data cell and the rcId cell are left unformatted. A datetime value at
            ' midnight shows only its date, and other text longer than mIMaxLen is cut; with a
            ' limit of 50, a 60-character value becomes its first 50 characters plus ' ...'.
            If e.Item.Cells(CInt(i)).Visible And i > fixCol And (i <> (Me.thisColIndex.rcId + miFixCol)) Then
                ItemValue = e.Item.Cells(CInt(i)).Text.Trim
                If ItemValue <> "" Then
                    ' Cell i corresponds to column i - fixCol of the bound row.
                    If IsDate(ItemValue) And e.Item.DataItem(CInt(i - fixCol)).GetType().ToString.ToLower = "system.datetime" Then
                        '日期
                        If Hour(CDate(ItemValue)) = 0 And Minute(CDate(ItemValue)) = 0 And Second(CDate(ItemValue)) = 0 Then
                            e.Item.Cells(CInt(i)).Text = CDate(ItemValue).ToShortDateString
                        End If

                    ElseIf Len(ItemValue) > mIMaxLen And mIMaxLen > 0 Then
                        e.Item.Cells(CInt(i)).Text = Left(ItemValue, mIMaxLen) + " ..."
                    End If
                End If
            End If

        Next

        ' Unless setHWeight is '1', sums the default-encoding byte count of all non-hidden cells.
        ' The indexes in m_sHiddenCols are data indexes, hence j - fixCol, and the largest sum per
        ' grid ID is kept.
        If thisstyle.setHWeight <> "1" Then
            intSum = 0
            For j = 0 To e.Item.Cells.Count - 1 Step 1
                If m_sHiddenCols.Length = 0 OrElse Not f_itemExists(j - fixCol, m_sHiddenCols, ",") Then
                    intSum = intSum + Text.Encoding.Default.GetByteCount(e.Item.Cells(CInt(j)).Text)
                End If

            Next
            If intSum > m_hMaxCharCount(CType(sender, DataGrid).ID.ToLower) Then
                m_hMaxCharCount(CType(sender, DataGrid).ID.ToLower) = intSum
            End If
        End If
    End Sub


    ''' <summary>
    ''' Handles the lock and open links made in adjustMenu; openLock locks the record for 'lock' and
    ''' opens it for 'open'. On failure the error is shown and nothing is refreshed or logged. On
    ''' success the grid is rebuilt and the action is logged with a resource message formatted with
    ''' the rcId.
    ''' </summary>
    Private Sub lockApp(ByVal sender As Object, ByVal e As CommandEventArgs)
        Dim openCase As ESRepCase
        Dim sState As String = "", openMsgName As String = "", rcId As String
        rcId = CStr(e.CommandArgument)
        If e.CommandName = "lock" Then
            openMsgName = PubWeb.rmFunc(mRm.GetString("S00299"), New String() {rcId})
        ElseIf e.CommandName = "open" Then

            openMsgName = PubWeb.rmFunc(mRm.GetString("S00300"), New String() {rcId})
        End If
        openCase = New ESRepCase
        openCase.connect(thisConn.m_state)

        If Not openCase.openLock(rcId, e.CommandName = "lock") Then

            errWindow.errDebug(Me, openCase.errNumber - vbObjectError, openCase.errDescription, True)
            PubWeb.ReleaseComObject(openCase)
            Exit Sub
        End If
        PubWeb.ReleaseComObject(openCase)

        setdbgrid(CStr(Session("repref")))

        ESVbPub.AddLog(thisConn, mRm.GetString("S00290") + " - " + mRm.GetString("S00301"), openMsgName)
    End Sub

    ''' <summary>
    ''' Handles workflow commands on data rows that have a work item; other rows, and rows without
    ''' one, are ignored. Redo and undo both call Undo on the work item first. Redo then sets
    ''' Session('dowi') and sends the parent window to the editable form for that item, while undo
    ''' rebuilds the grid and shows a VBScript message box. delProc deletes the item's process, then
    ''' rebuilds and shows a message.
    ''' </summary>
    Private Sub dbGrid0_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles dbGrid0.ItemCommand
        If Not (Me.ViewState("thisColIndex") Is Nothing) Then
            Me.thisColIndex = CType(Me.ViewState("thisColIndex"), colIndex)
        End If
        Select Case e.Item.ItemType
            Case ListItemType.Item, ListItemType.AlternatingItem, ListItemType.SelectedItem

            Case Else
                Exit Sub
        End Select
        Dim wiId As String, pageURL As String, rcId As String
        wiId = e.Item.Cells(Me.thisColIndex.wiId + miFixCol).Text

        If wiId = "" Or wiId = "&nbsp;" Then

            Exit Sub
        End If
        rcId = e.Item.Cells(Me.thisColIndex.rcId + miFixCol).Text
        Dim pESM As ESM
        pESM = New ESM
        pESM.connect(thisConn.m_state, "", 1)

        Select Case e.CommandName
            Case "redo", "undo"
                '哪个按键都可以
                Dim sDbError As String
                Dim tmpScript As String
                If Not pESM.Undo(wiId, Nothing, Nothing, True, "", False, Nothing) Then
                    ' Default message used when Undo fails without an error number.
                    sDbError = "本工作项目下一步已处理，不能撤回。"
                    If pESM.errNumber <> 0 Then
                        sDbError = pESM.errDescription
                    End If
                    errWindow.errDebug(Me, pESM.errNumber - vbObjectError, sDbError, True)
                    PubWeb.ReleaseComObject(pESM)
                    Exit Sub
                End If
                If e.CommandName = "redo" Then
                    pageURL = "main.aspx?repref=" & Session("repref") & "&rcId=" & rcId & "&wiId=" & wiId & "&aepUrl=../Appfunc/rcFrame.aspx" & "&tid=0&flag=" & Session("flag") & "&isReadOnly=0"
                    Session("dowi") = True
                    tmpScript = "window.parent.location.href=""" & pageURL & """"

                    errWindow.innerScript(Me, tmpScript, "JavaScript", "showMsgClientScript", False, 1)
                Else
                    setdbgrid(CStr(Session("repref")))
                    tmpScript = "MsgBox space(5) & """ & mRm.GetString("S00188") & """ & space(15), vbInformation+vbOKOnly,""" & mRm.GetString("S00147") & """" & vbCr
                    errWindow.innerScript(Me, tmpScript, "vbscript", "showMsgClientScript", True, 0)
                End If

            Case "delProc"
                If Not pESM.DeleteProc(wiId, Nothing, Nothing) Then
                    errWindow.errDebug(Me, pESM.errNumber - vbObjectError, pESM.errDescription, True)
                    PubWeb.ReleaseComObject(pESM)
                    Exit Sub
                End If
                setdbgrid(CStr(Session("repref")))
                Dim tmpScript As String

                tmpScript = "MsgBox space(5) & """ & mRm.GetString("S00348") & """ & space(15), vbInformation+vbOKOnly,""" & mRm.GetString("S00147") & """" & vbCr
                errWindow.innerScript(Me, tmpScript, "vbscript", "showMsgClientScript", True, 0)
        End Select
        PubWeb.ReleaseComObject(pESM)

    End Sub

    ''' <summary>
    ''' On postback this runs after all control events, so the rebuild shows the effect of whichever
    ''' handler ran. A fresh visit was already built in Page_Load.
    ''' </summary>
    Private Sub Page_LoadComplete(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.LoadComplete
        If IsPostBack Then
            setdbgrid(CStr(Session("repref")))
        End If
    End Sub

    Private Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Unload
    End Sub

End Class
