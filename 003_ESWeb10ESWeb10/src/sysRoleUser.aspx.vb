''' <summary>
''' Shows the users of one role in a grid with a checkbox per user and saves the ticked set back to
''' that role. On the first request, Page_Load has InitData copy roleId, roleName and builtIn from
''' the query string into ViewState, then has GetAllUsers fill the grid. On postback the grid is
''' rebuilt the same way, so that btnOk_Click can walk its rows. GetAllUsers loads either the users
''' listed in hidAclUsers or the role's current users, and grid_itemDataBound hides the id and
''' builtIn cells. When the role is built-in, grid_itemDataBound also locks built-in users as
''' ticked. Both buttons end by writing script that calls AfterRoleUser in the parent window.
''' </summary>
Public Class sysRoleUser
    Inherits ESBasePage

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If (Session.Item("conn") Is Nothing) Then
            errWindow.errDebug(Me, 3859, mRm.GetString("S00272"), True)
            Exit Sub
        End If

        If Not (mRm Is Nothing) Then
            Page.DataBind()
        End If

        If Not IsPostBack Then
            InitData()
            ' On the first request an empty roleId or roleName leaves the grid unfilled, while a
            ' postback always calls GetAllUsers.
            If (Me.ViewState.Item("roleId") = "") Or (Me.ViewState.Item("roleName") = "") Then
                Exit Sub
            End If
            GetAllUsers()
        Else
            GetAllUsers()
        End If
    End Sub

    '初始化页面的共享数据
    Private Sub InitData()
        '取得查询参数
        If Not (Request.QueryString.Item("roleId") Is Nothing) Then
            Me.ViewState.Item("roleId") = Request.QueryString.Item("roleId")
        Else
            Me.ViewState.Item("roleId") = ""
        End If

        If Not (Request.QueryString.Item("roleName") Is Nothing) Then
            Me.ViewState.Item("roleName") = Server.UrlDecode(Request.QueryString.Item("roleName"))
        Else
            Me.ViewState.Item("roleName") = ""
        End If

        If Not (Request.QueryString.Item("builtIn") Is Nothing) Then
            Me.ViewState.Item("builtIn") = (Request.QueryString.Item("builtIn") = "1")
        Else
            Me.ViewState.Item("builtIn") = False
        End If

        Me.txtName.Value = Me.ViewState.Item("roleName")
        Me.txtName.Disabled = True

    End Sub

    '取得所有人员
    Private Sub GetAllUsers()
        Dim oUsers As ESSa10.ESUsers
        Dim oHome As ESSa10.ESHome
        Dim i As Integer
        Dim oDataRow As System.Data.DataRow
        oUsers = New ESSa10.ESUsers
        oHome = New ESSa10.ESHome
        Dim roleUser As String
        Dim oData As New System.Data.DataTable
        Dim aclUsersTemp As String
        Dim oView As System.Data.DataView
        ' Wrapping the list in commas only serves the tests below: an empty field selects the role
        ' filter, and a field holding "null" becomes ",null," and loads no one.
        aclUsersTemp = IIf(Me.hidAclUsers.Value <> "", "," & Me.hidAclUsers.Value & ",", "")

        Try
            Dim oFilter As ESSa10.CESType_FilterUser
            oUsers.conn(thisConn.m_state)
            oHome.conn(thisConn.m_state)
            Me.hidIsOuter.Value = IIf(oHome.AllowOuter, 1, 0)
            If aclUsersTemp <> "" Then
                ' With "null" nothing is fetched, so the count label shows zero and the grid binds
                ' with no rows.
                If aclUsersTemp = ",null," Then
                Else
                    If Not oUsers.GetAllInUsers(Me.hidAclUsers.Value, Nothing) Then '使用我的环境（oCon)
                        errWindow.errDebug(Me, oUsers.errNumber, oUsers.errDescription, True)
                        Exit Sub
                    End If

                End If
            Else
                ' When no client list is posted, the users come from the role's own membership.
                oFilter.roleId = Me.ViewState.Item("roleId")
                oUsers.setFilter(oFilter)
                If Not oUsers.GetAll() Then
                    errWindow.errDebug(Me, oUsers.errNumber, oUsers.errDescription, True)
                    Exit Sub
                End If
            End If

            '建表结构
            Me.lblCount.InnerText = mRm.GetString("S00667") & oUsers.Count & mRm.GetString("S00668")
            With oData
                .Columns.Add(New System.Data.DataColumn("id", GetType(System.String)))
                .Columns.Add(New System.Data.DataColumn("builtIn", GetType(System.String)))
                ' These two headers come from resources, so later code reads cells by position,
                ' never by column name.
                .Columns.Add(New System.Data.DataColumn(mRm.GetString("S00321"), GetType(System.String)))
                .Columns.Add(New System.Data.DataColumn(mRm.GetString("S00328"), GetType(System.String)))
                .Columns.Add(New System.Data.DataColumn("depId", GetType(System.String)))
            End With
            ' The user collection is indexed from 1 to Count.
            For i = 1 To oUsers.Count
                oDataRow = oData.NewRow
                With oDataRow
                    .Item(0) = oUsers.Item(i).Id
                    .Item(1) = IIf(oUsers.Item(i).BuiltIn, 1, 0)
                    .Item(2) = oUsers.Item(i).Name
                    .Item(3) = oUsers.Item(i).deptName
                    .Item(4) = oUsers.Item(i).deptId
                End With
                oData.Rows.Add(oDataRow)

                ' Built-in users are collected only for a built-in role; ids 3 and 7 give ",3,7",
                ' and Mid drops the leading comma to store "3,7".
                If (oUsers.Item(i).BuiltIn) And (Me.ViewState.Item("builtIn")) Then
                    roleUser = roleUser & "," & oUsers.Item(i).Id
                End If
            Next
            oView = New System.Data.DataView(oData)

            Me.hidBuiltIn.Value = Mid(roleUser, 2)
            With Me.grd
                .Width = System.Web.UI.WebControls.Unit.Parse("98%")
                .CellPadding = 0
                .CellSpacing = 0
                .HeaderStyle.BackColor = System.Drawing.Color.FromName("#c9d7e4")
                .HeaderStyle.Height = System.Web.UI.WebControls.Unit.Parse("24px")
                .DataSource = oView
                AddHandler .ItemDataBound, AddressOf grid_itemDataBound
                .DataBind()
            End With

        Catch ex As Exception
            errWindow.errDebug(Me, -3001, ex.Message, True)
        Finally
            oUsers = Nothing
            oHome = Nothing
        End Try
    End Sub

    Private Sub grid_itemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs)
        ' Cell 0 holds the checkbox as Controls(1), cell 1 the id and cell 2 the builtIn flag;
        ' btnOk_Click relies on the same layout.
        e.Item.Cells(0).Width = System.Web.UI.WebControls.Unit.Parse("40px")
        e.Item.Cells(1).Style.Add("display", "none")
        e.Item.Cells(2).Style.Add("display", "none")

        ' For the header row cell 2 holds a header, not "1", so only data rows can be locked.
        If (Me.ViewState.Item("builtIn")) And (e.Item.Cells(2).Text = "1") Then
            CType(e.Item.Cells(0).Controls(1), System.Web.UI.HtmlControls.HtmlInputCheckBox).Checked = True
            CType(e.Item.Cells(0).Controls(1), System.Web.UI.HtmlControls.HtmlInputCheckBox).Disabled = True
        End If
    End Sub

    ''' <summary>
    ''' Saves the ticked users (built-in ones stay ticked) as the role's users, then hands back to AfterRoleUser
    ''' in the parent window, as Cancel does.
    ''' </summary>
    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Dim oRole As New ESSa10.ESRole
        Dim sIds As String = ""
        Try
            ' Page_Load has bound the grid again, so a box's tick is read from the form that was posted.
            For i As Integer = 0 To grd.Items.Count - 1
                Dim oChk As System.Web.UI.HtmlControls.HtmlInputCheckBox = CType(grd.Items(i).Cells(0).Controls(1), System.Web.UI.HtmlControls.HtmlInputCheckBox)
                ' Browsers do not post disabled checkboxes, so locked built-in users count through
                ' Checked, which the rebind has set; other boxes count when the form posted them.
                If oChk.Checked OrElse Request.Form(oChk.UniqueID) IsNot Nothing Then sIds &= "," & grd.Items(i).Cells(1).Text
            Next
            oRole.conn(thisConn.m_state)
            ' Mid strips the leading comma, so ticking no one passes an empty string; an empty
            ' roleId makes CInt throw, which the Catch reports.
            If Not oRole.SetUsers(CInt(Me.ViewState.Item("roleId")), Mid(sIds, 2)) Then
                errWindow.errDebug(Me, oRole.errNumber, oRole.errDescription, True)
                Exit Sub
            End If
            ' Saving succeeded, so control passes to the parent window's AfterRoleUser.
            Response.Write("<script type='text/javascript' language='javascript'>window.parent.AfterRoleUser();</script>")
        Catch ex As Exception
            errWindow.errDebug(Me, -3001, ex.Message, True)
        Finally
            oRole = Nothing
        End Try
    End Sub

    '添加事件处理函数
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Nothing is saved; the parent window simply gets the same callback.
        Response.Write("<script type='text/javascript' language='javascript'>window.parent.AfterRoleUser();</script>")
    End Sub

End Class
