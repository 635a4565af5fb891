' Shows the current user's in-progress work items in a paged, sortable DataGrid and lets the user
' check selected items back in, either one row at a time or several at once. setDbGrid runs the
' paged query and showGrid copies the recordset into a DataTable, binds it and sizes the grid.
' Paging and sorting handlers change ViewState or the hidden sort field and then call setDbGrid
' again. ViewState carries CurrentPageIndex, PageCount and thisColIndex across postbacks, and the
' check-in handlers need thisColIndex to find the hidden id cells.
Imports System.Drawing
Imports System.Web.UI.WebControls

Partial Public Class Appfunc_Doing
    Inherits ESBasePage

    '======================================================================================
    ' 变量定义
    '======================================================================================
    '当前页网址，主要用于弹出页面回传
    Private aepUrl As String
    '升序排序字段名称
    Private msOrdByFld As String = ""
    '升序降序条件
    Private miOrdBy As Long = 0
    '用于记录每行的字节数，计算字段宽度
    Private varrayList As New ArrayList
    '当前查询的记录总数
    Private miRecordCount As Integer = 0
    ''' <summary>
    ''' Grid style settings taken from the session on each load; showGrid and grid_itemDataBound
    ''' read page size, fonts and colours from it.
    ''' </summary>
    Private thisstyle As inc.styleInfo
    ' 创建一个维护所有列的索引的结构
    Dim thisColIndex As colIndex
    '=====================================================================================
    'showButton
    ' Description: 显示DataGrid 控件中的按钮
    '=====================================================================================
    Public Sub ShowButton()
        ' Page numbers are 1-based here, and CurrentPageIndex is 0-based, so index 0 shows "1".
        btnGo.Visible = True
        lblCurPage.Text = CStr(ViewState("CurrentPageIndex") + 1)
        lblPageNum.Text = CStr(ViewState("PageCount"))
        ' On the first page the plain labels replace the First/Previous buttons, so a "pre"
        ' command can never take the page below 1.
        If CDbl(lblCurPage.Text) = 1 Then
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
        ' Compares the texts, so with PageCount 3 and index 2 both read "3" and Next/Last are
        ' hidden.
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
    ''' Keeps txtSortField in the form "field asc" or "field desc". Clicking the column that is
    ''' already sorted flips the direction, and clicking any other column starts at asc. Example:
    ''' "name asc" then clicking name gives "name desc"; clicking date instead gives "date asc".
    ''' </summary>
    Public Sub dataGridSort(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles dbGrid1.SortCommand
        Dim msTempSort As String = ""
        Dim KeyFieldName As String
        If txtSortField.Value.ToLower.IndexOf(" desc") = -1 And txtSortField.Value.ToLower.IndexOf(" asc") = -1 Then  '默认是 ASC
            msTempSort = " asc"
        Else
            ' The field name is the text before the first space, so field names are assumed to
            ' hold no spaces.
            KeyFieldName = txtSortField.Value.Substring(0, txtSortField.Value.IndexOf(" "))

            If KeyFieldName = e.SortExpression Then
                If txtSortField.Value.ToLower.IndexOf(" asc") = -1 Then
                    msTempSort = " asc"
                Else
                    msTempSort = " desc"
                End If
            Else
                msTempSort = " asc"
            End If
        End If
        txtSortField.Value = e.SortExpression & msTempSort
        setDbGrid()
    End Sub

    ''' <summary>
    ''' Clamps the typed page to the range 1..PageCount before turning it into a 0-based index.
    ''' Example: PageCount 5 and input 9 gives page 5, which is index 4.
    ''' </summary>
    Private Sub btnGo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGo.Click
        '当前页数不为数字时，把当前页数设置成1
        If Not IsNumeric(txtCurPage.Text) Then
            txtCurPage.Text = 1
        End If
        '当前页数大于总页数时，把当前页数设置为总页数
        If txtCurPage.Text > ViewState("PageCount") Then
            txtCurPage.Text = ViewState("PageCount")
        ElseIf CDbl(txtCurPage.Text) < 1 Then  '当前页数小于1时，把当前页数设置成1
            txtCurPage.Text = 1
        End If
        ViewState("CurrentPageIndex") = CDbl(txtCurPage.Text) - 1
        setDbGrid()
    End Sub

    ''' <summary>
    ''' Works on the displayed page number, then stores it back as a 0-based index. The buttons
    ''' hidden by ShowButton keep "pre" and "next" inside 1..PageCount.
    ''' </summary>
    Public Sub PageChange(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.CommandEventArgs)
        Dim placeNum As String = e.CommandArgument.ToString()
        '选择操作
        Select Case placeNum
            '返回首页
            Case "first"
                lblCurPage.Text = 1
                '前一页
            Case "pre"
                ' The label text is converted to a number, decremented, and written back as text.
                lblCurPage.Text -= 1
                '后一页
            Case "next"
                lblCurPage.Text += 1
                '最后一页
            Case "last"
                lblCurPage.Text = ViewState("PageCount")
        End Select
        ViewState("CurrentPageIndex") = CDbl(lblCurPage.Text) - 1
        setDbGrid()
    End Sub

    '=======================================================
    'Service：Page_Init的事件
    '1：设置thisColIndex隐藏列
    'Create Date: 2005.11.17
    '=======================================================
    Protected Sub Page_Init1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Init
        ' Restores the column index saved by an earlier showGrid, if one exists.
        If Not ViewState("thisColIndex") Is Nothing Then
            thisColIndex = ViewState("thisColIndex")
        End If
    End Sub


    '=======================================================
    'Service：Page_Load的事件
    '1：数据库是否连接。
    '2：是否第一次加载页面，数据初始化操作
    'Create Date:2005.03.11 3.12 11.9
    '=======================================================
    Protected Sub Page_Load1(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        aepUrl = "../Appfunc/Doing.aspx"

        ' Without a connection in the session, the page reports an error and loads no data.
        If Session("conn") Is Nothing Then
            errWindow.errDebug(Me, 3859, mRm.GetString("S00272"), True)
            If mRm Is Nothing = False Then
                Me.Page.DataBind()
            End If
            Exit Sub
        Else
            thisstyle = Session("GridStyleStructure")
            ' The grid is loaded only on the first request; on postbacks the event handlers reload
            ' it after they change the state.
            If Not IsPostBack Then
                If mRm Is Nothing = False Then
                    Me.Page.DataBind()
                End If
                ViewState("CurrentPageIndex") = 0

                ' Clears the saved sort state along with resetting to the first page.
                ViewState("sortdbGrid1") = ""
                setDbGrid()
            End If
        End If

    End Sub
    '=======================================================
    'Service：翻页后重新加载工作项数据
    'Create Date:2005.03.11 3.12 11.9
    '=======================================================
    Sub setDbGrid()
        Dim iRecordcount As Integer
        ' The sort text from txtSortField is passed with msOrdByFld and miOrdBy, which GetList
        ' then receives as the ordering.
        publicCls.getOrderInfo(txtSortField.Value, msOrdByFld, miOrdBy)

        Dim iRecordPerPage As Integer
        iRecordPerPage = thisstyle.pageSize

        Dim sFieldList As String = ESVbPub.GetShowField(Me, thisConn, "workings")
        Dim em As ESCore.ESWorkItems = New ESCore.ESWorkItemsClass
        em.connect(thisConn.m_state)
        ' Requests one page of work items in the working state; the page number sent is
        ' CurrentPageIndex + 1 and the page size comes from the grid style.
        Dim rs As ESCommon.IRecordset = em.GetList(thisConn.m_state.userId, ESCore.CESEnum_wiState.wiWorking, , iRecordPerPage, ViewState("CurrentPageIndex") + 1, sFieldList, msOrdByFld, miOrdBy, thisConn.replacerId, iRecordcount)
        If em.errNumber <> 0 Then
            errWindow.errDebug(Me, em.errNumber - VBObjectError, em.errDescription, True)
        ElseIf Not rs.EOF Then
            ' If the query gives back no count, the recordset's TotalCount is used instead.
            If iRecordcount = 0 Then
                iRecordcount = rs.TotalCount
            End If
            miRecordCount = iRecordcount
            dbGrid1.Visible = True
            showGrid(dbGrid1, rs)
            ' Only a non-empty result returns here. Both the error path and the empty path drop
            ' through, hide the grid and reset paging to a single page.
            Exit Sub
        End If
        dbGrid1.Visible = False
        lblRecordNum.Text = 0
        ViewState("PageCount") = 1
        ViewState("CurrentPageIndex") = 0
        ShowButton()
    End Sub

    ''' <summary>
    ''' Builds a DataTable with one column per recordset field, copies every remaining record into
    ''' it and binds it to the grid. It then derives the page count, the grid width, row colours and
    ''' the selection.
    ''' </summary>
    Private Sub showGrid(ByVal g As DataGrid, ByRef rs As ESCommon.IRecordset)
        If rs.EOF Then
            Exit Sub
        End If
        Dim hiddenClms As String = ""

        Dim i, j, strfieldsize As Integer
        Dim newcolumnname As String
        Dim headfieldsize As Integer

        Try
            '隐藏列
            hiddenClms = ESVbPub.GetHiddenCols(rs, thisColIndex, "", True, strfieldsize)
            ViewState("thisColIndex") = thisColIndex
            Dim dt As New DataTable
            For i = 0 To rs.FieldCount - 1
                newcolumnname = rs.FieldName(i)
                dt.Columns.Add(newcolumnname)
                dt.Columns(dt.Columns.Count - 1).AllowDBNull = True
                ' Fields whose FieldType is 4 become DateTime columns; every other column keeps
                ' the DataTable default type.
                If rs.FieldType(i) = 4 Then
                    dt.Columns(dt.Columns.Count - 1).DataType = System.Type.GetType("System.DateTime")
                End If
            Next
            Dim iPageSize As Integer = thisstyle.pageSize
            ' The record total comes from the loader; strfieldsize is reused for the width at
            ' 415.
            lblRecordNum.Text = miRecordCount
            ' PageCount is at least 1. Example: 45 records with page size 20 gives ceil(2.25) = 3
            ' pages; 0 records gives 1.
            ViewState("PageCount") = Math.Max(1, Math.Ceiling(CDbl(lblRecordNum.Text) / iPageSize))
            ' Moves the index back to the last page when fewer pages remain than before.
            If (ViewState("CurrentPageIndex") + 1) > ViewState("PageCount") Then
                ViewState("CurrentPageIndex") = ViewState("PageCount") - 1
            End If
            'used to avoid the wrong display of the last page when DELETE or CheckIn
            Dim row As DataRow
            Dim colValue As Object

            i = 0
            While Not (rs.EOF Or rs.BOF)
                row = dt.NewRow
                For j = 0 To rs.FieldCount - 1
                    colValue = rs.Fields(j)
                    row(j) = colValue
                Next

                dt.Rows.Add(row)
                rs.moveNext()
                i += 1
            End While

            Dim dv As New DataView(dt)

            With g
                CType(.Columns(1), System.Web.UI.WebControls.ButtonColumn).Text = mRm.GetString("S00186")
                publicCls.DataStyleSet(g, thisstyle)
                .DataSource = dv
                .PageSize = iPageSize
                ' DataBind raises the item-bound event once per item, which fills varrayList with
                ' each row's byte count before the width is worked out below.
                .DataBind()

                If thisstyle.setHWeight = "1" Then
                    .Width = Unit.Parse("96%")
                Else
                    ' Takes the largest row byte count and multiplies it by each font size minus
                    ' one, using the wider result. Example: 120 bytes with sizes "12" and "14"
                    ' gives 1320 and 1560, so the width is 1560.
                    j = 0 '查找出包括表头、内容最大的宽度
                    For i = 0 To varrayList.Count - 1
                        If Val(varrayList(i)) > j Then
                            j = Val(varrayList(i))
                        End If
                    Next

                    strfieldsize = j * (Val(thisstyle.thbgFontSize) - 1)
                    headfieldsize = j * (Val(thisstyle.HbgFontSize) - 1)

                    If strfieldsize > headfieldsize Then
                        .Width = Unit.Parse(strfieldsize.ToString)
                    Else
                        .Width = Unit.Parse(headfieldsize.ToString)
                    End If
                End If

                If .AllowSorting Then
                    publicCls.setGridHeaderText(g, txtSortField.Value)
                End If
                .Attributes.Add("style", "border:1px;margin-top: 20px;margin-left: 20px;margin-bottom: 10px;border-top:1px #666 solid;border-right:1px #666 solid;border-left:1px #666 solid")
            End With

        Catch Ex As System.Xml.XmlException
            ' The XML error path also resets paging and refreshes the pager buttons; the general
            ' path below resets paging but leaves the buttons as they were.
            errWindow.errDebug(Me, Ex.LineNumber, Ex.Message, True)
            lblRecordNum.Text = 0
            ViewState("PageCount") = 1
            ViewState("CurrentPageIndex") = 0
            ShowButton()
            Exit Sub
        Catch Exc As Exception
            errWindow.errDebug(Me, -491, Exc.Message, True)
            lblRecordNum.Text = 0
            ViewState("PageCount") = 1
            ViewState("CurrentPageIndex") = 0
            Exit Sub
        End Try


        ' When alternating colours are on, even item indexes get turnColor1 and odd ones get
        ' turnColor2.
        If thisstyle.turnflag = "1" Then
            Dim R As Integer = g.Items.Count
            For i = 0 To R - 1
                If (i Mod 2) = 0 Then
                    g.Items(i).BackColor = Color.FromName(thisstyle.turnColor1)
                Else
                    g.Items(i).BackColor = Color.FromName(thisstyle.turnColor2)
                End If
            Next i
        End If
        ShowButton()

        ' Selects the first row when nothing is selected or the old selection is beyond the
        ' current rows.
        If g.SelectedIndex = -1 And g.Items.Count > 0 Then g.SelectedIndex = 0
        If g.SelectedIndex > g.Items.Count - 1 Then g.SelectedIndex = 0

        ' Hiding columns last keeps the id cells in each item, where the check-in handlers read
        ' their Text.
        ESVbPub.setGridHiddenCols(g, hiddenClms, 0, False)
    End Sub

    '=======================================================
    'Service：dbGrid的ItemCommand的事件
    '如果选择"回退检出"。
    'Create Date:2005.03.11 3.12 11.9
    '=======================================================
    Private Sub dbGrid_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles dbGrid1.ItemCommand
        Dim item As DataGridItem
        Dim em As ESCore.ESM
        Dim tempscript As String
        If Not ViewState("thisColIndex") Is Nothing Then
            thisColIndex = ViewState("thisColIndex")
        End If

        item = e.Item
        Select Case e.CommandName
            '回退检出
            Case "undo"
                em = New ESCore.ESMClass
                em.connect(thisConn.m_state, "", 1)
                ' The id cells sit at the thisColIndex offsets plus the number of declared
                ' columns, since the grid's generated data columns follow the declared ones. If
                ' the check-in fails, the error is shown and the grid is not reloaded.
                If Not em.CheckIn(e.Item.Cells(thisColIndex.rcId + dbGrid1.Columns.Count).Text, e.Item.Cells(thisColIndex.wiId + dbGrid1.Columns.Count).Text, Nothing) Then
                    errWindow.errDebug(Me, em.errNumber - VBObjectError, em.errDescription, True)
                    em = Nothing
                    Exit Sub
                End If
                em = Nothing
                setDbGrid()
                ' Builds a client VBScript message box from the resource strings, shown after the
                ' reloaded grid.
                tempscript = "MsgBox space(5) & """ & mRm.GetString("S00187") & """ & space(15), vbInformation+vbOKOnly,""" & mRm.GetString("S00147") & """" + vbCr
                errWindow.innerScript(Me, tempscript, "vbscript", "showMsgClientScript")
        End Select
    End Sub

    ''' <summary>
    ''' Styles every cell and any link inside it with the Hbg font settings. Items without a
    ''' DataItem are then restyled with the thbg settings. Finally it records the item's total text
    ''' byte count for the width calculation in showGrid.
    ''' </summary>
    Private Sub grid_itemDataBound(ByVal sender As Object, ByVal e As DataGridItemEventArgs)
        Dim i, maxCount As Long
        Dim strwords As Integer = 0
        Dim filedcell As TableCell
        Dim fieldL As LinkButton   '链接
        maxCount = e.Item.Cells.Count
        For i = 0 To maxCount - 1
            filedcell = e.Item.Cells(i)
            filedcell.Style.Add("font-size", thisstyle.HbgFontSize.ToString)
            filedcell.Style.Add("color", thisstyle.HbgFontColor)

            If filedcell.Controls.Count > 0 Then
                ' The control type name is compared without case, so both plain and DataGrid link
                ' buttons get styled.
                If String.Compare(filedcell.Controls(0).GetType().Name, "linkbutton", True) = 0 Or String.Compare(filedcell.Controls(0).GetType().Name, "datagridlinkbutton", True) = 0 Then
                    fieldL = CType(filedcell.Controls(0), LinkButton)
                    fieldL.Style.Add("font-size", thisstyle.HbgFontSize.ToString)
                    fieldL.Style.Add("color", thisstyle.HbgFontColor)
                ElseIf String.Compare(filedcell.Controls(0).GetType().Name, "HyperLink", True) = 0 Then
                    Dim filedHL As HyperLink
                    filedHL = CType(filedcell.Controls(0), HyperLink)
                    filedHL.Style.Add("font-size", thisstyle.HbgFontSize.ToString)
                    filedHL.Style.Add("color", thisstyle.HbgFontColor)
                End If
            End If
            filedcell = Nothing
        Next


        If e.Item.DataItem Is Nothing Then
            maxCount = e.Item.Cells.Count
            For i = 0 To maxCount - 1
                filedcell = e.Item.Cells(i)
                filedcell.Style.Add("font-size", thisstyle.thbgFontSize.ToString)
                filedcell.Style.Add("color", thisstyle.thbgFontColor)
                If filedcell.Controls.Count > 0 Then
                    If String.Compare(filedcell.Controls(0).GetType().Name, "linkbutton", True) = 0 Or String.Compare(filedcell.Controls(0).GetType().Name, "datagridlinkbutton", True) = 0 Then
                        fieldL = CType(filedcell.Controls(0), LinkButton)
                        fieldL.Style.Add("font-size", thisstyle.thbgFontSize.ToString)
                        fieldL.Style.Add("color", thisstyle.thbgFontColor)
                    ElseIf String.Compare(filedcell.Controls(0).GetType().Name, "HyperLink", True) = 0 Then
                        Dim filedHL As HyperLink
                        filedHL = CType(filedcell.Controls(0), HyperLink)
                        filedHL.Style.Add("font-size", thisstyle.thbgFontSize.ToString)
                        filedHL.Style.Add("color", thisstyle.thbgFontColor)
                    End If
                End If
                filedcell = Nothing
            Next
        End If
        publicCls.SetGridBgColorOnMouseover(e.Item, thisstyle.thselBgColor, thisstyle.thoverColor, thisstyle.thoutColor)
        ' Counts bytes with Encoding.Default, so a character can count as more than one byte, and
        ' the sum covers all cells of the item.
        For i = 0 To maxCount - 1
            Dim utf8 As System.Text.Encoding
            utf8 = System.Text.Encoding.Default
            strwords = strwords + utf8.GetByteCount(e.Item.Cells(i).Text)
        Next

        varrayList.Add(strwords.ToString)
    End Sub

    ''' <summary>
    ''' Checks in every row whose first-cell checkbox is ticked, counting both the selected rows and
    ''' the successful check-ins. It then reports the result and reloads the grid.
    ''' </summary>
    Protected Sub btnRollBack_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRollBack.Click
        '保存字符串
        Dim id As String
        Dim wi_id As String
        Dim i, successedNumber, selectCount As Long

        Dim em As ESCore.ESM = New ESCore.ESMClass
        em.connect(thisConn.m_state, "", 1)
        If Not ViewState("thisColIndex") Is Nothing Then thisColIndex = ViewState("thisColIndex")
        For i = 0 To dbGrid1.Items.Count - 1
            Try
                '取得每行 回退
                Dim chk1 As System.Web.UI.HtmlControls.HtmlInputCheckBox = TryCast(dbGrid1.Items(i).Cells(0).Controls(0), System.Web.UI.HtmlControls.HtmlInputCheckBox)
                If chk1.Checked = False Then
                    Continue For
                End If
            Catch ex As Exception
                Exit Sub
            End Try

            selectCount = selectCount + 1
            id = dbGrid1.Items(i).Cells(thisColIndex.rcId + dbGrid1.Columns.Count).Text
            wi_id = dbGrid1.Items(i).Cells(thisColIndex.wiId + dbGrid1.Columns.Count).Text
            ' A failed check-in does not stop the loop, so later selected rows are still tried and
            ' em keeps the most recent error.
            If em.CheckIn(id, wi_id, Nothing) Then
                successedNumber = successedNumber + 1
            End If
        Next
        ' With nothing ticked, the user gets an alert and the grid is reloaded.
        If selectCount = 0 Then
            errWindow.innerScript(Me, "alert('" + mRm.GetString("S24576") + "');", "JavaScript", "showMsgClientScript")
            setDbGrid()
            Exit Sub
        End If

        ' When nothing succeeded the grid is reloaded and the last error is shown.
        If successedNumber > 0 Then
            ' The resource message is filled with the selected and successful counts. Example: 5
            ' ticked with 3 checked in passes 5 and 3.
            errWindow.innerScript(Me, "alert('" + PubWeb.rmFunc(mRm.GetString("S24577"), selectCount, successedNumber) + "');", "JavaScript", "showMsgClientScript")
            setDbGrid()
            Exit Sub
        End If
        setDbGrid()
        errWindow.errDebug(Me, em.errNumber - VBObjectError, em.errDescription, True)
    End Sub

End Class
