' Handles a posted login request and answers with a JSON object holding isOk and, on failure,
' errMsg. When the session already holds a connection for the same login name and database, or
' when no database is given, that connection's count is raised and success is returned without a
' new login. Otherwise the old connection is logged out and a fresh connInfo is created. Submit
' then logs in through ESSa10.ESAgent and records any failure in mbHasError and msErrorDesc
' through doError, and Page_Load reads both to build the reply. Only non-postback requests get a
' reply.
Imports System.Xml.XPath
Imports System.Collections

Imports System.Text
Imports ESWeb10.ESWeb10.inc

Imports ESCommon

Public Class RequestUrl_customLogin
    Inherits ESBasePage

    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' Written only through doError, and read by Page_Load after Submit returns.
    ''' </summary>
    Private mbHasError As Boolean = False
    Private msErrorDesc As String = ""

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '客户提供如下接口登录
        'getParam("uid");
        'getParam("pw");
        'getParam("uv");0--匿名，1--实名
        'getParam("sr");--server
        'getParam("db");--dbname
        'getParam("op");--operator
        Dim uID As String = ""
        Dim pwd As String = ""
        Dim db As String = ""
        Dim op As String = ""

        ' The values come from the form fields uLogin, uDB, uPwd, uVerify and uOp, not from the
        ' parameter names listed above.
        If Me.Request.Form("uLogin") IsNot Nothing Then
            uID = Me.Request.Form("uLogin")
        End If
        If Me.Request.Form("uDB") IsNot Nothing Then
            db = Me.Request.Form("uDB")
        End If

        If Not Page.IsPostBack Then
            Dim oResult As New Hashtable
            Dim sRet As String = "{isOk:false,errNum:-2,errMsg:'error'}"
            If Me.Session("conn") IsNot Nothing Then


                Me.thisConn = DirectCast(Me.Session("conn"), connInfo)
                ' The login names are compared case-insensitively, so "Admin" matches a session
                ' user "admin".
                If uID.ToLower = Me.thisConn.UserLoginName.ToLower Then

                    ' An empty uDB reuses whatever database the existing connection is already on.
                    If db = "" OrElse db.ToLower = Me.thisConn.m_state.db.ToLower Then

                        ' The incremented count is written back to the session before the early
                        ' success reply.
                        Me.thisConn.connCount += 1
                        Me.Session("conn") = Me.thisConn
                        oResult.Add("isOk", True)
                        sRet = JsonTools.toJson(oResult)
                        Response.AppendHeader("xh-id", getXHID(Request.Headers))
                        Response.Write(sRet)
                        Response.Flush()
                        Response.End()
                        Response.Close()
                        Return
                    End If

                End If
                ' A different user or database drops the old login, and Submit fills the new
                ' connInfo.
                Call logout(Me)
                Me.thisConn = New connInfo
            End If
            Dim iVerify As Integer = 1
            ' iVerify defaults to 1, and any numeric value other than 0 or 1 is forced back to 1,
            ' so "5" becomes 1.
            If Me.Request.Form("uVerify") IsNot Nothing AndAlso IsNumeric(Me.Request.Form("uVerify")) Then
                iVerify = Me.Request.Form("uVerify")
            End If
            If iVerify <> 0 And iVerify <> 1 Then
                iVerify = 1
            End If
            If Me.Request.Form("uPwd") IsNot Nothing Then
                pwd = Me.Request.Form("uPwd")
            End If
            If Me.Request.Form("uOp") IsNot Nothing Then
                op = Me.Request.Form("uOp")
            End If

            Dim sServer As String = GetSettings("Server", "")
            If Not Me.mbHasError Then
                Call Submit(uID, pwd, iVerify, sServer, db, op)
            End If
            oResult.Add("isOk", Not Me.mbHasError)
            If Me.mbHasError Then
                If Me.msErrorDesc Is Nothing Then
                    Me.msErrorDesc = mRm.GetString("S00023")
                End If
                oResult.Add("errMsg", Me.msErrorDesc)
            End If
            sRet = JsonTools.toJson(oResult)
            Response.AppendHeader("xh-id", getXHID(Request.Headers))
            Response.Write(sRet)
            Response.Flush()
            Response.End()
            Response.Close()
        End If
    End Sub

    ''' <summary>
    ''' 处理登录操作
    ''' </summary>
    Private Sub Submit(ByVal sUid As String, ByVal sPwd As String, ByVal iVerify As Integer, _
                       Optional ByVal sServer As String = "", Optional ByVal sDB As String = "", Optional ByVal sOP As String = "")
        ' Any connection still held in the session is logged out before the new login attempt.
        If Not Session("conn") Is Nothing Then
            Call logout(Me)
        End If
        ' An empty login name fails at once with message S00603, and the agent is never called.
        If sUid = "" Then
            Me.doError(mRm.GetString("S00603"))
            Return
        End If
        Dim oESAgent As New ESSa10.ESAgent
        Dim sClientVersion As String = EsWebCore.GetReg("version")
        Dim bAdmin As Boolean = False

        Try

            Dim connState As ESCommon.CESType_ConnState
            Dim login As ESCommon.CESType_LoginState

            Dim iVerify1 As Integer
            ' The page's 0/1 verify flag maps to the agent's values: 0 becomes 2 and 1 stays 1.
            If iVerify = 0 Then
                iVerify1 = 2
            End If
            If iVerify = 1 Then
                iVerify1 = 1
            End If

            Dim strHostAddress As String = Me.Request.UserHostAddress
            Dim strHostName As String = Me.Request.UserHostName
            ' The resolved client IP and the host name are passed to the agent along with the
            ' credentials.
            Dim strRemoteIP As String = GetIp(strHostAddress, strHostName)

            '单点登录
            If Not oESAgent.login(sServer, GetSettings("Port", "7777"), sDB, sUid, sPwd, _
                              connState, login, bAdmin, ESCommon.CESEnum_AppNo.esnAppIDAll, sClientVersion, _
                              iVerify1, , , strRemoteIP, strHostName) Then

                Me.doError(mRm.GetString("S00023") & oESAgent.errDescription)
                Return
            End If
            ' The agent's state is stored before the edition check, which reads sesId from it.
            Me.thisConn.m_state = connState
            Me.thisConn.m_login = login
            Dim edition As Short = login.edition
            ' Edition 1 is rejected with the generic S00023 message, and a server session that was
            ' already opened is logged out and the ASP.NET session abandoned.
            If edition = 1 Then
                If Me.thisConn.m_state.sesId <> "" Then
                    Call logout(Me)
                    Me.Session.Abandon()
                End If
                Me.doError()
                Return
            End If
            ' Administrator logins are refused with S00023 followed by S00289.
            If bAdmin Then
                Me.doError(mRm.GetString("S00023") & mRm.GetString("S00289"))
                Return
            End If

        Catch ex As Exception
            ' Exceptions are reported to errDebug with code -229, and the method returns without
            ' calling login.
            errWindow.errDebug(Me, -229, ex.Message + ex.Source + ex.StackTrace, True)
            Return
        Finally

            oESAgent = Nothing
        End Try
        ' The final login step runs only after the agent login and both checks have passed. It is
        ' told whether sOP is "login", and it gets the physical chart folder with a trailing
        ' backslash.
        Call login(Me.thisConn, sOP = "login", Me, MyBase.Page.Server.MapPath("../chart") & "\")
    End Sub

    ''' <summary>
    ''' An empty argument falls back to the generic S00023 message.
    ''' </summary>
    Public Sub doError(Optional ByVal sError As String = "")
        Me.mbHasError = True
        If sError = "" Then
            Me.msErrorDesc = mRm.GetString("S00023")
        Else
            Me.msErrorDesc = sError
        End If
    End Sub
End Class
