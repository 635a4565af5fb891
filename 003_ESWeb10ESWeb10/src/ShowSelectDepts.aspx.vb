' Lists every department in a grid with a checkbox per row so the user can pick several,
' pre-ticking those whose ids arrive in the Ids query value. On the first request Page_Load reads
' Ids, Nms and row from the query string and keeps row in a hidden field. GetDepts then loads and
' binds the departments, and Page_Load registers a startup script that passes the ids to the
' client SetDeptNames function. Clicking a checkbox cell calls the client GetDeptNames function.
Imports System.Web.UI.WebControls

Public Class ShowSelectDepts
    Inherits ESBasePage

    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents grdDepts As Global.System.Web.UI.WebControls.DataGrid
    Protected WithEvents hidIds As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidDepts As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidRow As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    ''' <summary>
    ''' 列顺序定义
    ''' </summary>
    Private Enum enumGrdCol
        ''' <summary>
        ''' These indexes must match the order of the DataTable columns added in GetDepts, because
        ''' grid cells are looked up by them.
        ''' </summary>
        col_check = 0
        col_id = 1
        col_name = 2
    End Enum


    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If mRm IsNot Nothing Then
            Page.DataBind()
        End If
        '在此处放置用于初始化页的用户代码
        If Session("conn") Is Nothing Then
            errWindow.errDebug(Me, "3859", mRm.GetString("S00272"), True)
            Me.Page.DataBind()
            Return
        End If
        '初始
        If Not Page.IsPostBack Then
            '取参数
            Dim sDeptIds As String
            If Request.QueryString("Ids") <> "" Then
                sDeptIds = Request.QueryString("Ids")
            Else
                sDeptIds = ""
            End If
            Dim sDeptNames As String
            If Request.QueryString("Nms") <> "" Then
                sDeptNames = Server.UrlDecode(Request.QueryString("Nms"))
            Else
                sDeptNames = ""
            End If
            Dim stxt As String
            Dim sRow As String
            If Request.QueryString("row") <> "" Then
                ' Any value that parses to zero, such as "0.00", is stored as "0", and other
                ' numbers are kept as sent. A non-numeric value makes CDbl throw.
                sRow = IIf(CDbl(Request.QueryString("row")) = 0, "0", Request.QueryString("row"))
            Else
                sRow = ""
            End If
            hidRow.Value = sRow
            stxt = hidRow.Value
            '
            Call GetDepts(sDeptIds, sDeptNames)
            Dim sScript As String = ""
            sScript = "<script type='text/javascript' language='javascript'>"
            ' The ids are JavaScript-string encoded so that quotes or backslashes in the query
            ' value cannot end the script literal.
            sScript += "SetDeptNames('" & System.Web.HttpUtility.JavaScriptStringEncode(sDeptIds) & "');"

            '关闭信号
            sScript += "</script>"
            ClientScript.RegisterStartupScript(Me.[GetType](), "sScript", sScript)
        End If


    End Sub
    Private Sub GetDepts(ByVal sDeptIds As String, ByVal sDeptNames As String)
        ' A grid that already has rows is not rebuilt.
        If grdDepts.Items.Count > 0 Then Return
        Dim conn As New ESSa10.ESDepts
        Try
            With conn
                .conn(thisConn.m_state)
                ' If the load fails, the component's error number and text are shown and the grid
                ' stays empty.
                If .GetAll(-1, "") = False Then
                    errWindow.errDebug(Me, .errNumber, .errDescription, True)
                    conn = Nothing
                    Me.Page.DataBind()
                    Return
                End If
                If .Count = 0 Then Return
                '绑定表格
                Dim tb = New DataTable
                With tb
                    ' This first column is left empty in every row, and its cells receive a
                    ' CheckBox after binding.
                    .Columns.Add(New DataColumn(mRm.GetString("S00426"), GetType(String)))
                    .Columns.Add(New DataColumn("id", GetType(String)))
                    .Columns.Add(New DataColumn(mRm.GetString("S00328"), GetType(String)))
                End With
                Dim tr As DataRow
                ' The department collection is indexed from 1 to Count.
                For i As Integer = 1 To .Count()
                    tr = tb.NewRow
                    tr(1) = .Item(i).Id
                    tr(2) = .Item(i).Name
                    tb.Rows.Add(tr)
                Next
                Dim dv As New DataView(tb)
                With grdDepts
                    .DataSource = dv
                    .CellPadding = 3
                    .CellSpacing = 0
                    .DataBind()
                End With
                '设置列宽
                For i As Integer = 0 To grdDepts.Items.Count - 1
                    With grdDepts.Items(i)
                        .Cells(enumGrdCol.col_check).Width = Unit.Parse("40")
                        .Cells(enumGrdCol.col_name).Width = Unit.Parse("400")
                        '在取列的时候,关择需要的checkbox
                        Dim j As CheckBox = New CheckBox
                        .Cells(enumGrdCol.col_check).Controls.Add(j)
                        .Cells(enumGrdCol.col_check).Attributes.Add("onclick", "javascript:GetDeptNames()")
                        ' Pre-ticks the row when its id is one of sDeptIds.
                        If InStr("," & sDeptIds & ",", "," & .Cells(enumGrdCol.col_id).Text & ",") > 0 Then
                            CType(.Cells(enumGrdCol.col_check).Controls(0), CheckBox).Checked = True
                        End If
                    End With
                Next

            End With
        Catch e As Exception
            ' The original exception's full text, stack trace included, is wrapped in a plain
            ' Exception.
            Throw New Exception(e.ToString)
        Finally
            conn = Nothing
        End Try
    End Sub

End Class
