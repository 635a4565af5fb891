' Lets a user choose which department-admin users administer one department, which arrives in the
' query string as deptId and deptName. On first load, InitData copies those values into ViewState.
' showData then lists every user with the department-admin role in a grid and ticks the ones
' already recorded for that department. btnOk_Click reads the ticks back and saves them as one
' comma-separated name string. Both buttons finish by calling AfterDeptAdmin in the parent window,
' so the page runs inside a frame of a host page.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Class sysDeptAdmin
    Inherits ESBasePage

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not Page.IsPostBack Then
            ' Without a connection in the session nothing can be loaded, so an error is shown and
            ' loading stops.
            If Session("conn") Is Nothing Then
                Call errWindow.errDebug(Me, 3859, mRm.GetString("S00272"), True)
                Exit Sub
            End If

            If Not (mRm Is Nothing) Then Page.DataBind()

            Call InitData()

            ' Both the id and the name are needed; if either is missing, the page shows only the
            ' disabled name box and the grid is never filled.
            If ViewState("deptId") = "" Or ViewState("deptName") = "" Then
                Exit Sub
            End If

            Call showData()
        End If
    End Sub

    Private Sub InitData()
        ' ViewState keeps the id and decoded name across postbacks, where btnOk_Click needs the
        ' id; absent values become empty strings.
        If Not (Request.QueryString("deptId") Is Nothing) Then
            ViewState("deptId") = Request.QueryString("deptId")
        Else
            ViewState("deptId") = ""
        End If

        If Not (Request.QueryString("deptName") Is Nothing) Then
            ViewState("deptName") = Server.UrlDecode(Request.QueryString("deptName"))
        Else
            ViewState("deptName") = ""
        End If

        txtName.Value = Request.QueryString("deptName")
        txtName.Disabled = True
    End Sub

    Private Sub showData()
        Dim oUsers As New ESSa10.ESUsers
        Dim rowUser As DataRow
        Dim i As Int32
        Dim sAdmin As String
        Dim oDs As New DataTable
        Dim oDepts As New ESSa10.ESDept

        Try
            Call oUsers.conn(thisConn.m_state)
            Dim oFilter As ESSa10.CESType_FilterUser
            ' The role filter narrows the query, but the loop below still keeps only users whose
            ' isDeptAdmin flag is set.
            oFilter.roleName = "Dept Admin"
            Call oUsers.setFilter(oFilter)

            If Not oUsers.GetAll Then
                Call errWindow.errDebug(Me, oUsers.errNumber, oUsers.errDescription, True)
                Exit Sub
            End If

            With oDs
                .Columns.Add(New DataColumn("id", GetType(System.String)))
                .Columns.Add(New DataColumn("name", GetType(System.String)))
                .Columns.Add(New DataColumn("dept", GetType(System.String)))
            End With
            For i = 1 To oUsers.Count
                With oUsers.Item(i)
                    If (.isDeptAdmin) Then
                        rowUser = oDs.NewRow
                        rowUser.Item(0) = .Id
                        rowUser.Item(1) = .Name
                        rowUser.Item(2) = .deptName
                        Call oDs.Rows.Add(rowUser)
                    End If
                End With
            Next

            Dim dvData As New DataView(oDs)

            'Grid Style
            With grd
                .CellPadding = 0
                .CellSpacing = 0
                .Width = Unit.Parse("98%")
                .HeaderStyle.BackColor = Drawing.Color.FromName("#c9d7e4")
                .HeaderStyle.Height = Unit.Parse("24px")

                .DataSource = dvData
                ' The handler is attached before DataBind so that it runs for each grid item as
                ' the grid binds.
                AddHandler grd.ItemDataBound, AddressOf grid_itemDataBound
                .DataBind()
            End With

            Call oDepts.conn(thisConn.m_state)
            ' GetAdmin returns the department's admins as names joined by commas; an empty result
            ' leaves every box unticked.
            sAdmin = oDepts.GetAdmin(CInt(ViewState("deptId")))

            If sAdmin = "" Then Exit Sub

            Dim sName As String
            For i = 0 To grd.Items.Count - 1
                sName = CType(grd.Items(i).Cells(1).Controls(1), Label).Text
                ' Wrapping both sides in commas matches whole names only: with sAdmin "Ann,Bob",
                ' the name "Bo" looks for ",Bo," in ",Ann,Bob," and is not found, while "Bob" is.
                If InStr("," & sAdmin & ",", "," & sName & ",") > 0 Then
                    CType(grd.Items(i).Cells(0).Controls(1), CheckBox).Checked = True
                End If
            Next
        Catch ex As Exception
            Call errWindow.errDebug(Me, -3001, ex.Message, True)
        Finally
            oUsers = Nothing
            oDepts = Nothing
        End Try
    End Sub

    Private Sub grid_itemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs)
        ' The second cell holds the name label that showData and btnOk_Click read, but it is
        ' hidden from view; the checkbox column is set to 40 wide.
        Call e.Item.Cells(1).Style.Add("display", "none")
        e.Item.Cells(0).Width = Unit.Parse("40")
    End Sub

    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Dim oDepts As New ESSa10.ESDept
        Dim i As Int32
        Dim sName As String
        Dim sAdmin As String

        Try
            Call oDepts.conn(thisConn.m_state)
            For i = 0 To grd.Items.Count - 1
                sName = CType(grd.Items(i).Cells(1).Controls(1), Label).Text
                Dim oCkb As New CheckBox
                oCkb = CType(grd.Items(i).Cells(0).Controls(1), CheckBox)
                ' Each ticked row appends a comma and its name, so ticking Ann and Bob gives
                ' ",Ann,Bob".
                If oCkb.Checked Then sAdmin += "," & sName
            Next
            ' Mid from position 2 drops the leading comma, giving "Ann,Bob", the same format
            ' GetAdmin returns.
            sAdmin = Mid(sAdmin, 2)
            Call oDepts.SetAdmin(sAdmin, CInt(ViewState("deptId")))
            ' A SetAdmin failure is detected through a non-empty errDescription, not through a
            ' return value.
            If oDepts.errDescription <> "" Then
                Call errWindow.errDebug(Me, oDepts.errNumber, oDepts.errDescription, True)
                Exit Sub
            End If

            ' The script written into the response tells the parent page the dialog is finished;
            ' Cancel does the same without saving.
            Response.Write("<script type='text/javascript' language='javascript'>window.parent.AfterDeptAdmin();</script>")
        Catch ex As Exception
            Call errWindow.errDebug(Me, -3001, ex.Message, True)
        Finally
            oDepts = Nothing
        End Try
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Response.Write("<script type='text/javascript' language='javascript'>window.parent.AfterDeptAdmin();</script>")
    End Sub

End Class
