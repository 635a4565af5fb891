' Lets a user change a password, either their own or the password of a login passed in the query
' string. Page_Load hides both notice labels. It stops with the submit button hidden when there is
' no session connection or the connection works by replacer. On the first request it stores the
' target login in ViewState so that later clicks act on the same account. Domain-side users see a
' notice instead of the form. The click handler checks that both new-password entries match, loads
' the user and calls ChgPwd, then shows the result.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class sa_chgPwd
    Inherits ESBasePage


#Region " 代码 "
    ''' <summary>
    ''' Texts are set at Init so the labels carry them on every request, while Load decides whether
    ''' they are shown.
    ''' </summary>
    Private Sub Page_Init1(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'Put user code to initialize the page here
        lbl.Text = mRm.GetString("S00288")
        lblCannotchgPwd.Text = mRm.GetString("S00294")

    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Both notices start hidden on each request, so only the conditions met on this request
        ' make one visible.
        lbl.Visible = False
        lblCannotchgPwd.Visible = False
        If Me.Session("conn") Is Nothing Then
            errWindow.errDebug(Me, 3859, mRm.GetString("S00272"), True)
            Me.DataBind()
            '不能禁用submit 否则失去校验作用
            Me.btnOk.Visible = False
            Exit Sub
        End If
        If Not IsPostBack Then
            If Not mRm Is Nothing Then
                Me.Page.DataBind()
            End If
            ' An empty string stands for the signed-in user, and every later IIf falls back to
            ' thisConn.m_login.userLogin in that case.
            If Not Me.Request.QueryString("login") Is Nothing Then
                ViewState("login") = Request.QueryString("login")
            Else
                ViewState("login") = ""
            End If
        End If

        ' This also covers a connection that works by replacer, which the first check lets
        ' through.
        If Session("conn") Is Nothing OrElse Session("conn").workByReplacer Then
            Me.btnOk.Visible = False
            Exit Sub
        End If

        Dim User As New ESSa10.ESUser
        User.conn(thisConn.m_state)
        User.GetOne(1, IIf(ViewState("login") = "", thisConn.m_login.userLogin, ViewState("login")))
        ' For this user type the table t is hidden and only the cannot-change notice is shown.
        If User.uType = ESSa10.CESEnum_UserType.Esp_Side_Domain Then
            Me.lblCannotchgPwd.Visible = True
            Me.t.Visible = False
            Exit Sub
        End If

        If Not Request.QueryString("exp") Is Nothing Then
            ' Only exp equal to 1 shows lbl; any other value leaves it hidden.
            If Request.QueryString("exp") = 1 Then
                Me.lbl.Visible = True
            End If
        End If

    End Sub
    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.ServerClick
        ' A mismatch between the two new entries stops before any user lookup or database call.
        If txtNewPwd.Text <> txtNewPwd1.Text Then
            Me.lblStatus.Text = mRm.GetString("S00059")
            Exit Sub
        End If
        Dim User As New ESSa10.ESUser
        User.conn(thisConn.m_state)
        User.GetOne(3, IIf(ViewState("login") = "", thisConn.m_login.userLogin, ViewState("login")))
        If Not User.ChgPwd(txtOldPwd.Text, txtNewPwd.Text, IIf(ViewState("login") = "", thisConn.m_login.userLogin, ViewState("login"))) Then
            Me.lblStatus.Text = User.errDescription
        Else
            Me.lblStatus.Text = mRm.GetString("S00060")
            ' The log entry is written only after ChgPwd reports success; a failure shows
            ' User.errDescription instead.
            AddLog(thisConn, mRm.GetString("S00290") + " - " + mRm.GetString("S00044"), mRm.GetString("S00044"))
        End If
    End Sub

#End Region

    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents lbl As System.Web.UI.WebControls.Label
    Protected WithEvents lblCannotchgPwd As System.Web.UI.WebControls.Label
    Protected WithEvents t As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents txtOldPwd As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtNewPwd As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtNewPwd1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnOk As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents lblStatus As System.Web.UI.WebControls.Label

End Class
