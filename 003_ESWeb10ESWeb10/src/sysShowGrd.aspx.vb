Imports Microsoft.VisualBasic
Imports System
Imports System.Drawing
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports ESSa10

Public Class sysShowGrd
	Inherits ESBasePage

	''' <summary>
	''' Grid style object read from the session on every Page_Load. It supplies the page size,
	''' fonts, row colors, the alternating-row flag and the colors passed to the client setRow
	''' script, so both grid builders and both row handlers need Page_Load to have set it first.
	''' </summary>
	Private thisstyle As ESWeb10.inc.styleInfo

	'用户列
	Private Enum Enum_UserCol
		'id
		Col_userId = 1
		'姓名
		Col_userName
		'用户登录名
		Col_userLogin
		'所属单位
		Col_userDept
		'内置
		Col_userBuiltIn
		'状态
		Col_userState
	End Enum

	'部门列
	Private Enum Enum_DeptCol
		'部门编码列
		Col_deptNo = 1
		'部门名称列
		Col_deptName
		'是否组织列
		Col_isOrg
		'是否外部单位列
		Col_isOuter
		'id列
		Col_deptId
	End Enum

	''' <summary>
	''' 显示或隐藏翻页按钮
	''' </summary>
	''' <remarks></remarks>
	Public Sub ShowButton()
		' Refreshes the pager from ViewState. CurrentPageIndex is zero-based, so it is shown plus
		' one. At each end, the plain labels replace the first/previous or next/last buttons,
		' which keeps PageChange from stepping below page 1 or past PageCount.
		btnGo.Visible = True
		lblCurPage.Text = Me.ViewState("CurrentPageIndex") + 1
		lblPageNum.Text = CStr(Me.ViewState("PageCount"))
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
		' The last-page test compares the two label texts as strings. With PageCount 1 both read
		' "1", so all four navigation buttons are hidden.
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
	''' Clicking the same column again flips the direction, while a new column, or one with no
	''' earlier direction, starts at desc. For example, clicking Name gives "Name  desc" and
	''' clicking it again gives "Name  asc".
	''' </summary>
	Public Sub dataGridSort(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs)
		If Me.ViewState("sSortExpType") <> "" And Me.ViewState("sSortExp") = e.SortExpression Then
			If Me.ViewState("sSortExpType") = "desc" Then
				Me.ViewState("sSortExpType") = "asc"
			ElseIf Me.ViewState("sSortExpType") = "asc" Then
				Me.ViewState("sSortExpType") = "desc"
			End If
		Else
			Me.ViewState("sSortExpType") = "desc"
		End If
		Me.ViewState("sSortExp") = e.SortExpression
		Dim strSortExp As String = e.SortExpression & "  " & Me.ViewState("sSortExpType")
		' The combined expression is kept in ViewState so that paging, jumping and every postback
		' rebuild reuse the current sort order.
		Me.ViewState("sDgridSortExp") = strSortExp
		If Me.ViewState("t") = "dept" Then
			BuildGrdDepts(CStr(Me.ViewState("CurrentPageIndex")), CStr(Me.ViewState("sDgridSortExp")))
		ElseIf Me.ViewState("t") = "user" Then
			BuildGrdUsers(CStr(Me.ViewState("CurrentPageIndex")), CStr(Me.ViewState("sDgridSortExp")))
		End If
	End Sub

	Private Sub btnGo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGo.Click
		' No PageCount means no grid has been built yet, so the typed page number is only cleared.
		If Me.ViewState("PageCount") Is Nothing Then
			txtCurPage.Text = ""
			Exit Sub
		End If
		' The input is clamped into 1..PageCount before it becomes a zero-based index. With
		' PageCount 3, entering 7 gives page 3 (index 2), and entering text gives page 1 (index
		' 0).
		If Not IsNumeric(txtCurPage.Text) Then
			txtCurPage.Text = 1
		End If
		If CInt(txtCurPage.Text) > Me.ViewState("PageCount") Then
			txtCurPage.Text = Me.ViewState("PageCount")
		ElseIf CDbl(txtCurPage.Text) < 1 Then
			txtCurPage.Text = 1
		End If
		Me.ViewState("CurrentPageIndex") = CDbl(txtCurPage.Text) - 1
		'date: 2013/9/22 , desc: 添加界面,同dataGridSort方法中的思路 
		If Me.ViewState("t") = "dept" Then
			BuildGrdDepts(CStr(Me.ViewState("CurrentPageIndex")), CStr(Me.ViewState("sDgridSortExp")))
		ElseIf Me.ViewState("t") = "user" Then
			BuildGrdUsers(CStr(Me.ViewState("CurrentPageIndex")), CStr(Me.ViewState("sDgridSortExp")))
		End If
	End Sub

	''' <summary>
	''' The new page is worked out from the current label text. Because ShowButton hides
	''' first/previous on page 1 and next/last on the last page, pre and next stay in range.
	''' </summary>
	Public Sub PageChange(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.CommandEventArgs)
		Select Case e.CommandArgument
			Case Is = "first"
				lblCurPage.Text = 1
			Case Is = "pre"
				lblCurPage.Text = lblCurPage.Text - 1
			Case Is = "next"
				lblCurPage.Text = lblCurPage.Text + 1
			Case Is = "last"
				lblCurPage.Text = Me.ViewState("PageCount")
		End Select
		' Stores the zero-based index, then rebuilds whichever grid type the page was opened for,
		' keeping the current sort expression.
		Me.ViewState("CurrentPageIndex") = lblCurPage.Text - 1
		'date: 2013/9/22 , desc: 添加界面,同dataGridSort方法中的思路 
		If Me.ViewState("t") = "dept" Then
			BuildGrdDepts(CStr(Me.ViewState("CurrentPageIndex")), CStr(Me.ViewState("sDgridSortExp")))
		ElseIf Me.ViewState("t") = "user" Then
			BuildGrdUsers(CStr(Me.ViewState("CurrentPageIndex")), CStr(Me.ViewState("sDgridSortExp")))
		End If
	End Sub

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		' Must run before any grid build, since every builder and row handler reads this style.
		thisstyle = Session("GridStyleStructure")

		If Not IsPostBack Then
			' The page's own binding expressions are bound only on the first request, and only
			' when the resource manager is present.
			If mRm IsNot Nothing Then Me.Page.DataBind()

			'检查会话状态,如会话超时,则直接退出
			If Session("conn") Is Nothing Then
				' A missing connection in the session is treated as an expired session: the error
				' is reported and no grid is built.
				errWindow.errDebug(Me, 3859, mRm.GetString("S00272"), True)
				Exit Sub
			End If

			InitData()

			' Without a t value there is no grid type to show, so the page stays empty.
			If Me.ViewState("t") = "" Then Exit Sub

			If Me.ViewState("t") = "dept" Then
				BuildGrdDepts(CStr(Me.ViewState("CurrentPageIndex")), CStr(Me.ViewState("sDgridSortExp")))
			ElseIf Me.ViewState("t") = "user" Then
				BuildGrdUsers(CStr(Me.ViewState("CurrentPageIndex")), CStr(Me.ViewState("sDgridSortExp")))
			End If
		Else
			' On every postback the grid is rebuilt from the values kept in ViewState. Event
			' handlers such as sorting or paging run after this and rebuild it again with their
			' updated values.
			If Me.ViewState("t") = "dept" Then
				BuildGrdDepts(CStr(Me.ViewState("CurrentPageIndex")), CStr(Me.ViewState("sDgridSortExp")))
			ElseIf Me.ViewState("t") = "user" Then
				BuildGrdUsers(CStr(Me.ViewState("CurrentPageIndex")), CStr(Me.ViewState("sDgridSortExp")))
			End If
		End If
	End Sub

	''' <summary>
	''' Copies the query-string settings into ViewState and hidden fields so they survive postbacks
	''' and can be read by client script. Absent values become empty strings.
	''' </summary>
	Private Sub InitData()
		If Not Request.QueryString("t") Is Nothing Then
			Me.ViewState("t") = Request.QueryString("t")
		Else
			Me.ViewState("t") = ""
		End If
		If Not Request.QueryString("rootDeptId") Is Nothing Then
			Me.ViewState("rootDeptId") = Request.QueryString("rootDeptId")
		Else
			Me.ViewState("rootDeptId") = ""
		End If
		If Not Request.QueryString("rootDeptName") Is Nothing Then
			' The department name arrives URL-encoded and is decoded before it is stored and
			' copied to hidDeptName.
			Me.ViewState("rootDeptName") = Server.UrlDecode(Request.QueryString("rootDeptName"))
		Else
			Me.ViewState("rootDeptName") = ""
		End If

		If Request.QueryString("isOuter") IsNot Nothing Then
			hidIsOuter.Value = Request.QueryString("isOuter")
		Else
			hidIsOuter.Value = ""
		End If

		hidType.Value = Me.ViewState("t")
		hidDeptName.Value = Me.ViewState("rootDeptName")
		hidDeptId.Value = Me.ViewState("rootDeptId")


		'设置显示/隐藏一些控件
		If Me.ViewState("t") = "user" Then
			'隐藏单位管理员按钮
			btnDeptAdmin.Style.Add("display", "none")
		End If
		' For the department view, the user-only actions are hidden by style, so they stay in the
		' page but do not display.
		If Me.ViewState("t") = "dept" Then
			'隐藏用户的解锁、清空密码、交接工作、交接设定按钮
			btnUnLock.Style.Add("display", "none")
			btnClearPwd.Style.Add("display", "none")
			btnHandOverJob.Style.Add("display", "none")
			btnHandOverJob.Style.Add("display", "none")
			btnHandOverDesign.Style.Add("display", "none")
		End If
		' Request() reads both the query string and the form. The literal "undefined" sent by
		' client script is treated like a missing value, so the page index falls back to 0 and the
		' sort to none.
		If Request("sSendDgridCurPage") <> "" And Request("sSendDgridCurPage") <> "undefined" Then
			Me.ViewState("CurrentPageIndex") = CStr(Request("sSendDgridCurPage")).Trim
		Else
			Me.ViewState("CurrentPageIndex") = 0
		End If

		If Request("sSendDgridSortExp") <> "" And Request("sSendDgridSortExp") <> "undefined" Then
			Me.ViewState("sDgridSortExp") = CStr(Request("sSendDgridSortExp")).Trim
		Else
			Me.ViewState("sDgridSortExp") = ""
		End If

	End Sub

	''buildGrdDepts，创建DataGrid所需的表格数据
	Private Sub BuildGrdDepts(ByVal sCurPage As String, ByVal sSorExp As String)
		' Loads the departments under rootDeptId, copies them into a DataTable and binds one page
		' of an optionally sorted DataView. It then sets the pager, alternating colors, button
		' state and default selection.
		Dim iRow As Integer
		Dim count As Integer
		Dim mESDept As ESSa10.ESDept = New ESSa10.ESDept
		Dim mESDepts As ESSa10.ESDepts = New ESSa10.ESDepts
		Dim mESHome As ESSa10.ESHome
		Dim turnLen As Integer
		Dim turnCount As Integer
		Dim mdr As DataRow
		Dim mdt As DataTable = New DataTable
		mESHome = New ESSa10.ESHome
		count = 0
		Try
			'打开数据库连接
			mESHome.conn(thisConn.m_state)
			' GetAll gets -1 as its first argument when AllowOuter is set and 0 otherwise. A
			' failed GetAll reports the error and leaves the grid unbuilt.
			mESDepts.conn(thisConn.m_state)
			'91363是否允许Home用户管理外部单位： 允许时，显示界面时，查询所有单位的信息（包括外部），否则只查询内部单位
			If mESHome.AllowOuter Then
				'获取所有单位
				If Not mESDepts.GetAll(-1, Me.ViewState("rootDeptId")) Then
					errWindow.errDebug(Me, mESDepts.errNumber, mESDepts.errDescription, True)
					Exit Sub
				End If
			Else
				'获取内部单位
				If Not mESDepts.GetAll(0, Me.ViewState("rootDeptId")) Then
					errWindow.errDebug(Me, mESDepts.errNumber, mESDepts.errDescription, True)
					Exit Sub
				End If
			End If

			' Column order matters here: grid_itemDataBound hides cells 4 and 5 by position, so
			' adding or reordering columns changes which cells it hides.
			With mdt
				.Columns.Add(New DataColumn(mRm.GetString("S00687"), GetType(String)))
				.Columns.Add(New DataColumn(mRm.GetString("S00662"), GetType(String)))
				.Columns.Add(New DataColumn(mRm.GetString("S00716"), GetType(String)))
				.Columns.Add(New DataColumn("isOuter", GetType(String)))
				.Columns.Add(New DataColumn("id", GetType(String)))
			End With
			If mESDepts.Count() > 0 Then
				For iRow = 1 To mESDepts.Count

					mESDept = mESDepts.Item(iRow)
					' The "_out" and "_root" entries are skipped. That makes count, and the record
					' total shown, the number of rows actually added rather than mESDepts.Count.
					If mESDept.no <> "_out" And mESDept.no <> "_root" Then
						mdr = mdt.NewRow()
						mdr(0) = mESDept.no
						mdr(1) = mESDept.Name
						mdr(2) = IIf(mESDept.isOrg, "是", "否")
						' isOuter is stored as 1 or 0, while isOrg holds the display text 是 or 否.
						mdr(3) = IIf(mESDept.IsOuter, 1, 0)
						mdr(4) = mESDept.Id
						mdt.Rows.Add(mdr)
						count = count + 1
					End If
					mESDept = Nothing
				Next
			End If
			Dim dv As DataView = New DataView(mdt)
			' 取得 DataGrid 的分页大小
			Dim iPageSize As Integer = thisstyle.pageSize

			' The page count is Ceiling(records / pageSize) with a floor of 1. For example, 23
			' rows at 10 per page give 3 pages, and 0 rows still give 1.
			lblRecordNum.Text = CStr(count)
			'总页数
			Me.ViewState("PageCount") = Math.Max(1, Math.Ceiling(lblRecordNum.Text / iPageSize))

			'如果上次删除了最后一页所有项，会使新的总页数比原来总页数小,所以重新设置当前页为原总页数-1
			If Me.ViewState("CurrentPageIndex") >= Me.ViewState("PageCount") Then
				Me.ViewState("CurrentPageIndex") = Me.ViewState("PageCount") - 1
			End If

			' Both the stored index and the sCurPage argument are clamped to PageCount - 1,
			' because callers pass the old index. For example, index 3 with only 3 pages becomes
			' 2, as happens after the last page's rows were deleted.
			If sCurPage >= Me.ViewState("PageCount") Then
				sCurPage = Me.ViewState("PageCount") - 1
			End If

			With grd
				publicCls.DataStyleSet(grd, thisstyle)
				.CellPadding = 0
				.CellSpacing = 0
				.Width = Unit.Parse("98%")
				.DataSource = dv
				.PageSize = iPageSize
				' Page size and index are set before DataBind, so the grid shows only the rows of
				' the chosen page of the view.
				.CurrentPageIndex = CInt(sCurPage)
				'一行数据被绑定时触发
				AddHandler .ItemDataBound, New DataGridItemEventHandler(AddressOf grid_itemDataBound)
				' The view is sorted, and the same expression is handed to setGridHeaderText, only
				' when the grid allows sorting.
				If .AllowSorting Then
					dv.Sort = sSorExp
				End If
				.DataBind()
				If .AllowSorting Then
					publicCls.setGridHeaderText(grd, sSorExp)
				End If
			End With


			'隔行改变背景色
			If thisstyle.turnflag = "1" Then
				' Alternating colors cover only the items on the current page, starting with
				' turnColor1 on the first row.
				turnLen = grd.Items.Count
				For turnCount = 0 To turnLen - 1
					If turnCount Mod 2 = 0 Then
						grd.Items(turnCount).BackColor = Color.FromName(thisstyle.turnColor1)
					Else
						grd.Items(turnCount).BackColor = Color.FromName(thisstyle.turnColor2)
					End If
				Next
			End If

			ShowButton()
			DeptButtonState()
			'设置选中第一行
			If grd.SelectedIndex = -1 And grd.Items.Count > 0 Then
				grd.SelectedIndex = 0
			End If
			'解决当选中最后一行,跳到其他动态表时并删除该部分点删除按钮时,查到的行索引值>当前表格行索引值,所以模块研发部的行索引总是0
			If grd.SelectedIndex > grd.Items.Count - 1 Then
				grd.SelectedIndex = 0
			End If
		Catch ex As System.Xml.XmlException
			' On failure the pager is reset to a single empty page, so ShowButton still gets
			' consistent values.
			errWindow.errDebug(Me, ex.LineNumber, ex.Message, True)
			lblRecordNum.Text = 0
			Me.ViewState("PageCount") = 1
			Me.ViewState("CurrentPageIndex") = 0
			ShowButton()
		Catch ex As Exception
			errWindow.errDebug(Me, -3001, ex.Message, True)
			lblRecordNum.Text = 0
			Me.ViewState("PageCount") = 1
			Me.ViewState("CurrentPageIndex") = 0
			ShowButton()
		Finally
			mESDepts = Nothing
			mESHome = Nothing
		End Try

	End Sub

	'使选择列不可见,创建DataGrid
	Private Sub grid_itemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs)

		' Runs for every item, including the header and footer, whose ItemIndex is -1, so their
		' onclick calls setRow(0, ...); data rows get numbers starting at 1. Cells 4 and 5 are
		' hidden only by style, so their text is still rendered into the row.
		e.Item.Cells(0).Width = Unit.Parse("40px")
		'流水号

		e.Item.Cells(4).Style.Add("display", "none")
		e.Item.Cells(5).Style.Add("display", "none")

		'更改行的Onclick事件
		e.Item.Attributes.Add("onclick", "setRow(" & e.Item.ItemIndex + 1 & ",'" & thisstyle.thselBgColor & "','" & thisstyle.thoutColor & "')")

		'用手形显示当前指向节点
		e.Item.Style.Add("cursor", "pointer")


		Dim iCol As Integer
		Dim iCols As Integer

		' Every cell, and any link button or hyperlink inside it, gets the style's font size and
		' color. The type name is compared case-insensitively, so both LinkButton and
		' DataGridLinkButton match.
		iCols = e.Item.Cells.Count
		For iCol = 0 To iCols - 1
			With e.Item.Cells(iCol)
				.Style.Add("font-size", thisstyle.HbgFontSize.ToString)
				.Style.Add("color", thisstyle.HbgFontColor)
				If .Controls.Count > 0 Then
					If String.Compare(.Controls(0).GetType.Name, "linkbutton", True) = 0 Or String.Compare(.Controls(0).GetType.Name, "datagridlinkbutton", True) = 0 Then
						CType(.Controls(0), LinkButton).Style.Add("font-size", thisstyle.HbgFontSize.ToString)
						CType(.Controls(0), LinkButton).Style.Add("color", thisstyle.HbgFontColor)
					ElseIf String.Compare(.Controls(0).GetType.Name, "HyperLink", True) = 0 Then
						CType(.Controls(0), HyperLink).Style.Add("font-size", thisstyle.HbgFontSize.ToString)
						CType(.Controls(0), HyperLink).Style.Add("color", thisstyle.HbgFontColor)
					End If
				End If
			End With
		Next
		' Hover highlighting is added only when alternating colors are off; otherwise the colors
		' set after binding stay.
		If thisstyle.turnflag = "1" Then
		Else
			Call publicCls.SetGridBgColorOnMouseover(e.Item, thisstyle.thselBgColor, thisstyle.thoverColor, thisstyle.thoutColor)
		End If
	End Sub

	''' <summary>
	''' Hides the property, unit-admin and delete buttons when the current page has no rows. Nothing
	''' here shows them again.
	''' </summary>
	Private Sub DeptButtonState()
		'不允许按钮被点击
		If grd.Items.Count = 0 Then
			btnProp.Style.Add("display", "none")
			btnDeptAdmin.Style.Add("display", "none")
			btnDelete.Style.Add("display", "none")
		End If
	End Sub

	'buildGrdUsers,创建DataGrid所需的表格数据

	Private Sub BuildGrdUsers(ByVal sCurPage As String, ByVal sSorExp As String)

		' Works like BuildGrdDepts, but every loaded user becomes a row, so the record total is
		' mESUsers.Count.
		Dim iRow As Integer

		Dim filter As ESSa10.CESType_FilterUser
		Dim mESUsers As ESSa10.ESUsers
		Dim mdr As DataRow
		'定义一个数据集
		Dim mdt As DataTable = New DataTable

		mESUsers = New ESSa10.ESUsers

		Try
			'定义并初始化mdt的列
			With mdt
				' Other code relies on this column order by position. grid_users_itemDataBound
				' hides cell 1 and compares it with the logged-in user id, and the built-in and
				' locked checks read cells 5 and 6.
				.Columns.Add(New DataColumn("id", GetType(String)))
				.Columns.Add(New DataColumn(mRm.GetString("S00321"), GetType(String)))
				.Columns.Add(New DataColumn(mRm.GetString("S00630"), GetType(String)))
				.Columns.Add(New DataColumn(mRm.GetString("S00717"), GetType(String)))
				.Columns.Add(New DataColumn(mRm.GetString("S00669"), GetType(String)))
				.Columns.Add(New DataColumn(mRm.GetString("S00456"), GetType(String)))
			End With

			'打开数据库连接
			mESUsers.conn(thisConn.m_state)
			'设置筛选条件
			If Me.ViewState("rootDeptId") <> "" Then
				' With a root department, the filter limits users to that department with
				' withSubDept set to -1. With none, GetAll runs without a filter.
				filter.deptId = CInt(Me.ViewState("rootDeptId"))
				filter.withSubDept = -1
				mESUsers.setFilter(filter)
			End If
			If Not mESUsers.GetAll Then
				errWindow.errDebug(Me, mESUsers.errNumber, mESUsers.errDescription, True)
				Exit Sub
			End If

			For iRow = 1 To mESUsers.Count()

				'每次新建一行(空行)
				mdr = mdt.NewRow()
				Dim mUser As ESSa10.ESUser = mESUsers.Item(iRow)

				mdr(0) = mUser.Id
				'向行中添加数据
				mdr(1) = (mESUsers.Item(iRow)).Name
				mdr(2) = mUser.login
				mdr(3) = mUser.deptName
				' The built-in and locked columns hold a resource text or an empty string. The
				' delete and unlock logic compares cell text against those same resource strings.
				mdr(4) = IIf(mUser.BuiltIn, mRm.GetString("S00491"), "")
				mdr(5) = IIf(mUser.Locked, mRm.GetString("S00295"), "")

				mUser = Nothing

				mdt.Rows.Add(mdr)
			Next

			Dim dv As DataView = New DataView(mdt)
			' 取得 DataGrid 的分页大小
			Dim iPageSize As Integer = thisstyle.pageSize

			' The page math is the same as for departments; for example, 45 users at 20 per page
			' give 3 pages.
			lblRecordNum.Text = CStr(mESUsers.Count())


			'总页数
			Me.ViewState("PageCount") = Math.Max(1, Math.Ceiling(lblRecordNum.Text / iPageSize))
			'如果上次删除了最后一页所有项，会使新的总页数比原来总页数小,所以重新设置当前页为原总页数-1
			If Me.ViewState("CurrentPageIndex") >= Me.ViewState("PageCount") Then
				Me.ViewState("CurrentPageIndex") = Me.ViewState("PageCount") - 1
			End If

			If sCurPage >= Me.ViewState("PageCount") Then
				sCurPage = Me.ViewState("PageCount") - 1
			End If

			With grd
				publicCls.DataStyleSet(grd, thisstyle)
				.CellPadding = 0
				.CellSpacing = 0
				.Width = Unit.Parse("98%")
				.DataSource = dv
				.PageSize = iPageSize
				.CurrentPageIndex = CInt(sCurPage)
				'一行数据被绑定时触发
				AddHandler .ItemDataBound, New DataGridItemEventHandler(AddressOf grid_users_itemDataBound)
				If .AllowSorting Then
					dv.Sort = sSorExp
				End If
				.DataBind()
				If .AllowSorting Then
					publicCls.setGridHeaderText(grd, sSorExp)
				End If
			End With
			'隔行改变背景色
			If thisstyle.turnflag = "1" Then
				Dim iRows As Integer = grd.Items.Count
				Dim iCount As Integer
				For iCount = 0 To iRows - 1
					If iCount Mod 2 = 0 Then
						grd.Items(iCount).BackColor = Color.FromName(thisstyle.turnColor1)
					Else
						grd.Items(iCount).BackColor = Color.FromName(thisstyle.turnColor2)
					End If
				Next
			End If
			ShowButton()
			'设置选中第一行

			If grd.SelectedIndex = -1 And grd.Items.Count > 0 Then
				grd.SelectedIndex = 0
			End If
			'解决当选中最后一行,跳到其他动态表时并删除该部分点删除按钮时,查到的行索引值>当前表格行索引值,所以模块研发部的行索引总是0
			If grd.SelectedIndex > grd.Items.Count - 1 Then
				grd.SelectedIndex = 0
			End If

			' After the selection is settled, the delete button is hidden if the selected row's
			' cell 5 matches the built-in text.
			If grd.Items.Count > 0 Then
				If grd.Items(grd.SelectedIndex).Cells(5).Text = mRm.GetString("S00491") Then
					'该项是内置使用,则'删除'按钮不可用
					btnDelete.Style.Add("display", "none")
				End If
			End If
			' Decides the remaining button visibility for the selected row, and covers the case of
			' an empty page.
			ButtonState()
		Catch ex As System.Xml.XmlException
			errWindow.errDebug(Me, ex.LineNumber, ex.Message, True)
			lblRecordNum.Text = 0
			Me.ViewState("PageCount") = 1
			Me.ViewState("CurrentPageIndex") = 0
			ShowButton()
			Exit Sub
		Catch ex As Exception
			errWindow.errDebug(Me, -3001, ex.Message, True)
			lblRecordNum.Text = 0
			Me.ViewState("PageCount") = 1
			Me.ViewState("CurrentPageIndex") = 0
			ShowButton()
			Exit Sub
		Finally
			mESUsers = Nothing
		End Try
	End Sub

	'根据数据源动态生成表格行(用户)
	Private Sub grid_users_itemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs)
		' Cell 1 holds the id text. It is hidden but still compared below.
		e.Item.Cells(0).Width = Unit.Parse("40px")
		e.Item.Cells(1).Style.Add("display", "none")
		'更改行的Onclick事件
		Dim sAddAttribute As String
		sAddAttribute = "setRow(" & e.Item.ItemIndex + 1 & ",'" & thisstyle.thselBgColor & "','" & thisstyle.thoutColor & "');"

		' When the row belongs to the logged-in user, clicking it also hides the delete button on
		' the client, so deletion of one's own account is not offered from that row.
		If e.Item.Cells(1).Text = CStr(thisConn.m_state.userId) Then
			'当前用户不允许删除自己
			sAddAttribute = sAddAttribute + "document.getElementById('btnDelete').style.display='none';"
		End If


		e.Item.Attributes.Add("onclick", sAddAttribute)
		'用手形显示当前指向节点
		e.Item.Style.Add("cursor", "pointer")

		Dim iCol As Integer
		Dim iCols As Integer


		iCols = e.Item.Cells.Count
		For iCol = 0 To iCols - 1
			With e.Item.Cells(iCol)
				.Style.Add("font-size", thisstyle.HbgFontSize.ToString)
				.Style.Add("color", thisstyle.HbgFontColor)
				If .Controls.Count > 0 Then
					If String.Compare(.Controls(0).GetType.Name, "linkbutton", True) = 0 Or String.Compare(.Controls(0).GetType.Name, "datagridlinkbutton", True) = 0 Then
						CType(.Controls(0), LinkButton).Style.Add("font-size", thisstyle.HbgFontSize.ToString)
						CType(.Controls(0), LinkButton).Style.Add("color", thisstyle.HbgFontColor)
					ElseIf String.Compare(.Controls(0).GetType.Name, "HyperLink", True) = 0 Then
						CType(.Controls(0), HyperLink).Style.Add("font-size", thisstyle.HbgFontSize.ToString)
						CType(.Controls(0), HyperLink).Style.Add("color", thisstyle.HbgFontColor)
					End If
				End If
			End With
		Next
		If thisstyle.turnflag = "1" Then
		Else
			Call publicCls.SetGridBgColorOnMouseover(e.Item, thisstyle.thselBgColor, thisstyle.thoverColor, thisstyle.thoutColor)
		End If
	End Sub

	''' <summary>
	''' With no rows, every user action button is hidden and the method returns before reading
	''' Items(SelectedIndex), which would have no row to read.
	''' </summary>
	Private Sub ButtonState()

		'不允许按钮被点击
		If grd.Items.Count = 0 Then
			btnProp.Style.Add("display", "none")
			btnDelete.Style.Add("display", "none")
			btnUnLock.Style.Add("display", "none")
			btnClearPwd.Style.Add("display", "none")
			btnHandOverJob.Style.Add("display", "none")
			btnHandOverDesign.Style.Add("display", "none")
			Exit Sub
		End If
		'不允许删除内置用户
		If grd.Items(grd.SelectedIndex).Cells(5).Text = "是" Then '内置用户
			btnDelete.Style.Add("display", "none")
		Else '非内置用户
			btnDelete.Style.Add("display", "")
		End If
		'是否锁定状态
		If grd.Items(grd.SelectedIndex).Cells(6).Text = mRm.GetString("S00295") Then
			btnUnLock.Style.Add("display", "")
		Else
			btnUnLock.Style.Add("display", "none")
		End If
		'不是在线用户时
		btnProp.Style.Add("display", "")
		btnClearPwd.Style.Add("display", "")
		btnHandOverJob.Style.Add("display", "")
		btnHandOverDesign.Style.Add("display", "")

	End Sub

	''' <summary>
	''' Deletion takes two passes. With hidIsDel empty, the handler parses hidSelIds, a comma list
	''' of "id|no" pairs, and hands the ids, the numbers and any skipped built-in users to the
	''' client setDel. Otherwise it deletes the ids in hidSelIds.
	''' </summary>
	Private Sub btnDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDelete.Click

		Dim id As String = hidSelIds.Value
		If hidIsDel.Value = "" Then
			Dim mIds As String
			Dim mNos As String
			If id <> "" Then
				Dim temp() As String
				' For example, "12|A01,15|A02" yields mIds "12,15" and mNos "A01,A02". The loop
				' adds a leading comma each time, and it is removed afterwards.
				temp = Split(id, ",")
				Dim tt() As String
				For i = 0 To UBound(temp)
					tt = Split(temp(i), "|")
					mIds = mIds & "," & tt(0)
					mNos = mNos & "," & tt(1)
				Next
				'去除最前面那个逗号
				mIds = mIds.Substring(1)
				mNos = mNos.Substring(1)
			End If
			Dim i2 As Integer
			Dim id2 As String
			Dim Ids2, Nos2 As String
			If Me.ViewState("t") = "user" And mIds <> "" Then
				For i2 = 0 To grd.Items.Count - 1
					' Wrapping both sides in commas makes the match whole-id: ",12,15," contains
					' ",15," but not ",1,".
					If InStr("," & mIds & ",", "," & grd.Items(i2).Cells(1).Text & ",") > 0 Then
						' Selected built-in users are collected in id2 by their cell 2 text and
						' left out of the ids and numbers sent for deletion. If every selected
						' user is built-in, both lists end up empty.
						If grd.Items(i2).Cells(5).Text = mRm.GetString("S00491") Then
							'内置用户不能删除
							id2 = id2 & "," & grd.Items(i2).Cells(2).Text
						Else
							Ids2 = Ids2 & "," & grd.Items(i2).Cells(1).Text
							Nos2 = Nos2 & "," & grd.Items(i2).Cells(2).Text
						End If
					End If
				Next
				If Ids2 <> "" Then
					mIds = Ids2.Substring(1)
					mNos = Nos2.Substring(1)
				Else
					mIds = ""
					mNos = ""
				End If
				If id2 <> "" Then
					id2 = id2.Substring(1)
				End If
			End If

			' The values are JavaScript-string encoded before being placed inside the quoted
			' arguments of setDel.
			Dim script = "setDel('" & HttpUtility.JavaScriptStringEncode(mIds) & "','" & HttpUtility.JavaScriptStringEncode(mNos) & "','" & HttpUtility.JavaScriptStringEncode(id2) & "')"
			errWindow.innerScript(Me, script, "javascript", "del", True, 1)
			Exit Sub
		End If

		Dim target As String
		If Me.ViewState("t") = "dept" Then '单位
			Dim aryId() As String
			Dim DeptIds As String
			Dim fail_ids As String
			Dim ESDept As ESSa10.ESDept
			ESDept = New ESSa10.ESDept
			Try
				ESDept.conn(thisConn.m_state)


				' A single id uses Delete and shows any error in an alert. Several ids use
				' Delete_n, which returns the failed ones in fail_ids, and the result of
				' PubWeb.f_setMinus on id and fail_ids fills the S01003 message.
				aryId = id.Split(",")
				If aryId.Length = 1 Then
					If Not ESDept.Delete(id) Then
						target = "alert('" & ESDept.errDescription & "');"
						errWindow.innerScript(Me, target, "JavaScript", "showMsgClientScript", True, 0)
					End If
				Else
					If Not ESDept.Delete_n(id, fail_ids) Then
						errWindow.errDebug(Me, ESDept.errNumber, ESDept.errDescription, True)
						Exit Try
					End If
					DeptIds = PubWeb.f_setMinus(id, fail_ids, ",")
					If DeptIds <> "" Then
						Dim _target As String = "alert('" & HttpUtility.JavaScriptStringEncode(PubWeb.rmFunc(mRm.GetString("S01003"), DeptIds)) & "');"
						errWindow.innerScript(Me, _target, "JavaScript", "showMsgClientScript", True, 0)
					End If

				End If
			Catch ex As Exception
				errWindow.errDebug(Me, -3001, ex.Message, True)
			Finally
				ESDept = Nothing
			End Try
			' Whatever the outcome, the parent frame is then sent to the department settings page.
			target = "window.parent.location.href = '../sys/sysDeptsSet.aspx';"
			errWindow.innerScript(Me, target, "JavaScript", "showMsgClientScript", True, 1)
		ElseIf Me.ViewState("t") = "user" Then '用户

			Dim ESUser As ESSa10.ESUser
			ESUser = New ESSa10.ESUser
			Dim fail_ids As String
			Try
				ESUser.conn(thisConn.m_state)
				If Not ESUser.Delete_n(id, fail_ids) Then
					errWindow.errDebug(Me, ESUser.errNumber, ESUser.errDescription, True)
					Exit Try
				End If
			Catch ex As Exception
				errWindow.errDebug(Me, -3001, ex.Message, True)
			Finally
				ESUser = Nothing
			End Try

			' Reloads this page with its query values. The page index and sort are not carried, so
			' InitData starts the reloaded grid on page 0 with no sort.
			target = "sysShowGrd.aspx?t=" & Me.ViewState("t") & "&rootDeptId=" & Me.ViewState("rootDeptId") & "&rootDeptName=" & Me.ViewState("rootDeptName")
			Response.Redirect(target)
		End If

		' Reached on the department path. The user path has already left through
		' Response.Redirect, which ends the response by default.
		hidSelIds.Value = ""

	End Sub

	''' <summary>
	''' hidCurruntRow is the zero-based row on the current page sent from the client, and it
	''' defaults to 0. The id is read from cell 1 of that row, and only a positive id is unlocked.
	''' </summary>
	Private Sub btnUnLock_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnUnLock.Click
		Dim siRow As Integer
		If hidCurruntRow.Value = "" Then
			siRow = 0
		Else
			siRow = hidCurruntRow.Value
		End If

		grd.SelectedIndex = CInt(siRow)

		Dim iId As Integer = 0
		Dim mESUser As ESSa10.ESUser = New ESSa10.ESUser

		iId = CInt(grd.Items(CInt(siRow)).Cells(1).Text) 'id_col
		If iId > 0 Then
			Try
				mESUser.conn(thisConn.m_state)
				If Not mESUser.UnlockUser(iId) Then
					errWindow.errDebug(Me, mESUser.errNumber, mESUser.errDescription, True)
					Exit Try
				End If
				'用户解锁成功,同时刷新用户表格
				Dim script As String = mRm.GetString("S00718")
				' The success alert is written straight into the response, ahead of the page
				' output.
				Response.Write("<script type='text/javascript' language='javascript'>alert('" + script + "');</script>")
			Catch ex As Exception
				errWindow.errDebug(Me, -3001, ex.Message, True)
			Finally
				mESUser = Nothing
			End Try

		End If

		' The setRow script reselects the same row on the client using its 1-based number. The
		' grid is then rebuilt so the state column reflects the unlock.
		Dim target As String = "setRow('" & CStr(siRow + 1) & "','" & thisstyle.thselBgColor & "','" & thisstyle.thoutColor & "');"
		errWindow.innerScript(Me, target, "JavaScript", "showMsgClientScript", True, 1)

		If Me.ViewState("t") = "dept" Then
			BuildGrdDepts(CStr(Me.ViewState("CurrentPageIndex")), CStr(Me.ViewState("sDgridSortExp")))
		ElseIf Me.ViewState("t") = "user" Then
			BuildGrdUsers(CStr(Me.ViewState("CurrentPageIndex")), CStr(Me.ViewState("sDgridSortExp")))
		End If
	End Sub

	''' <summary>
	''' Follows the same flow as btnUnLock_Click, calling ClearPwd instead, but does not rebuild the
	''' grid afterwards.
	''' </summary>
	Private Sub btnClearPwd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClearPwd.Click

		Dim siRow As Integer
		If hidCurruntRow.Value = "" Then
			siRow = 0
		Else
			siRow = hidCurruntRow.Value
		End If
		grd.SelectedIndex = CInt(siRow)

		Dim iId As Integer = 0
		Dim mESUser As ESSa10.ESUser = New ESSa10.ESUser

		iId = CInt(grd.Items(CInt(siRow)).Cells(1).Text) 'id_col
		If iId > 0 Then
			Try
				mESUser.conn(thisConn.m_state)
				If Not mESUser.ClearPwd(iId) Then
					errWindow.errDebug(Me, mESUser.errNumber, mESUser.errDescription, True)
					Exit Try
				End If
				'清空密码成功
				Dim script As String = mRm.GetString("S00719")
				Response.Write("<script type='text/javascript' language='javascript'>alert('" + script + "');</script>")
			Catch ex As Exception
				errWindow.errDebug(Me, -3001, ex.Message, True)
			Finally
				mESUser = Nothing
			End Try

		End If

		Dim target As String = "setRow('" & CStr(siRow + 1) & "','" & thisstyle.thselBgColor & "','" & thisstyle.thoutColor & "');"
		errWindow.innerScript(Me, target, "JavaScript", "showMsgClientScript", True, 1)
	End Sub
End Class
