Option Strict Off
Option Explicit On
Imports System.Web.UI
Imports System.Web.Security

''' <summary>
''' Handles sign-in requests arriving from another page (by referrer), either as a trusted user id
''' in the query string or as posted form fields, and routes each outcome through submit and
''' doError.
''' </summary>
Public Class main_Login
    Inherits ESWeb10.ESBasePage

    Dim thisstyle As New inc.styleInfo
    ''' <summary>
    ''' Selects how doError reports. While True, the message goes into lblStatus. Once Page_Load
    ''' sees a referrer it is set to False, and errors go through errDebug plus a client-side
    ''' history.back().
    ''' </summary>
    Dim mbLocal As Boolean = True
    Dim mbUseLDAP As Boolean = False

#Region " Web Form Designer Generated Code "

    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents lblStatus As System.Web.UI.WebControls.Label

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If IsPostBack = False Then
            ' A connection already in the session is logged out before any new attempt, so a fresh
            ' login does not run on top of the previous connection.
            If Not (Session("conn") Is Nothing) Then
                Call ESVbPub.logout(Me)
            End If

            '-- Put user code to initialize the page here
            If Not (mRm Is Nothing) Then
                Me.Page.DataBind()
            End If

            ' Both settings default to an empty string. Only the form-post path may override them.
            ' The uid query path always uses these configured values.
            Dim server As String = WebPubFunc.GetSettings("Server", "")
            Dim DB As String = WebPubFunc.GetSettings("DB", "")

            Dim sPreUrl As String = ""

            If Not Request.UrlReferrer Is Nothing Then
                sPreUrl = Request.UrlReferrer.AbsoluteUri
            End If

            ' A request with no referrer skips both login paths and reaches the final error.
            ' Because mbLocal is still True at that point, that error is shown in lblStatus.
            If Not sPreUrl = "" Then
                mbLocal = False

                ' The uid path logs in with an empty password. It does so only when the normalized
                ' referrer exactly matches an entry of the receivedUrl setting.
                If Not Request.QueryString("uid") Is Nothing Then
                    Dim bValidateReceived As Boolean
                    Dim aryReceived As Object

                    mbUseLDAP = True

                    bValidateReceived = False


                    ' The comparison below uses the value returned by GetURLBeforeSpecialChar, not
                    ' the raw referrer. Entries in receivedUrl must therefore match that result.
                    sPreUrl = publicCls.GetURLBeforeSpecialChar(sPreUrl)

                    If Not System.Configuration.ConfigurationManager.AppSettings("receivedUrl") Is Nothing AndAlso Not System.Configuration.ConfigurationManager.AppSettings("receivedUrl").Length = 0 Then
                        Dim receivedUrl As String = System.Configuration.ConfigurationManager.AppSettings("receivedUrl")
                        ' The setting is "|"-separated, and matching ignores case but needs the
                        ' whole string to match. For example, "A|B" splits into two entries, and a
                        ' referrer of "b" matches the second. A missing or empty setting leaves
                        ' bValidateReceived False, so every uid login is rejected.
                        aryReceived = receivedUrl.Split("|")
                        For i As Integer = 0 To UBound(aryReceived)
                            If aryReceived(i).ToString.ToLower = sPreUrl.ToLower Then
                                bValidateReceived = True
                                Exit For
                            End If
                        Next

                    End If
                    If bValidateReceived = False Then
                        Call doError(mRm.GetString("S00023") & "来源不正确。" & sPreUrl)
                        Exit Sub
                    End If
                    submit(Request.QueryString("uid"), "", server, DB)
                    Exit Sub
                End If

                ' The form path needs a non-empty txtUser. txtServer and txtDB replace the
                ' configured values only when they are non-blank after trimming.
                If Request.Form("txtUser") Is Nothing OrElse Request.Form("txtUser") = "" Then
                    Call doError("传入参数不正确。")
                    Exit Sub
                End If

                If Not Request.Form("txtServer") Is Nothing AndAlso Not Request.Form("txtServer").Trim = "" Then
                    server = Request.Form("txtServer").Trim

                End If
                If Not Request.Form("txtDB") Is Nothing AndAlso Not Request.Form("txtDB").Trim = "" Then
                    DB = Request.Form("txtDB").Trim

                End If
                Call submit(Request.Form("txtUser"), Request.Form("txtPwd"), server, DB)
                Exit Sub
            End If

            Call doError("传入参数不正确。")
        End If
    End Sub
    ''' <summary>
    ''' Performs the login through ESAgent and stores the resulting connection and login state in
    ''' thisConn. It then stops, forces a password change, or emits the redirect script and hands
    ''' over to ESVbPub.login.
    ''' </summary>
    Sub submit(ByVal sUid As String, ByVal sPwd As String, Optional ByVal sServer As String = "", Optional ByVal DB As String = "")
        If sUid = "" Then
            doError(mRm.GetString("S00023") & mRm.GetString("S00022"))
            Exit Sub
        End If
        Dim sHostName, sHostIp As String
        sHostName = Request.UserHostName
        sHostIp = Request.UserHostAddress
        ' The address passed to login is whatever publicCls.GetIp derives from the raw host
        ' address and host name.
        sHostIp = publicCls.GetIp(sHostIp, sHostName)

        Dim thisAgent As ESSa10.ESAgent = New ESSa10.ESAgentClass
        Dim lState As String = EsWebCore.GetReg("version")

        Dim bNeedChgPwd As Boolean = False
        Dim connState As ESCommon.CESType_ConnState
        Dim loginState As ESCommon.CESType_LoginState

        ' Port falls back to "7777" when the setting is absent. connState, loginState and
        ' bNeedChgPwd are read after the call, so their values come from login.
        If Not thisAgent.login(sServer, WebPubFunc.GetSettings("Port", "7777"), DB, sUid, sPwd, connState, loginState, bNeedChgPwd, ESCommon.CESEnum_AppNo.gc_AppNo_Web, lState, 0, False, Nothing, sHostIp, sHostName, -1, False, "", False, 0, "", "", 0, "") Then
            doError(mRm.GetString("S00023") & thisAgent.errDescription)
            Exit Sub
        End If
        thisConn.m_state = connState
        thisConn.m_login = loginState
        Dim lEdition As Short = loginState.edition

        ' When edition is 1, the method ends here with the default error message, whatever the
        ' credentials were.
        If lEdition = 1 Then
            '免费版本，每次登陆前先退出以前登录过的
            If thisConn.m_state.sesId <> "" Then
                Call ESVbPub.logout(Me)
                Me.Session.Abandon()
            End If
            doError()
            Exit Sub
        End If

        ' The connection is put into the session before the popup opens, so the password-change
        ' page has a connection to work with. No redirect to the frameset happens on this path.
        If bNeedChgPwd Then
            Call doError(mRm.GetString("S00023") & mRm.GetString("S00289"))
            Session("conn") = thisConn
            Call innerScript(Me, "window.open('../sa/chgPwd.aspx?exp=1','resetpwd','toolbar=0,location=0,status=0,menubar=0,scrollbars=0,resizable=0,width=400,height=320');", "JavaScript", "chkpwd", False, 1)
            Exit Sub
        End If

        ' The redirect switches to selectReplacer.aspx only if the checkbox was posted as "on" and
        ' GetAgentUsers returns a non-empty string. Otherwise it stays on the frameset.
        Dim sRedirect As String = "window.top.location.href='frameset.aspx'"
        Dim bWorkByReplacer As Boolean = False
        If Not Request.Form("chkWorkByReplacer") Is Nothing Then
            If Request.Form("chkWorkByReplacer") = "on" Then
                Dim sAgentUsers As String
                sAgentUsers = ESVbPub.GetAgentUsers(thisConn)
                If sAgentUsers.Length > 0 Then
                    sRedirect = "window.top.location.href='selectReplacer.aspx'"
                    bWorkByReplacer = True
                End If
            End If

        End If

        Call innerScript(Me, sRedirect, "JavaScript", "showMsgClientScript", False, 0)

        ' The second argument is True unless the replacer selection page was chosen.
        Call ESVbPub.login(thisConn, Not bWorkByReplacer, Me, Me.Page.Server.MapPath("../chart") & "\")

    End Sub
    ''' <summary>
    ''' An empty message is replaced by the S00023 resource string, so doError() alone shows that
    ''' generic text.
    ''' </summary>
    Sub doError(Optional ByVal sError As String = "")
        If sError = "" Then
            sError = mRm.GetString("S00023")
        End If

        If Not mbLocal Then
            Call errDebug(Me, -1, sError, True)
            Call innerScript(Me, "window.history.back();", "JavaScript", "error", False, 1)
        Else
            lblStatus.Text = sError
        End If
    End Sub

End Class
