Imports System
Imports ESCal10
Imports ESCore
Imports System.Text
Imports ESWeb10.Resources
Partial Class index
    Inherits ESBasePage
    ''' <summary>
    ''' Declared True and never reassigned in the code shown; while it stays True, doError writes
    ''' the message into lblStatus instead of using the error window and going back in history.
    ''' </summary>
    Dim mbLocal As Boolean = True

    ''' <summary>
    ''' Native one-time-password check; submit treats a return of 0 as success and puts any other
    ''' value into the error message.
    ''' </summary>
    Private Declare Function OtpAuth Lib "ESOtpAuth.dll" (ByVal uid As String, ByVal pwd As String, Optional ByVal cfgFillFullPath As String = "") As Short

    ''' <summary>
    ''' Public so the page markup can show it; filled from publicCls.ShowVersionInfo only when the
    ''' showVersion setting is "1".
    ''' </summary>
    Public sShowInfo As String = String.Empty
    Public mLogoVersion As String = ""
    ''' <summary>
    ''' On the first request this clears any existing session and builds the form from settings and
    ''' cookies. On every request, postbacks included, it then applies query-string overrides and
    ''' the version text.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        mLogoVersion = "_2010"
        If Not mRm Is Nothing Then
            Page.DataBind()
        End If
        Dim iVerifyCodeAtLogin As Integer
        Dim s As String
        Dim arrData As Array
        If Not IsPostBack Then
            ' A first visit to the login page ends any previous session: an open connection is
            ' logged out before the session is abandoned.
            If Not Session("conn") Is Nothing Then
                ESVbPub.logout(Me)
            End If
            Session.Abandon()


            If GetSettings("useOtpAuth", "0") = "1" Then
                pnlUseOtpAuth.Visible = True
                ' The ESWebOTP cookie written by SaveCookie remembers the last OTP checkbox state;
                ' without the cookie the checkbox and textbox keep their markup defaults.
                If Request.Cookies("ESWebOTP") IsNot Nothing Then
                    If Request.Cookies("ESWebOTP")("OtpAuth") <> Nothing AndAlso Request.Cookies("ESWebOTP")("OtpAuth") = "1" Then
                        chkOtpAuth.Checked = True
                        txtOtpAuth.Style("display") = ""
                    Else
                        chkOtpAuth.Checked = False
                        txtOtpAuth.Style("display") = "none"

                    End If
                End If
            Else
                pnlUseOtpAuth.Visible = False
                chkOtpAuth.Checked = False
                txtOtpAuth.Style("display") = "none"
            End If

            If GetSettings("ShowServer", "1") = "0" Then
                publicCls.HideTr(trDBServer)
                publicCls.HideTr(trDBServer1)
            End If
            If GetSettings("ShowDB", "1") = "0" Then
                publicCls.HideTr(trDB)
                publicCls.HideTr(trDB1)
            End If

            ' Server and DB come from settings first; cookies and then query-string values further
            ' down may overwrite these text boxes.
            Dim sDBServer As String = GetSettings("Server", "")
            Dim sDB As String = GetSettings("DB", "")
            txtServerName.Text = sDBServer
            txtDB.Text = sDB
            If sDBServer <> "" Then
                ' Any failure while connecting or reading regUserEnabled is swallowed, so the
                ' login form still renders when the configured server is unreachable.
                Try
                    ESVbPub.GetThisConn(thisConn, txtServerName.Text, GetSettings("Port", ""), sDB)
                    Dim cre As ESSa10.ESHome
                    cre = New ESSa10.ESHomeClass
                    cre.conn(thisConn.m_state)
                    Dim bMobilRegUser As Boolean = cre.regUserEnabled
                    ReleaseComObject(cre)

                    Dim sJs As String = ""

                    ' The client element "re" is shown or hidden depending on whether the server
                    ' reports that user registration is enabled.
                    If bMobilRegUser Then
                        sJs = "document.getElementById(""re"").style.display='inline'"
                    Else
                        sJs = "document.getElementById(""re"").style.display='none'"

                    End If

                    errWindow.innerScript(Me, sJs)

                Catch ex As Exception

                End Try
            End If

            ' saveLogin is a digit string: the first digit turns cookie restore on, the second
            ' controls the user name and the third the database, where a missing digit counts as
            ' "1". For example "1" restores both, "10" restores only the database, and "011"
            ' restores nothing.
            If Left(GetSettings("saveLogin", "0"), 1) = "1" Then
                If Mid(GetSettings("saveLogin", "0"), 2, 1) = String.Empty Or Mid(GetSettings("saveLogin", "0"), 2, 1) = "1" Then
                    If Not Request.Cookies("ESWeb") Is Nothing AndAlso Request.Cookies("ESWeb")("userName") <> Nothing AndAlso Request.Cookies("ESWeb")("userName") <> String.Empty Then
                        txtUid.Text = Server.UrlDecode(Request.Cookies("ESWeb")("userName"))
                    End If
                End If
                If Mid(GetSettings("saveLogin", "0"), 3, 1) = String.Empty Or Mid(GetSettings("saveLogin", "0"), 3, 1) = "1" Then
                    If Not Request.Cookies("ESWebdb") Is Nothing AndAlso Request.Cookies("ESWebdb")("db") <> Nothing AndAlso Request.Cookies("ESWebdb")("db") <> String.Empty Then
                        txtDB.Text = Server.UrlDecode(Request.Cookies("ESWebdb")("db"))
                    End If
                End If
            End If

            iVerifyCodeAtLogin = 0
            Try
                '获取 appsetting中配置的，验证码使用情况
                s = GetSettings("verifyCodeAtLogin", "")
                ' Comparing a string with Nothing in VB treats Nothing as an empty string, so an
                ' empty or missing setting skips the split and iVerifyCodeAtLogin stays 0.
                If s <> Nothing OrElse s <> String.Empty Then
                    arrData = s.Split(",")
                    ' Only the first comma-separated field is read; "1,x" turns the code on. A
                    ' non-numeric first field makes CInt throw, and the Catch keeps the code off.
                    If CInt(arrData(0)) = vfshowList.yShow Then iVerifyCodeAtLogin = 1
                End If
            Catch ex As Exception
                iVerifyCodeAtLogin = 0
            End Try

            ' With the verify code on, the client checks onCheckVfCode after page validation and
            ' before posting back. In both branches the submit button hides itself once validation
            ' passes, which blocks a second click.
            If iVerifyCodeAtLogin = vfshowList.yShow Then
                pnlVerifyCode.Visible = True
                btnSubmit.Attributes.Add("onclick", "javascript:{if (typeof(Page_ClientValidate) != 'function' ||  Page_ClientValidate()) {if (!onCheckVfCode()){ return false;};this.style.visibility = 'hidden'}}")
                ' Pressing Enter in the user or password box posts back as btnSubmit through
                ' __doPostBack, running the same checks as a button click.
                txtUid.Attributes.Add("onkeydown", "if(event.keyCode==13){if (typeof(Page_ClientValidate) != 'function' ||  Page_ClientValidate()){if (!onCheckVfCode()){ return false;}else{ __doPostBack('btnSubmit','');}}}")
                txtPwd.Attributes.Add("onkeydown", "if(event.keyCode==13){if (typeof(Page_ClientValidate) != 'function' ||  Page_ClientValidate()) {if (!onCheckVfCode()){ return false;}else{ __doPostBack('btnSubmit','');}}}")
            Else
                pnlVerifyCode.Visible = False
                btnSubmit.Attributes.Add("onclick", "javascript:{if (typeof(Page_ClientValidate) != 'function' ||  Page_ClientValidate()) {this.style.visibility = 'hidden'}} ")
                txtUid.Attributes.Add("onkeydown", "if(event.keyCode==13){if (typeof(Page_ClientValidate) != 'function' ||  Page_ClientValidate()) {__doPostBack('btnSubmit','')}}")
                txtPwd.Attributes.Add("onkeydown", "if(event.keyCode==13){if (typeof(Page_ClientValidate) != 'function' ||  Page_ClientValidate()) {__doPostBack('btnSubmit','')}}")

            End If

            ' Needs thisConn, which is set by GetThisConn above when a server is configured;
            ' initNoticeList exits on its own when the server box is empty.
            initNoticeList()

            Dim isShowNews As Boolean = True
            If GetSettings("showNews", "0") = "0" Then isShowNews = False
            ' showMIndex is started 50 ms after load, and only when the showNews setting is not
            ' "0".
            If isShowNews Then errWindow.innerScript(Me, "setTimeout('showMIndex();',50)", , "showNews")

            trChkWorkByReplacer.Visible = False
            If GetSettings("canWorkByReplacer", "0") = "1" Then trChkWorkByReplacer.Visible = True
        Else
            ' On postback the OTP textbox's visibility follows the posted checkbox state, so a
            ' server-side change made by submit or the client toggle is kept.
            If chkOtpAuth.Checked Then
                txtOtpAuth.Style("display") = ""
            Else
                txtOtpAuth.Style("display") = "none"
            End If
        End If
        ' When fingerprint login is supported the user name may be blank, so its required-field
        ' validator is switched off; submit applies the same rule on the server.
        rfvUid.Enabled = Not AppSettings.SupportLoginWithFp() '支持指纹登录的版本不检查用户名

        ' The s, d, u and p query values override server, database, user and password on every
        ' request, after settings and cookies have been applied.
        If Request.QueryString("s") <> "" Then
            txtServerName.Text = Request.QueryString("s")
        End If
        If Request.QueryString("d") <> "" Then
            txtDB.Text = Request.QueryString("d")
        End If
        If Request.QueryString("u") <> "" Then
            txtUid.Text = Request.QueryString("u")
        End If
        If Request.QueryString("p") <> "" Then
            txtPwd.Text = Request.QueryString("p")
        End If
        If GetSettings("showVersion", "1") = "1" Then
            sShowInfo = publicCls.ShowVersionInfo(thisConn, mRm, m_sTitle)
        End If
    End Sub

    Protected Sub btnSubmit_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSubmit.ServerClick
        Dim sUid As String = txtUid.Text
        Dim sOtpPwd As String
        Dim sPwd As String = txtPwd.Text
        sOtpPwd = txtOtpAuth.Text
        ' The hidden field holds the user id matched by fingerprint; any non-numeric value,
        ' including an empty one, is passed as 0.
        submit(sUid, sPwd, txtServerName.Text, txtDB.Text, sOtpPwd, IIf(IsNumeric(txtUidMatchedByFp.Value), txtUidMatchedByFp.Value, 0))

    End Sub

    ''' <summary>
    ''' Logs in through ESAgent and stops at the first failing step: error, fingerprint mismatch,
    ''' expired password, free edition or OTP. When every step passes it stores the login in
    ''' thisConn, opens the session, redirects and saves cookies.
    ''' </summary>
    Private Sub submit(ByVal sUid As String, ByVal sPwd As String, Optional ByVal sServer As String = "", Optional ByVal DB As String = "", Optional ByVal sOtpPwd As String = "", Optional ByVal uidMatchedByFp As Long = 0)
        If Not AppSettings.SupportLoginWithFp() AndAlso sUid = "" Then
            doError(res.S00023 & res.S00022)
            Exit Sub
        End If
        Dim a As ESSa10.ESAgent = New ESSa10.ESAgentClass
        Dim b As Boolean
        Dim sError As String
        Dim pwdLost As Boolean
        Dim nErrNumber As Integer
        Dim iErrPwdTimes As Integer
        Dim iUseOtpAuth As Boolean
        Dim errCode As ESSa10.CESEnum_LoginErrResult
        Dim nRet As Short
        Dim connState As ESCommon.CESType_ConnState = Nothing
        Dim loginState As ESCommon.CESType_LoginState = Nothing
        Dim cre As ESSa10.ESHome
        Dim ip As String
        Dim sVer As String = EsWebCore.GetReg("version")
        Dim pwdLost_Left As String = "", pwdLost_Right As String = ""
        pwdLost = False
        Dim sHostname As String = Request.UserHostName
        ip = publicCls.GetIp(Request.UserHostAddress, sHostname)
        ' A session without the counter converts Nothing to 0; the count of failed password
        ' attempts is passed into login.
        iErrPwdTimes = Session("iErrPwdTimes")
        b = a.login(sServer, GetSettings("Port", "7777"), DB, sUid, sPwd, connState, loginState, pwdLost, ESCommon.CESEnum_AppNo.esAppESWeb, sVer, 0, iUseOtpAuth, , ip, sHostname, iErrPwdTimes, False, "", False, errCode, pwdLost_Left, pwdLost_Right, uidMatchedByFp)
        ' The error number and text are read before the COM object is released, because later
        ' branches need them.
        nErrNumber = a.errNumber
        sError = a.errDescription
        ReleaseComObject(a)
        Dim sScriptTemp As String
        If b = False Then


            '用户禁用时获取不到UserRight 新系统提示没有访问系统的权利
            If nErrNumber - vbObjectError = 24607 Then
                ' An error number of 24607 above vbObjectError is reported as is and does not
                ' count as a failed password attempt.
                doError(sError)
                Exit Sub
            End If
            '用指纹登录 指定uid未匹配到指纹
            If errCode = ESSa10.CESEnum_LoginErrResult.esIsNoFingerTemplate Then
                doError(sError)
                ' On this result pwdLost_Left and pwdLost_Right carry fingerprint templates and
                ' user ids; they are emitted as script variables before OpenFpWindow is called.
                sScriptTemp = "var sFpTemplates = '" & pwdLost_Left & "';"
                sScriptTemp = sScriptTemp + "var sFpUserIds = '" & pwdLost_Right & "';"
                sScriptTemp = sScriptTemp & "OpenFpWindow();"
                errWindow.innerScript(Me, sScriptTemp, , "matchFp")
                Exit Sub
            End If
            ' An expired password still yields a connection. It is stored in Session("conn") so
            ' the change-password window opened with exp=1 can use it, and the attempt counter is
            ' left unchanged.
            If pwdLost Then
                txtPwd.Text = ""
                doError(res.S00023 & res.S00289)
                connState.db = DB
                thisConn.m_state = connState
                thisConn.m_login = loginState
                Session("conn") = thisConn
                errWindow.innerScript(Me, "window.open('sa/chgPwd.aspx?exp=1&login=" & System.Web.HttpUtility.JavaScriptStringEncode(Server.UrlEncode(txtUid.Text)) & "','resetpwd','toolbar=0,location=0,status=0,menubar=0,scrollbars=0,resizable=0,width=400,height=320');", , "chkpwd")
            Else
                '密码错误累加
                iErrPwdTimes = iErrPwdTimes + 1
                ' The counter rises by one only for ordinary failures and goes back to 0 after any
                ' successful login.
                Session("iErrPwdTimes") = iErrPwdTimes
                doError(sError)
            End If
            Exit Sub
        Else
            Session("iErrPwdTimes") = 0
        End If

        thisConn.m_state = connState
        thisConn.m_login = loginState
        thisConn.loginAppName = DB
        Dim eddtion As Int16 = loginState.edition
        ' Free-edition logins are refused: a session that was opened is logged out and abandoned,
        ' and doError("") shows the default message res.S00023.
        If eddtion = ESCommon.CESType_Edition.esFree Then
            If thisConn.m_state.sesId <> "" Then
                ESVbPub.logout(Me)
                Session.Abandon()
            End If
            doError("")

            Exit Sub
        End If

        cre = New ESSa10.ESHomeClass
        cre.conn(thisConn.m_state)
        ' OTP is demanded only when both the server (useOTPAuth) and the login result
        ' (iUseOtpAuth) require it.
        If cre.useOTPAuth And iUseOtpAuth Then
            Dim cfgPath As String = Server.MapPath(".") & "\bin"
            ' A missing code forces the checkbox on and reveals the textbox, so the next postback
            ' asks for the code; cre is released on this exit path and on every other one.
            If chkOtpAuth.Checked = False Or sOtpPwd = "" Then

                doError(res.S00023 & res.S00636)
                chkOtpAuth.Checked = True
                txtOtpAuth.Style("display") = ""
                ReleaseComObject(cre)
                Exit Sub
            End If
            ' The native check reads its configuration from the site's bin folder.
            nRet = OtpAuth(sUid, sOtpPwd, cfgPath)
            If nRet <> 0 Then

                doError(res.S00023 & rmFunc(res.S00637, nRet))
                ReleaseComObject(cre)
                Exit Sub
            End If
        End If
        ReleaseComObject(cre)
        Dim sScript_Left As String = "window.top.location.href='main/frameset.aspx'"
        Dim bWorkByReplacer As Boolean = False
        If chkWorkByReplacer.Checked Then
            ' GetAgentUsers returns comma-separated entries with "|"-separated fields. The first
            ' entry whose third field is not "1" sends the user to selectReplacer, for example the
            ' second entry of "a|b|1,c|d|0".
            Dim sReplacer As String = GetAgentUsers(thisConn)
            If sReplacer.Length > 0 Then
                Dim arr = sReplacer.Split(",")
                For i As Integer = 0 To UBound(arr)

                    Dim b0 As Boolean = IIf(Split(arr(i), "|")(2) = "1", True, False)
                    If b0 = False Then
                        sScript_Left = "window.top.location.href='main/selectReplacer.aspx'"
                        bWorkByReplacer = True
                        Exit For
                    End If
                Next
            End If
        End If
        ' The second argument is False exactly when the login goes on to the replacer selection
        ' page.
        ESVbPub.login(thisConn, Not bWorkByReplacer, Me, Page.Server.MapPath("~") & "\chart\")

        errWindow.innerScript(Me, sScript_Left, , , , 0)

        ' Cookies are written only after a successful login, so failed attempts never overwrite
        ' the remembered user or database.
        SaveCookie()
    End Sub
    Public Sub SaveCookie()
        ' Uses the same saveLogin digit rules as Page_Load. A cookie is written only when it is
        ' missing, empty or different from the current entry, and each write extends its life by
        ' one year.
        If Mid(GetSettings("saveLogin", "0"), 1, 1) = "1" Then
            If Mid(GetSettings("saveLogin", "0"), 2, 1) = String.Empty Or Mid(GetSettings("saveLogin", "0"), 2, 1) = "1" Then
                If Not Request.Cookies("ESWeb") Is Nothing Then
                    If Request.Cookies("ESWeb")("userName") = Nothing OrElse Request.Cookies("ESWeb")("userName") = String.Empty Then
                        Response.Cookies("ESWeb")("userName") = Server.UrlEncode(txtUid.Text)
                        Response.Cookies("ESWeb").Expires = DateTime.Now.AddYears(1)
                    Else
                        ' The cookie holds the URL-encoded name, so it is decoded before comparing
                        ' with the plain text in the box.
                        If Not Server.UrlDecode(Request.Cookies("ESWeb")("userName")).Equals(txtUid.Text) Then
                            Response.Cookies("ESWeb")("userName") = Server.UrlEncode(txtUid.Text)
                            Response.Cookies("ESWeb").Expires = DateTime.Now.AddYears(1)
                        End If
                    End If
                Else
                    Response.Cookies("ESWeb")("userName") = Server.UrlEncode(txtUid.Text)
                    Response.Cookies("ESWeb").Expires = DateTime.Now.AddYears(1)
                End If
            End If
            If Mid(GetSettings("saveLogin", "0"), 3, 1) = String.Empty Or Mid(GetSettings("saveLogin", "0"), 3, 1) = "1" Then
                If Not Request.Cookies("ESWebdb") Is Nothing Then
                    If Request.Cookies("ESWebdb")("db") = Nothing OrElse Request.Cookies("ESWebdb")("db") = String.Empty Then
                        Response.Cookies("ESWebdb")("db") = Server.UrlEncode(txtDB.Text)
                        Response.Cookies("ESWebdb").Expires = DateTime.Now.AddYears(1)
                    Else
                        If Not Server.UrlDecode(Request.Cookies("ESWebdb")("db")).Equals(txtDB.Text) Then
                            Response.Cookies("ESWebdb")("db") = Server.UrlEncode(txtDB.Text)
                            Response.Cookies("ESWebdb").Expires = DateTime.Now.AddYears(1)
                        End If
                    End If
                Else
                    Response.Cookies("ESWebdb")("db") = Server.UrlEncode(txtDB.Text)
                    Response.Cookies("ESWebdb").Expires = DateTime.Now.AddYears(1)
                End If
            End If
        End If
        ' Remembers the OTP checkbox as "1" or "0" so the next first visit restores it in
        ' Page_Load.
        If GetSettings("useOtpAuth", "0") = "1" Then    '是否使用动态密码
            Response.Cookies("ESWebOTP")("OtpAuth") = IIf(chkOtpAuth.Checked = True, "1", "0")
            Response.Cookies("ESWebOTP").Expires = DateTime.Now.AddYears(1)
        End If
    End Sub

    Private Sub doError(Optional ByVal sError As String = "")
        ' An empty message falls back to res.S00023.
        If sError = "" Then sError = res.S00023
        If Not mbLocal Then
            errWindow.errDebug(Me, -1, sError, True)
            errWindow.innerScript(Me, "window.history.back();", , "error")
        Else
            lblStatus.Text = sError
        End If
    End Sub

    ''' <summary>
    ''' The values match the first field of the verifyCodeAtLogin setting.
    ''' </summary>
    Private Enum vfshowList
        nShow = 0
        yShow = 1
    End Enum

    ''' <summary>
    ''' Renders up to six notices as an HTML table into lblNotice. It does nothing when no server is
    ''' entered, when GetAll fails or when there are no notices; each of these exits releases the
    ''' list.
    ''' </summary>
    Private Sub initNoticeList()
        Dim i As Integer
        Dim iAll As Integer
        Dim cItem, cTuxing As String
        Dim objn As ESNotice
        Dim objl As ESNoticeList
        Dim date1 As String
        Dim content As String
        Dim id As String
        Dim rcId As String
        Dim sb As StringBuilder

        Dim sDBServer As String = txtServerName.Text
        If sDBServer = String.Empty Then Exit Sub

        objl = New ESNoticeList
        sb = New StringBuilder
        objl.conn(thisConn.m_state)
        If Not objl.GetAll(1, -1, "") Then ReleaseComObject(objl) : Exit Sub
        iAll = objl.Count
        If iAll = 0 Then ReleaseComObject(objl) : Exit Sub

        sb.Append("<table><tr><td>")
        sb.Append("<table style='width:100%;'>")
        For i = 1 To iAll
            objn = objl.Item(i)
            id = objn.Id
            rcId = objn.RcId
            cTuxing = objn.DB
            date1 = objn.Title
            ' A title longer than 50 characters is cut to 49 plus "..." (52 in all) and only then
            ' HTML-encoded, so the cut never splits an entity.
            If date1.Length > 50 Then date1 = date1.Substring(0, 49) + "..."
            date1 = System.Web.HttpUtility.HtmlEncode(date1)
            ' content and cItem hold the creation date, shown in parentheses before the link,
            ' while date1 holds the title.
            content = objn.CreTime.Date()
            cItem = content

            ' An empty title becomes non-breaking spaces so the link still has clickable width.
            If date1.Length = 0 Then date1 = "&nbsp;&nbsp;&nbsp;&nbsp;"
            sb.Append(String.Format("<tr><td  height='10' class='topiccontent'><h4>({4})&nbsp;·<a href='Appfunc/notice1.aspx?id={0}&rcid={1}&DB={2}' target=_blank>{3}</a></h4></td></tr>", id, rcId, cTuxing, date1, cItem))
            ' The loop stops after the sixth notice even when the list holds more.
            If i >= 6 Then Exit For
        Next
        ReleaseComObject(objl)
        objl = Nothing
        ' pnlNoticeList stays visible only when there are more than six notices, that is, when
        ' some were left out.
        If iAll <= 6 Then
            pnlNoticeList.Visible = False
        End If
        sb.Append("</table></td></tr></table>")
        lblNotice.Text = sb.ToString
        pList.Visible = True
    End Sub

    ''' <summary>
    ''' Checks server, user and database in that order and reports only the first blank one through
    ''' errWindow.
    ''' </summary>
    Private Function Valid() As Boolean
        Dim bCheck As Boolean = False
        If txtServerName.Text.Trim = "" Then
            errWindow.errDebug(Me, 24583, mRm.GetString("S24583"), True)
            bCheck = False
        ElseIf txtUid.Text.Trim = "" Then
            errWindow.errDebug(Me, 24584, mRm.GetString("S24584"), True)
            bCheck = False
        ElseIf txtDB.Text.Trim = "" Then
            errWindow.errDebug(Me, 24585, mRm.GetString("S24585"), True)
            bCheck = False
        Else
            bCheck = True
        End If
        Return bCheck
    End Function

    Private Sub btnPwd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPwd.Click
        Dim pwdLost As ESCommon.DBPub = New ESCommon.DBPubClass
        Dim connState As ESCommon.CESType_ConnState = Nothing

        Try
            ' Validation exits before any connection is opened, so no close is needed on that
            ' path.
            If Not Valid() Then Exit Sub
            Dim re As ESSa10.ESUser = New ESSa10.ESUserClass
            ' A non-numeric Port setting makes CInt throw, which the Catch below reports.
            pwdLost.GetConnBeforeLogin(connState, txtServerName.Text.Trim(), CInt(GetSettings("Port", "7777")), txtDB.Text.Trim())
            re.conn(connState)
            ' The pre-login connection is closed on both the failure and the success path before
            ' returning.
            If re.ResetPwd(txtUid.Text.Trim()) = False Then
                errWindow.errDebug(Me, re.errNumber, re.errDescription, True)
                pwdLost.CloseConnBeforeLogin(connState)
                Exit Sub
            End If
            pwdLost.CloseConnBeforeLogin(connState)
            Response.Write("<script type='text/javascript' language='javascript'>alert('" + mRm.GetString("S24586") + "');</script>")
        Catch ex As Exception
            ' The close also runs when GetConnBeforeLogin itself failed, with whatever connState
            ' was left.
            errWindow.errDebug(Me, -1, ex.Message, True)
            pwdLost.CloseConnBeforeLogin(connState)
        End Try
    End Sub
End Class
