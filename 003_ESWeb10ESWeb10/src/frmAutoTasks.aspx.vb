' Lists the automatic task plans for the current application and user in a paged, sortable grid,
' and deletes the plans the browser marks as selected. Page_Load checks the session, takes the
' starting page index and sort expression from the query string on first load, and then calls
' BuildGrd. The paging, sorting and delete handlers also call BuildGrd to rebuild the grid.
' ViewState carries CurrentPageIndex, PageCount and the sort keys between postbacks. BuildGrd
' recomputes PageCount and clamps the index before binding, and ShowButton then sets the
' navigation controls from those values.
Option Explicit On

Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Reflection
Imports System.Data.SqlClient
Imports ESCommon
Imports ESBP
Imports ESSystem
Imports System.Xml

Partial Public Class frmAutoTasks : Inherits ESBasePage
    ''' <summary>
    ''' Grid style, loaded from Session in Page_Load. BuildGrd and grid_itemDataBound both read it,
    ''' so it must be set before either one runs.
    ''' </summary>
    Private thisstyle As inc.styleInfo
#Region "按钮显示"
    '显示分页等按钮
    Public Sub ShowButton()
        btnGo.Visible = True
        lblCurPage.Text = CStr(ViewState("CurrentPageIndex") + 1)
        lblPageNum.Text = CStr(ViewState("PageCount"))

        ' On page 1, plain labels replace the first and previous buttons so those links cannot be
        ' clicked.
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

        ' The check compares text. With PageCount 3 and index 2, both labels read "3", so next and
        ' last are disabled. A single-page grid hides all four buttons.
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
#End Region

#Region "DataGrid排序"
    ''' <summary>
    ''' A repeat click on the same column flips the direction. A new column, or no stored direction,
    ''' starts at desc. Sorting Name twice gives "Name  desc" and then "Name  asc".
    ''' </summary>
    Public Sub dataGridSort(ByVal sender As Object, ByVal e As DataGridSortCommandEventArgs)
        Dim sDgridSortExp As String
        '相同列排序  
        If ViewState("sSortExpType") <> "" And ViewState("sSortExp") = e.SortExpression Then
            If ViewState("sSortExpType") = "desc" Then
                ViewState("sSortExpType") = "asc"
            ElseIf ViewState("sSortExpType") = "asc" Then
                ViewState("sSortExpType") = "desc"
            End If
        Else
            ViewState("sSortExpType") = "desc"
        End If
        ' Keeps the column so the next click can tell whether it is a repeat.
        ViewState("sSortExp") = e.SortExpression
        '不同列排序
        sDgridSortExp = e.SortExpression & "  " & ViewState("sSortExpType")

        ViewState("sDgridSortExp") = sDgridSortExp  '保存DataGrid排序信息到历史记录中

        BuildGrd(CStr(ViewState("CurrentPageIndex")), CStr(ViewState("sDgridSortExp")))

    End Sub
#End Region

#Region "转到某一页"

    Private Sub btnGo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGo.Click
        '检查文本如果不存在set=1
        If ViewState("PageCount") Is Nothing Then
            ' Only BuildGrd sets PageCount, so a missing value means no grid was built and there
            ' is no range to check against.
            txtCurPage.Text = ""
            Return
        End If
        If Not IsNumeric(txtCurPage.Text) Then
            txtCurPage.Text = CStr(1)
        End If
        ' Out-of-range input is clamped. For example, 9 with PageCount 4 becomes 4, and 0 becomes
        ' 1.
        If CInt(txtCurPage.Text) > ViewState("PageCount") Then
            txtCurPage.Text = CStr(ViewState("PageCount"))
        ElseIf CDbl(txtCurPage.Text) < 1 Then
            txtCurPage.Text = CStr(1)
        End If

        ' Converts the one-based page the user typed to the zero-based grid index: page 4 becomes
        ' index 3.
        ViewState("CurrentPageIndex") = CDbl(txtCurPage.Text) - 1
        BuildGrd(CStr(ViewState("CurrentPageIndex")), CStr(ViewState("sDgridSortExp")))

    End Sub
#End Region

#Region "处理翻到页"
    '处理第一页、上一页、下一页、最后一页
    Public Sub PageChange(ByVal sender As Object, ByVal e As CommandEventArgs)
        ' Works from the one-based page shown in lblCurPage. It relies on ShowButton hiding
        ' previous on page 1 and next on the last page.
        Select Case e.CommandArgument

            Case "first"
                lblCurPage.Text = CStr(1)
            Case "pre"
                lblCurPage.Text = CStr(CDbl(lblCurPage.Text) - 1)
            Case "next"
                lblCurPage.Text = CStr(CDbl(lblCurPage.Text) + 1)
            Case "last"
                lblCurPage.Text = CStr(ViewState("PageCount"))
        End Select
        ViewState("CurrentPageIndex") = CDbl(lblCurPage.Text) - 1
        BuildGrd(CStr(ViewState("CurrentPageIndex")), CStr(ViewState("sDgridSortExp")))

    End Sub
