' Shows a grid of designer users with checkboxes for one template's design, read, write and map
' rights, and saves the ticked rows back. The template id and name come from the query string and
' are kept in view state on first load. showData binds the user list into the grid, then ticks the
' boxes from the template's stored designers. btnOk_Click reads the boxes into a new template
' object and saves them under the same id. Both buttons end by asking the parent window to close
' the dialog.
Option Explicit On 

Imports System.Data.SqlClient
Imports System.Text

Imports ESSa10
Imports ESCore
Imports ESCommon

Imports System.Drawing
Imports System.Web.UI.WebControls


Public Class sysTmpDesigner
    Inherits ESBasePage

    ''' <summary>
    ''' Member values 0 to 5 follow the grid's cell order: hidden user id, user name, then the four
    ''' right checkboxes.
    ''' </summary>
    Private Enum grd_col
        col_id
        col_dgn
        col_d
        col_r
        col_w
        col_map
    End Enum

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '在此处放置初始化页面的用户代码
        If (Not IsPostBack) Then
            ' Without a session connection nothing can be loaded, so an error is shown and the
            ' page stops before binding.
            If Session("conn") Is Nothing Then
                errWindow.errDebug(Me, 3859, mRm.GetString("S00272"), True)
                Exit Sub
            End If
            If Not mRm Is Nothing Then Page.DataBind()
            InitData()

            showData()
        End If
    End Sub
    Private Sub InitData()
        ' A missing query value becomes an empty string, so later reads of view state never see
        ' Nothing; view state keeps both values for the save postback.
        If Not Request.QueryString("rtId") Is Nothing Then
            ViewState.Add("rtId", Request.QueryString("rtId"))
        Else
            ViewState.Add("rtId", "")
        End If

        If Not Request.QueryString("rtName") Is Nothing Then
            ViewState.Add("rtName", Server.UrlDecode(Request.QueryString("rtName")))
        Else
            ViewState.Add("rtName", "")
        End If
    End Sub

    Private Sub showData()

        Dim i As Integer
        Dim tmp As ESCore.ESTmp = New ESCore.ESTmpClass_2
        Dim su As ESSa10.ESUsers = New ESSa10.ESUsersClass()
        Dim drs As System.Data.DataRow
        Dim dt As DataTable = New DataTable
        Try

            ' Loads the template's current designer rights, keyed by user name; they are read only
            ' after the grid is bound.
            tmp.conn(thisConn.m_state, "")
            tmp.GetDesigners(ViewState("rtId"), Nothing)

            ' The template selector holds just this one template, built from the view state
            ' values.
            Dim oItem As New ListItem
            oItem.Value = ViewState("rtId")
            oItem.Text = ViewState("rtName")
            selTmpName.Items.Add(oItem)
            '初始化所有模板设计人员
            '初始化表头
            su.conn(thisConn.m_state)
            ' The grid rows come from this designer list, so grid row i matches su item i+1 in the
            ' 1-based collection.
            su.GetAllDesigner(thisConn.m_state.userId, 0, 0)
            With dt
                .Columns.Add(New DataColumn("userId", GetType(String)))
                .Columns.Add(New DataColumn("dgn", GetType(String)))
            End With
            Dim u As ESSa10.ESUser
            If su.Count > 0 Then
                For i = 1 To su.Count
                    u = su.Item(i)
                    drs = dt.NewRow
                    drs(0) = u.Id
                    ' The dgn column carries the user's name, which is shown in cell 1 and read
                    ' back as the user name on save.
                    drs(1) = u.Name

                    dt.Rows.Add(drs)
                    u = Nothing
                Next

            End If

            Dim dv As DataView
            dv = New DataView(dt)
            With grd
                .Width = Unit.Parse("100%")
                .CellPadding = 0
                .CellSpacing = 0
                .HeaderStyle.BackColor = Drawing.Color.FromName("#c9d7e4")
                .HeaderStyle.Height = Unit.Parse("24px")

                .DataSource = dv
                ' The handler is attached before DataBind, so every created row, including the
                ' header, gets the hidden id cell, the click scripts and the widths.
                AddHandler .ItemDataBound, AddressOf grid_itemDataBound

                .DataBind()
            End With

            ' This relies on grid row order matching su order. Each row's user name picks the
            ' stored rights, and CBool turns the Short flags into checkbox states, with nonzero
            ' meaning ticked.
            For i = 0 To grd.Items.Count - 1

                Dim TmpDes As ESCore.CESType_TmpDesigner
                '查找用户名的小标
                TmpDes = tmp.designers.Item(CType(su.Item(i + 1), ESSa10.ESUser).Name)

                CType(grd.Items(i).Cells(2).Controls(1), System.Web.UI.WebControls.CheckBox).Checked = CBool(TmpDes.dgn)
                CType(grd.Items(i).Cells(3).Controls(1), System.Web.UI.WebControls.CheckBox).Checked = CBool(TmpDes.r)
                CType(grd.Items(i).Cells(4).Controls(1), System.Web.UI.WebControls.CheckBox).Checked = CBool(TmpDes.w)
                CType(grd.Items(i).Cells(5).Controls(1), System.Web.UI.WebControls.CheckBox).Checked = CBool(TmpDes.Map)
            Next
        Catch ex As System.Exception
            ' Rewraps the error as a plain Exception whose message carries the full original text,
            ' including its stack trace.
            Throw New System.Exception(ex.ToString())
        Finally
            tmp = Nothing
            su = Nothing
        End Try


    End Sub

    Private Sub grid_itemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs)
        '设置隐藏列

        e.Item.Cells(0).Style.Add("display", "none")
        ' Client handlers get a 1-based row number; the header row, whose ItemIndex is -1, gets 0.
        ' Cell 2 calls setChk, and cells 3 to 5 pass their own column number to setchkDgnChk.
        e.Item.Cells(2).Attributes.Add("onclick", "setChk(" & e.Item.ItemIndex + 1 & ")")
        e.Item.Cells(3).Attributes.Add("onclick", "setchkDgnChk(" & e.Item.ItemIndex + 1 & ",3)")
        e.Item.Cells(4).Attributes.Add("onclick", "setchkDgnChk(" & e.Item.ItemIndex + 1 & ",4)")
        e.Item.Cells(5).Attributes.Add("onclick", "setchkDgnChk(" & e.Item.ItemIndex + 1 & ",5)")
        Dim i As Integer
        For i = 2 To 5
            e.Item.Cells(i).Width = Unit.Parse("90")
        Next

    End Sub

    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Dim i As Integer, j As Integer
        Dim oTmp As ESCore.ESTmp = New ESCore.ESTmpClass_2
        oTmp.conn(thisConn.m_state, "")

        Dim bR As Boolean, bW As Boolean, bMap As Boolean
        Dim col As ESCore.CESType_TmpDesigner
        ' j counts rows that end up with full design rights, and saving needs at least one.
        j = 0
        For i = 0 To grd.Items.Count - 1

            bR = CType(grd.Items(i).Cells(3).Controls(1), System.Web.UI.WebControls.CheckBox).Checked
            bW = CType(grd.Items(i).Cells(4).Controls(1), System.Web.UI.WebControls.CheckBox).Checked
            bMap = CType(grd.Items(i).Cells(5).Controls(1), System.Web.UI.WebControls.CheckBox).Checked
            ' Rows with none of read, write or map ticked are left out of the saved list; the cell
            ' 2 box itself is not read here.
            If (bR Or bW Or bMap) Then

                col.userName = CType(grd.Items(i).Cells(1).Controls(1), System.Web.UI.WebControls.Label).Text
                col.userId = CInt(CType(grd.Items(i).Cells(0).Controls(1), System.Web.UI.WebControls.Label).Text)
                col.r = CShort(bR)
                col.w = CShort(bW)
                col.Map = CShort(bMap)
                ' CShort(True) is -1, so dgn is nonzero only when all three boxes are ticked. For
                ' example, r=-1, w=-1, Map=0 gives -1 And -1 And 0 = 0.
                col.dgn = CShort(col.r And col.w And col.Map)
                j = j + IIf(col.dgn <> 0, 1, 0)
                oTmp.designers.Add(col)
            End If
        Next

        ' When no row has full design rights, an alert is shown, nothing is saved and the dialog
        ' stays open.
        If j = 0 Then
            errWindow.innerScript(Me, "alert('" & mRm.GetString("S01033") & "');", "JavaScript", "showMsgClientScript", True, 0)
            grd.HeaderStyle.BackColor = Drawing.Color.FromName("#c9d7e4")
            Exit Sub
        Else

            ' Saves the collected rights under the template id stored on first load; error numbers
            ' are shown relative to vbObjectError.
            If Not oTmp.SetDesigners(ViewState("rtId"), Nothing) Then
                errWindow.errDebug(Me, oTmp.errNumber - vbObjectError, oTmp.errDescription, True)
                Exit Sub
            End If
        End If
        ' Closing is left to the parent page's closeAcl script.
        Response.Write("<script type='text/javascript' language='javascript'>window.parent.closeAcl();</script>")
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Closes the dialog without saving anything.
        Response.Write("<script type='text/javascript' language='javascript'>window.parent.closeAcl();</script>")

    End Sub
    Protected Sub grd_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles grd.SelectedIndexChanged

    End Sub

End Class
