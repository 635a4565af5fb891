' Builds the login caption shown in the frameset header and, when a positive numeric conid is
' given, switches the session to act on behalf of that user. Page_Load refreshes the current
' user's name, starts the caption from the outerLogin letters, lets AgentLogin replace it, then
' adds database and application suffixes. The result goes into thisConn.loginInfoForShow, which
' main_head reads, and thisConn is stored back in Session("conn").
Imports ESCommon

Public Class Main_FrameSet
    Inherits ESBasePage
    Public Sub New()

    End Sub
    Public a As String = ""

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not IsPostBack Then
            Dim sOuterLogin As String = GetSettings("outerLogin", "").ToString
            Dim user As ESSa10.ESUser
            user = New ESSa10.ESUserClass
            user.conn(thisConn.m_state)
            If user.GetOne(1, thisConn.m_state.userId) Then
                thisConn.m_state.userName = user.Name
            End If

            ' An empty outerLogin setting is treated like one containing "U": the caption starts
            ' from resource S00206 filled with the user name; otherwise it starts empty.
            If sOuterLogin = "" Or sOuterLogin.IndexOf("U") >= 0 Then
                a = PubWeb.rmFunc(mRm.GetString("S00206"), thisConn.m_state.userName)
            End If

            ' AgentLogin runs after the base caption is built and before the "D" and "A" suffixes
            ' are added, so its replacement caption still gets both suffixes.
            If Not Request.QueryString("conid") Is Nothing AndAlso _
                IsNumeric(Request.QueryString("conid")) AndAlso _
                CDbl(Request.QueryString("conid")) > 0 Then
                AgentLogin(Request.QueryString("conid"), sOuterLogin)
            End If

            If sOuterLogin.IndexOf("D") >= 0 Then
                a = a & " [" & thisConn.m_state.db & "]"
            End If

            If sOuterLogin.IndexOf("A") >= 0 Then
                a = a & " (" & thisConn.loginAppName & ")"
            End If

            thisConn.loginInfoForShow = a

            Session("conn") = thisConn
            If Not mRm Is Nothing Then
                Page.DataBind()
            End If
        End If
    End Sub

    Private Sub AgentLogin(ByVal uid As Integer, Optional ByVal sOuterLogin As String = "")
        Dim sError As String = ""

        Dim user As ESSa10.ESUser
        user = New ESSa10.ESUserClass
        user.conn(thisConn.m_state)

        Dim sessions As ESSa10.ESSessions
        If user.GetOne(1, uid) Then
            sessions = New ESSa10.ESSessionsClass
            sessions.conn(thisConn.m_state)
            ' If OnBehalf fails, the error is shown and the method returns before any login field,
            ' caption or session value changes.
            If sessions.OnBehalf(thisConn.m_state.sesId, uid) = False Then
                errWindow.errDebug(Me, sessions.errNumber, sessions.errDescription, True)
                Exit Sub
            End If

            thisConn.m_state.userId = user.Id
            thisConn.m_state.userName = user.Name
            ' The agent fields are copied before userId and userName are overwritten; reversing
            ' the order would record the impersonated user as the agent.
            thisConn.m_login.agentId = thisConn.m_login.userId
            thisConn.m_login.agentName = thisConn.m_login.userName
            thisConn.m_login.userId = user.Id
            thisConn.m_login.userName = user.Name
            thisConn.m_login.userLogin = user.login
            thisConn.m_login.workAsAgent = -1
            ' Flags use -1 and 0, which are VB's numeric values for True and False.
            thisConn.m_login.isAdmin = IIf(user.isAdministrator, -1, 0)
            thisConn.m_login.isDeptAdmin = IIf(user.isDeptAdmin, -1, 0)
            thisConn.m_login.isDesigner = IIf(user.isDesigner, -1, 0)
            thisConn.m_login.isNoticeAdmin = IIf(user.isNoticeAdmin, -1, 0)
            thisConn.m_login.isProcessAdmin = IIf(user.isProcAdmin, -1, 0)

            thisConn.workByReplacer = True
            thisConn.replacerId = thisConn.m_login.agentId
            thisConn.replacerName = thisConn.m_login.agentName
            sError = PubWeb.rmFunc(mRm.GetString("S00501"), thisConn.replacerName, thisConn.m_state.userName)
            Session("conn") = thisConn
            a = PubWeb.rmFunc(mRm.GetString("S00504"), thisConn.replacerName, thisConn.m_state.userName)
            ' With "D" or "A" in outerLogin, S00206 is appended with every "@" removed, ahead of
            ' the suffixes Page_Load adds.
            If sOuterLogin.IndexOf("D") >= 0 Or sOuterLogin.IndexOf("A") >= 0 Then
                a &= mRm.GetString("S00206").Replace("@", "")
            End If

        ElseIf Not Session("conn") Is Nothing Then
            sError = mRm.GetString("S00020")
        End If

        If sError <> "" Then
            AddLog(thisConn, mRm.GetString("S00290") & " - " & mRm.GetString("S00020"), sError)
        End If
        user = Nothing
    End Sub

End Class