#End Region

#Region "增加grid"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Stops with an error when the session has no connection or when workByReplacer is set.
        If Session("conn") Is Nothing OrElse thisConn.workByReplacer Then
            errWindow.errDebug(Me, 3859, mRm.GetString("S00272"), True)
            Exit Sub
        End If
        If mRm IsNot Nothing Then Page.DataBind()
        thisstyle = CType(Session("GridStyleStructure"), inc.styleInfo)
        If Not IsPostBack Then
            ' An empty value or the text "undefined" counts as unset, and falls back to index 0
            ' and no sort.
            If Not (Request("sSendDgridCurPage") = "") And Not (Request("sSendDgridCurPage") = "undefined") Then
                ViewState("CurrentPageIndex") = Request("sSendDgridCurPage").Trim
            Else
                ViewState("CurrentPageIndex") = 0
            End If
            If Not (Request("sSendDgridSortExp") = "") And Not (Request("sSendDgridSortExp") = "undefined") Then
                ViewState("sDgridSortExp") = Request("sSendDgridSortExp").Trim  '初始化DataGrid排序信息
            Else
                ViewState("sDgridSortExp") = ""
            End If

        End If
        ' Runs on every request, so on a postback the grid is built here and again by whichever
        ' event handler fires.
        BuildGrd(CStr(ViewState("CurrentPageIndex")), CStr(ViewState("sDgridSortExp")))

    End Sub

    ''' <summary>
    ''' Loads every plan into an in-memory table, and the DataGrid then pages it. sCurPage is a
    ''' zero-based index passed as text.
    ''' </summary>
    Private Sub BuildGrd(ByVal sCurPage As String, ByVal sSorExp As String)
        Dim dt As New DataTable
        Dim rowAdd As DataRow

        Dim afps As ESSystem.ESAFPlans = New ESSystem.ESAFPlans

        Try
            With dt
                ' The headers are localized resource strings, while id keeps a fixed name. The
                ' column order must match Enum_grdCol.
                .Columns.Add(New DataColumn(mRm.GetString("S54805"), GetType(System.String)))
                .Columns.Add(New DataColumn(mRm.GetString("S54806"), GetType(System.String)))
                .Columns.Add(New DataColumn(mRm.GetString("S54807"), GetType(System.String)))
                .Columns.Add(New DataColumn("id", GetType(System.String)))
            End With
            Dim tempState As ESCommon.CESType_ConnState = thisConn.m_state
            ' Points the plan list at the ESSystem database, using the current connection state.
            tempState.db = "ESSystem"
            afps.conn(tempState)

            ' On failure the method returns before the paging labels and buttons are refreshed.
            If Not afps.GetAll(thisConn.m_state.appId, thisConn.m_state.userId) Then
                errWindow.errDebug(Me, afps.errNumber, afps.errDescription, True)
                Exit Sub
            End If


            Dim i As Integer
            Dim count As Integer = afps.Count()
            ' The plan collection is indexed from 1 to Count.
            For i = 1 To count
                Dim afp As ESSystem.ESAFPlan = afps.item(i)
                rowAdd = dt.NewRow
                rowAdd(0) = afp.Name
                rowAdd(1) = afp.Schedule.description()
                rowAdd(2) = afp.RtNames
                rowAdd(3) = afp.Id
                dt.Rows.Add(rowAdd)
                afp = Nothing
            Next
            Dim dvSorted As New DataView(dt)
            Dim PageSize As Integer
            PageSize = thisstyle.pageSize
            lblRecordNum.Text = CStr(afps.Count())
            ' There is always at least one page. For example, 0 records give 1 page, and 23
            ' records with a page size of 10 give 3 pages.
            ViewState("PageCount") = Math.Max(1, Math.Ceiling(CDbl(lblRecordNum.Text) / PageSize))
            ' Clamps both the stored index and the requested page. If a delete leaves 2 pages
            ' while index 2 is shown, both become 1.
            If ViewState("CurrentPageIndex") >= ViewState("PageCount") Then
                ViewState("CurrentPageIndex") = ViewState("PageCount") - 1
            End If
            If sCurPage >= ViewState("PageCount") Then
                sCurPage = ViewState("PageCount") - 1
            End If

            With Me.grd
                publicCls.DataStyleSet(Me.grd, thisstyle)
                .Width = Unit.Parse("98%")
                .DataSource = dvSorted
                .PageSize = PageSize
                .CurrentPageIndex = CInt(sCurPage)
                ' The handler is attached on every build.
                AddHandler .ItemDataBound, AddressOf grid_itemDataBound
                ' The sort expression applies only when the styled grid allows sorting.
                If .AllowSorting Then
                    dvSorted.Sort = sSorExp
                End If
                .DataBind()

            End With

        Catch oEx As System.Xml.XmlException
            ' The XML line number is reported as the error code. Both catch paths reset paging to
            ' a single empty page.
            errWindow.errDebug(Me, oEx.LineNumber, oEx.Message, True)

            lblRecordNum.Text = CStr(0)

            ViewState("PageCount") = 1
            ViewState("CurrentPageIndex") = 0
            ShowButton()
        Catch ex As Exception
            errWindow.errDebug(Me, -3001, ex.Message, True)
            lblRecordNum.Text = CStr(0)

            ViewState("PageCount") = 1
            ViewState("CurrentPageIndex") = 0
            ShowButton()
        Finally
            afps = Nothing

        End Try


        ' The property and delete buttons appear only when the current page has rows.
        btnProp.Visible = grd.Items.Count > 0
        btnDelete.Visible = grd.Items.Count > 0


        '隔行换色
        If thisstyle.turnflag = "1" Then
            ' Alternating colors are used only when turnflag is "1". In that case
            ' grid_itemDataBound skips hover coloring, so the two schemes never mix.
            Dim gridcount As Integer = grd.Items.Count
            Dim i As Integer
            For i = 0 To gridcount - 1
                If i Mod 2 = 0 Then
                    grd.Items(i).BackColor = System.Drawing.Color.FromName(thisstyle.turnColor1)
                Else
                    grd.Items(i).BackColor = System.Drawing.Color.FromName(thisstyle.turnColor2)
                End If
            Next
        End If
        ShowButton()

        If grd.Items.Count > 0 Then
            ' Keeps a valid selection by falling back to the first row when the index is unset or
            ' past the end.
            If (grd.SelectedIndex = -1) OrElse (grd.SelectedIndex > grd.Items.Count - 1) Then
                grd.SelectedIndex = 0
            End If
        End If

        ' Hides the id column by its Enum_grdCol position.
        setGridHiddenCols(grd, Enum_grdCol.grdCol_id, 0, True)

    End Sub
