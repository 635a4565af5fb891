Option Strict Off
Option Explicit On

Imports System
Imports ESWeb10.ESWeb10.Common
Imports ESSystem
Imports ESCore
Imports ESSa10  '使用系统管理接口
Imports ESCommon

''' <summary>
''' A registration form that creates a user through the system-management objects, connecting before
''' any login by using the server and database from the query string.
''' </summary>
Public Class main_userreqN
    Inherits ESBasePage


#Region "Web Form 设计器生成的代码 "

    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents panInfo As System.Web.UI.WebControls.Panel
    Protected WithEvents lblInfo As System.Web.UI.WebControls.Label
    Protected WithEvents txtFName As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtLName As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtName As System.Web.UI.WebControls.TextBox
    Protected WithEvents rquName As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents txtfuncNameOld As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtLogin As System.Web.UI.WebControls.TextBox
    Protected WithEvents rquLogin As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents txtPwd As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtPwdAgain As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtMobile As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtEmail As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtattribute As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnSubmit As System.Web.UI.WebControls.Button
    Protected WithEvents btnReset As System.Web.UI.WebControls.Button
    Protected WithEvents btnBack As System.Web.UI.WebControls.Button
    Protected WithEvents sumInfo As System.Web.UI.WebControls.ValidationSummary
    Protected WithEvents hidDeptId As System.Web.UI.HtmlControls.HtmlInputHidden

    ''' <summary>
    ''' Validator messages and button captions are filled from the resource manager at Init, before
    ''' the page is rendered.
    ''' </summary>
    Protected Sub Page_Init1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        rquName.ErrorMessage = mRm.GetString("S00335")
        rquLogin.ErrorMessage = mRm.GetString("S00336")
        sumInfo.HeaderText = mRm.GetString("S00343")
        btnSubmit.Text = mRm.GetString("S00332")
        btnReset.Text = mRm.GetString("S00333")
        btnBack.Text = mRm.GetString("S00334")
    End Sub
    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        If Not IsPostBack Then
            If Not mRm Is Nothing Then Me.Page.DataBind()
            Dim sOption As String = ""
            ' The return address is kept in ViewState so that the Back button can still find it
            ' after postbacks.
            ViewState("AepUrl") = "../index.aspx"
        End If
    End Sub

    ''' <summary>
    ''' The name and login are checked again on the server. The page then opens a pre-login
    ''' connection, fills the user, checks uniqueness, registers, and finally shows a message.
    ''' </summary>
    Private Sub btnSubmit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSubmit.Click
        Dim userInfo As String = txtName.Text
        Dim login As String = txtLogin.Text
        Dim pwd As String = txtPwd.Text
        Dim fname As String = txtFName.Text
        Dim lname As String = txtLName.Text
        Dim mobile As String = txtMobile.Text
        Dim email As String = txtEmail.Text
        Dim attribute As String = txtattribute.Text

        Dim dc As ESSa10.ESDept = New ESSa10.ESDeptClass
        If userInfo = "" Then
            Me.doError(mRm.GetString("S00335"))
            Exit Sub
        End If
        If login = "" Then
            doError(mRm.GetString("S00336"))
            Exit Sub
        End If
        Dim dbp As ESCommon.DBPub = New ESCommon.DBPubClass
        'ESCommon/ESSa10/ESCore
        Dim da As Integer ' 端口号
        Dim mo_DBA As ESCommon.IDBAccessor ' 与数据库之间的连接接口
        Dim user As ESSa10.ESUser = New ESSa10.ESUserClass

        Dim s1 As String = ""
        Dim s2 As String = ""
        ' A missing "svr" or "db" query value leaves an empty string, which is then passed on.
        If Not Request.QueryString("svr") Is Nothing Then
            s1 = Request.QueryString("svr")
        End If
        If Not Request.QueryString("db") Is Nothing Then
            s2 = Request.QueryString("db")
        End If
        ' The port comes from the "Port" setting and defaults to "7777". CType throws if the
        ' setting is not an integer.
        da = CType(WebPubFunc.GetSettings("Port", "7777"), Integer)
        Dim connState As ESCommon.CESType_ConnState
        dbp.GetConnBeforeLogin(connState, s1, da, s2)
        mo_DBA = dbp.CreateDBA(connState)
        ' The user object is bound to the pre-login connection state produced above, not to the
        ' session connection.
        user.conn(connState)

        user.Name = userInfo
        user.login = login
        user.FirstName = fname
        user.LastName = lname
        ' Password, mobile and email are assigned only when they are non-empty; first and last
        ' names are always assigned.
        If pwd <> "" Then
            user.pwd = pwd
        End If
        If mobile <> "" Then
            user.MobilePhone = mobile
        End If
        If email <> "" Then
            user.Email = email
        End If
        Dim uniWs As String = ""
        ' The text left in uniWs is inserted into the localized duplicate message by rmFunc, and
        ' registration stops.
        If user.checkUnique(uniWs) = False Then
            doError(PubWeb.rmFunc(mRm.GetString("S24582"), uniWs))
            Exit Sub
        End If
        ' On a failed registration, the user object's own error description is shown.
        If (Not user.Reg("", "")) Then
            Me.doError(user.errDescription)
            user = Nothing
            Exit Sub
        End If
        user = Nothing

        Dim myHome As ESSa10.ESHome = New ESSa10.ESHomeClass
        ' The home object uses the session connection, and its EmailContent is appended to the
        ' success message.
        myHome.conn(thisConn.m_state)
        ' The success text is also shown through doError, so it appears as a browser alert.
        doError(mRm.GetString("S00346") + myHome.EmailContent)
        myHome = Nothing

    End Sub

    Private Sub sendEmail(ByVal name As String, ByVal email As String)

    End Sub

    Private Sub doError(ByVal errMsg As String)
        ' The message is placed inside single quotes in the alert call.
        Me.Response.Write("<script type='text/javascript' language='javaScript'>alert('" + errMsg + "');</script>")
    End Sub

#End Region

    ''' <summary>
    ''' Reset clears only the visible text fields; hidDeptId and txtfuncNameOld keep their values.
    ''' </summary>
    Private Sub btnReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReset.Click
        Call clearAll()
    End Sub

    Private Sub clearAll()
        txtName.Text = ""
        txtLogin.Text = ""
        txtPwd.Text = ""
        txtMobile.Text = ""
        txtEmail.Text = ""
        txtattribute.Text = ""

        txtFName.Text = ""
        txtLName.Text = ""
    End Sub

    Private Sub btnBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBack.Click
        ' The redirect target is the "../index.aspx" value stored on first load.
        Call Me.Response.Redirect(ViewState("AepUrl"))
    End Sub
End Class
