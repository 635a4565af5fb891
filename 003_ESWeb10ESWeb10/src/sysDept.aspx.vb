''' <summary>
''' Edits or creates one department in a page opened inside a parent window. On the first request
''' InitData copies the query string into ViewState and the superior-department fields. When a
''' department name was passed, showData loads that department and its superior for display, and it
''' locks editing for users who are neither admin nor department admin. btnOk_Click validates the
''' input, reloads the same department when editing, copies the form into it, checks uniqueness,
''' saves, and then calls the parent's ReturnDeptsSet(true); btnCancel_Click calls it with false.
''' ViewState carries the department value and the outer flag between these steps.
''' </summary>
Public Class sysDept
    Inherits ESBasePage

    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents txtNo As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtName As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtSuperDept As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents btnSelectDept As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents chkOrg As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents btnOk As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnCancel As Global.System.Web.UI.WebControls.Button
    Protected WithEvents hidSuperId As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidIsOuter As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Here the session check runs before DataBind, so on failure the page is not bound.
        If Session("conn") Is Nothing Then
            errWindow.errDebug(Me, 3859, mRm.GetString("S00272"), True)
            Exit Sub
        End If
        If Not (mRm Is Nothing) Then Me.Page.DataBind()

        ' InitData must run first, because showData reads the ViewState entries it sets.
        If Not IsPostBack Then
            Call InitData()
            Call showData()
        End If
    End Sub
    Private Sub InitData()
        '//Init views;
        If Not Request.QueryString("dept") Is Nothing Then
            ' The URL-decoded department value later serves both as the shown name and as the
            ' lookup key for GetOne mode 2.
            ViewState("dept") = Server.UrlDecode(Request.QueryString("dept"))
        Else
            ViewState("dept") = ""
        End If
        If Not Request.QueryString("isOuter") Is Nothing Then
            ' Kept as text; only the value "1" marks the department as outer, both in showData and
            ' in btnOk_Click.
            ViewState("isOuter") = Request.QueryString("isOuter")
        Else
            ViewState("isOuter") = ""
        End If
        If Not Request.QueryString("superDeptId") Is Nothing Then
            ViewState("superDeptId") = Request.QueryString("superDeptId")
        Else
            ViewState("superDeptId") = ""
        End If
        If Not Request.QueryString("superDeptName") Is Nothing Then
            ViewState("superDeptName") = Server.UrlDecode(Request.QueryString("superDeptName"))
        Else
            ViewState("superDeptName") = ""
        End If
        ' Fills the superior from the query string; showData may overwrite both fields when
        ' editing.
        Me.txtSuperDept.Value = ViewState("superDeptName")
        Me.hidSuperId.Value = ViewState("superDeptId")
        ' The superior name is display-only; the id that gets saved travels in hidSuperId.
        Me.txtSuperDept.Disabled = True

        If Not Request.QueryString("isOuter") Is Nothing Then

            Me.hidIsOuter.Value = Request.QueryString("isOuter")

        Else

            Me.hidIsOuter.Value = ""

        End If

    End Sub

    Private Sub showData()
        Dim dept As New ESSa10.ESDept
        Dim objHome As New ESSa10.ESHome

        Try
            objHome.conn(thisConn.m_state)
            '//如果该单位为外单位则不能设为机构;
            If ViewState("isOuter") = "1" Then
                chkOrg.Enabled = False
            End If
            ' An empty value means a new department, so nothing is loaded.
            If ViewState("dept") <> "" Then
                Dim nSuperId As Integer
                Me.txtName.Value = ViewState("dept")
                With dept
                    .conn(thisConn.m_state)
                    ' On failure the error is shown and the superior fields keep their
                    ' query-string values.
                    If Not .GetOne(2, ViewState("dept")) Then
                        errWindow.errDebug(Me, .errNumber, .errDescription, True)
                        Exit Sub
                    End If
                    nSuperId = .superId
                    txtNo.Value = .no
                    chkOrg.Checked = .isOrg
                    Me.hidSuperId.Value = nSuperId
                    ' The superior is fetched into a new object by id, with mode 1, only to show
                    ' its name.
                    dept = Nothing
                    dept = New ESSa10.ESDept
                    dept.conn(thisConn.m_state)
                    If Not dept.GetOne(1, nSuperId) Then
                        errWindow.errDebug(Me, dept.errNumber, dept.errDescription, True)
                        Exit Sub
                    End If
                    txtSuperDept.Value = dept.Name
                End With
            End If

            ' Users who are neither admin nor department admin can view the form but cannot press
            ' OK or the department-select button.
            If Not (thisConn.m_login.isAdmin Or thisConn.m_login.isDeptAdmin) Then
                btnOk.Enabled = False
                btnSelectDept.Disabled = True
            End If

        Catch ex As Exception
            ' Any exception is shown as error -3001 with its message.
            errWindow.errDebug(Me, -3001, ex.Message, True)
        Finally
            dept = Nothing
            objHome = Nothing
        End Try
    End Sub

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Dim dept As New ESSa10.ESDept
        Dim sMsg As String

        Try
            If Not Valid() Then Exit Sub
            With dept
                .conn(thisConn.m_state)
                ' When editing, the record is reloaded with the same mode-2 lookup, so Save works
                ' on the existing department; otherwise a new object is filled.
                If ViewState("dept") <> "" Then

                    If Not .GetOne(2, ViewState("dept")) Then
                        errWindow.errDebug(Me, .errNumber, .errDescription, True)
                        Exit Sub
                    End If
                End If
                .Name = txtName.Value
                .no = txtNo.Value
                ' No superior maps to 0. Any other value must be an integer, or CInt throws and
                ' the catch below reports error -3001.
                If hidSuperId.Value = "" Then
                    .superId = 0

                Else
                    .superId = CInt(hidSuperId.Value)
                End If
                ' Only "1" sets IsOuter; an empty or any other value clears it.
                .IsOuter = (ViewState("isOuter") = "1")
                .isOrg = chkOrg.Checked
                ' On a clash checkUnique puts the reason in sMsg, which is shown, and nothing is
                ' saved.
                If Not .checkUnique(sMsg) Then
                    errWindow.errDebug(Me, -3001, sMsg, True)
                    Exit Sub
                End If
                If Not .Save(Nothing) Then
                    errWindow.errDebug(Me, .errNumber, .errDescription, True)
                    Exit Sub
                End If
            End With
            ' Tells the parent window that the save succeeded; the parent page must define
            ' ReturnDeptsSet.
            Response.Write("<script type='text/javascript' language='javascript'>" & _
                           "window.parent.ReturnDeptsSet(true);" & _
                           "</script>")
        Catch ex As Exception
            errWindow.errDebug(Me, -3001, ex.Message, True)
        Finally
            dept = Nothing
        End Try
    End Sub

    Private Function Valid() As Boolean
        ' A number or name made only of spaces counts as empty, so btnOk_Click stops before
        ' touching the record.
        If txtNo.Value.Trim = "" Or txtName.Value.Trim = "" Then
            errWindow.errDebug(Me, 690, mRm.GetString("S00690"), True)
            Valid = False
        Else
            Valid = True
        End If
    End Function

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Reports cancellation to the parent without saving anything.
        Response.Write("<script type='text/javascript' language='javascript'>" & _
               "window.parent.ReturnDeptsSet(false);" & _
               "</script>")
    End Sub
End Class