#Region "datagrid gridTable column"
    ''' <summary>
    ''' Column positions in the table built by BuildGrd.
    ''' </summary>
    Private Enum Enum_grdCol
        grdCol_Name = 0
        grdCol_Time = 1
        grdCol_Tmps = 2
        grdCol_id = 3
    End Enum
#End Region

#Region "datagrid 属性设定"
    ''' <summary>
    ''' Makes each row clickable. It passes the one-based row number and the selection colors to the
    ''' client-side setRow.
    ''' </summary>
    Private Sub grid_itemDataBound(ByVal sender As Object, ByVal e As DataGridItemEventArgs)
        e.Item.Style.Add("cursor", "pointer")
        e.Item.Attributes.Add("onclick", "setRow(" & (e.Item.ItemIndex + 1) & ",'" & thisstyle.thselBgColor & "','" & thisstyle.thoutColor & "')")
        e.Item.Cells(0).Width = Unit.Parse("40px")
        If thisstyle.turnflag = "1" Then
        Else

            Call publicCls.SetGridBgColorOnMouseover(e.Item, thisstyle.thselBgColor, thisstyle.thoverColor, thisstyle.thoutColor)
        End If
    End Sub
#End Region
#End Region

#Region "btn"

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        If Session("conn") Is Nothing Then Return
        ' hidSelIds holds comma-separated plan ids set by the browser. Nothing happens when it is
        ' empty.
        If String.IsNullOrEmpty(hidSelIds.Value) Then Exit Sub
        Dim afp As New ESSystem.ESAFPlan
        Dim tempState As ESCommon.CESType_ConnState = thisConn.m_state
        tempState.db = "ESSystem"
        afp.conn(tempState)


        Dim statEdited As Boolean = False
        Dim errStr As String = ""
        ' Every entry must be integer text, because CInt throws otherwise. Failures are collected
        ' into errStr and shown together, with the error number of the last attempt.
        Dim arrIDs As String() = hidSelIds.Value.Split(","c)
        Dim i As Integer
        For i = 0 To arrIDs.Length - 1
            afp.Id = CInt(arrIDs(i))
            If Not afp.Delete() Then
                f_appItemToList(afp.errDescription, errStr, ",", True)
            Else
                '记录日计划变化
                statEdited = True
            End If
        Next

        If errStr.Length > 0 Then
            errWindow.errDebug(Me, afp.errNumber, errStr, True)
        End If
        ' Clears the selection before the rebuild so deleted ids are not kept.
        Me.hidSelIds.Value = ""
        Me.hidSelNames.Value = ""

        BuildGrd(CStr(ViewState("CurrentPageIndex")), CStr(ViewState("sDgridSortExp")))

        ' Sends the schedule-change message only if at least one delete succeeded.
        If statEdited Then
            Call IMC.SendMsgOfSchChange(thisConn)
        End If

    End Sub
#End Region
End Class
