Imports ESBase.ESPub
Imports ESFlow
Imports ESBase
Imports Microsoft.Win32
Partial Public Class main_userreq
    Inherits ESBasePage

    ''' <summary>
    ''' Only Page_Load sets this, on the first request. It is not kept in ViewState, so it holds
    ''' nothing on postbacks.
    ''' </summary>
    Dim sDBServer As String = ""

#Region " Web 窗体设计器生成的代码 "

    ''' <summary>
    ''' Runs on every request, postbacks included. It fills control captions and validator messages
    ''' from the resource strings in mRm.
    ''' </summary>
    Protected Sub Page_Init1(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        rdoOuter.Text = mRm.GetString("S00319")
        rdoInner.Text = mRm.GetString("S00320")

        rquName.ErrorMessage = mRm.GetString("S00335")
        rquLogin.ErrorMessage = mRm.GetString("S00336")
        rquCom.ErrorMessage = mRm.GetString("S00337")
        rquAddr.ErrorMessage = mRm.GetString("S00338")
        rquTele.ErrorMessage = mRm.GetString("S00339")
        rquDept.ErrorMessage = mRm.GetString("S00340")
        rquEmail.ErrorMessage = mRm.GetString("S00341")
        rguEmail.ErrorMessage = mRm.GetString("S00342")
        sumInfo.HeaderText = mRm.GetString("S00343")

        btnSubmit.Text = mRm.GetString("S00332")
        btnReset.Text = mRm.GetString("S00333")
        btnBack.Text = mRm.GetString("S00334")

        ' The text box is read-only in the browser. Reg in btnSubmit_Click takes the department
        ' from hidDeptId.Value, not from this text.
        txtDept.Attributes.Add("readonly", "true")
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        If IsPostBack Then Return
        ' Binding expressions are evaluated only when the resource manager is present.
        If mRm Is Nothing = False Then
            Page.DataBind()
        End If
        Dim sendUrl As String = ""
        sDBServer = ""
        If Request.UrlReferrer Is Nothing = False Then
            sendUrl = Request.UrlReferrer.AbsoluteUri
        End If
        ' The referring URL is kept in ViewState so that btnBack_Click can return to it. With no
        ' referrer, the fallback "../index.aspx" is stored instead.
        If sendUrl <> "" Then
            Me.ViewState("AepUrl") = sendUrl
            Dim arArr As Object = Split(sendUrl, "/")
            Dim sFileName As Object
            ' Takes the lowercased last path segment. For example, ".../app/Index.aspx" gives
            ' "index.aspx". A referrer with a query string, such as "index.aspx?a=1", does not
            ' match the next test.
            sFileName = LCase(arArr(UBound(arArr)))
            ' The referring page decides which posted field names the server: txtServerName from
            ' index.aspx, txtServer from any other page.
            If sFileName = "index.aspx" Then
                If Request.Form("txtServerName") Is Nothing = False Then
                    If Request.Form("txtServerName").Trim <> "" Then
                        sDBServer = Request.Form("txtServerName").Trim
                    End If
                End If
            Else
                If Request.Form("txtServer") Is Nothing = False Then
                    If Request.Form("txtServer").Trim <> "" Then
                        sDBServer = Request.Form("txtServer").Trim
                    End If
                End If
            End If
        Else
            Me.ViewState("AepUrl") = "../index.aspx"
        End If

        ' Lookup order for the server: the posted form field, then the "Server" setting, then the
        ' DBServer value in the local-machine registry key. Each later source is tried only while
        ' the result is still empty.
        If sDBServer = "" Then
            sDBServer = CType(GetSettings("Server", ""), String)
        End If
        If sDBServer = "" Then
            Dim reg As RegistryKey
            reg = Registry.LocalMachine.OpenSubKey("SOFTWARE\Cynoren\Excel Server", False)
            If Not reg Is Nothing Then
                sDBServer = CType(reg.GetValue("DBServer"), String)
                reg.Close()
            End If
            reg = Nothing
        End If

        Dim sDBName As String = CType(GetSettings("DB", ""), String)
        ' The port defaults to "7777" when no setting exists. The opened connection is also stored
        ' in Session("conn") for later requests.
        ESVbPub.GetThisConn(thisConn, sDBServer, CType(GetSettings("Port", "7777"), String), sDBName)
        Session("conn") = thisConn
        Dim escheck As New ESSa10.ESHome
        escheck.conn(thisConn.m_state)

        lblInfo.Text = escheck.RegPrompt
        ' If self-registration is off, the whole input panel is hidden while lblInfo still shows
        ' the prompt. If outside users are not allowed, the form stays in inner mode and both
        ' radio buttons are hidden.
        If escheck.AutoRegUser() = True Then
            If escheck.AllowOuter = True Then
                showOuter(True)
            Else
                showOuter(False)
                rdoOuter.Visible = False
                rdoInner.Visible = False
            End If
        Else
            panInfo.Visible = False
        End If
        escheck = Nothing
    End Sub

    Private Sub rdoOuter_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoOuter.CheckedChanged
        showOuter(True)
    End Sub

    Private Sub rdoInner_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoInner.CheckedChanged
        showOuter(False)
    End Sub

    ''' <summary>
    ''' Outer mode shows the company, address, zip and phone rows and enables the email required
    ''' check. Inner mode shows only the department row.
    ''' </summary>
    Private Sub showOuter(ByVal outer As Boolean)
        tCom.Visible = outer
        tAddr.Visible = outer
        tZipCode.Visible = outer
        tTele.Visible = outer
        tDept.Visible = Not outer
        rquEmail.Visible = outer
    End Sub

    Private Sub sendEmail(ByVal name As String, ByVal email As String)
    End Sub

    Private Sub doError(ByVal errMsg As String)
        ' The message goes between single quotes in an alert script, exactly as given.
        Response.Write("<script type='text/javascript' language='javaScript'>alert('" & errMsg & "');</script>")
    End Sub

    Private Sub btnReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReset.Click
        clearAll()
    End Sub

    Private Sub clearAll()
        txtName.Text = ""
        txtLogin.Text = ""
        txtPwd.Text = ""
        txtCompany.Text = ""
        txtAddress.Text = ""
        txtZipcode.Text = ""
        txtTelePhone.Text = ""
        txtDept.Text = ""
        txtMobile.Text = ""
        txtEmail.Text = ""
        txtattribute.Text = ""
    End Sub

    ''' <summary>
    ''' Requests the account with the connection that Page_Load opened for the server, as
    ''' main_userreqN does, then shows the company's answer.
    ''' </summary>
    Private Sub btnSubmit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSubmit.Click
        ' The validators run first. Name and login are then checked again here, using the same
        ' messages as their required validators.
        If Not IsValid Then Exit Sub
        If txtName.Text = "" Then doError(mRm.GetString("S00335")) : Exit Sub
        If txtLogin.Text = "" Then doError(mRm.GetString("S00336")) : Exit Sub
        Dim user As ESSa10.ESUser = New ESSa10.ESUserClass
        user.conn(thisConn.m_state)
        user.Name = txtName.Text
        user.login = txtLogin.Text
        ' Optional fields are assigned only when filled, so empty inputs leave the user object's
        ' own values.
        If txtPwd.Text <> "" Then user.pwd = txtPwd.Text
        If txtMobile.Text <> "" Then user.MobilePhone = txtMobile.Text
        If txtEmail.Text <> "" Then user.Email = txtEmail.Text
        Dim uniWs As String = ""
        ' checkUnique returns its detail through uniWs. That text is merged into the S24582
        ' message.
        If Not user.checkUnique(uniWs) Then doError(PubWeb.rmFunc(mRm.GetString("S24582"), uniWs)) : Exit Sub
        ' Registration uses the department id from the hidden field plus the attribute text. On
        ' failure, the user object's errDescription is shown.
        If Not user.Reg(hidDeptId.Value, txtattribute.Text) Then doError(user.errDescription) : Exit Sub
        Dim myHome As New ESSa10.ESHome
        myHome.conn(thisConn.m_state)
        ' On success, the S00346 message is shown followed by EmailContent from a fresh ESHome on
        ' the same connection.
        doError(mRm.GetString("S00346") + myHome.EmailContent)
    End Sub

    Private Sub btnBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBack.Click
        ' Returns to the URL saved on the first load, which is either the referrer or
        ' "../index.aspx".
        Response.Redirect(CType(Me.ViewState("AepUrl"), String))
    End Sub
End Class
