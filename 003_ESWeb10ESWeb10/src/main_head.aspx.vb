' Renders the page header: optional version text, the login caption that the frameset page stored
' in thisConn, and menu panels shown according to the login.
Imports ESCommon

Public Class Main_head
    Inherits ESBasePage


    Protected Sub Page_Load1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The version text is built unless showVersion is set to something other than "1";
        ' ShowVersionInfo fills sShowInfo, and its return value is ignored.
        If GetSettings("showVersion", "1") = "1" Then
            ShowVersionInfo()
        End If
        m_sLoginInfoForShow = thisConn.loginInfoForShow
        If Not mRm Is Nothing Then
            Page.DataBind()
        End If
        If Not IsPostBack Then
            ' Visibility is set only on the first request. Both panels stay hidden while working
            ' on behalf of another user, and the system menu also needs the admin flag.
            pnlMenuSys.Visible = Not Session("conn") Is Nothing AndAlso _
                thisConn.m_login.isAdmin AndAlso Not thisConn.workByReplacer
            pnlOwn.Visible = Not Session("conn") Is Nothing AndAlso _
                Not thisConn.workByReplacer
        End If
    End Sub

#Region "版本信息"
    ' 显示版本信息
    Private Function ShowVersionInfo() As String
        Dim sSysEdition As String = EsWebCore.GetReg("edition")
        Dim sSysVersion As String = EsWebCore.GetReg("version")
        Dim sEdition As String = String.Empty

        ' For example, "2" gives "EE", while "4" or a non-numeric value gives "Unknown Edition".
        If IsNumeric(sSysEdition) Then

            If sSysEdition = "1" Then
                sEdition = "SE"
            ElseIf sSysEdition = "2" Then
                sEdition = "EE"
            ElseIf sSysEdition = "3" Then
                sEdition = "UE"
            Else
                sEdition = "Unknown Edition"
            End If

        Else
            sEdition = "Unknown Edition"
        End If

        sShowInfo = m_sTitle & vbCrLf & vbCrLf
        sShowInfo &= "Version：" & sSysVersion & vbCrLf & vbCrLf
        sShowInfo &= sEdition & vbCrLf
        ' A un value of -1 shows "Unlimited"; any other value is printed as it is.
        sShowInfo &= "License：" & IIf(thisConn.m_login.un = -1, "Unlimited", thisConn.m_login.un)
        Return sShowInfo
    End Function

    Public sShowInfo As String = String.Empty
#End Region

#Region "登录信息"
    Public m_sLoginInfoForShow As String = ""
#End Region
End Class
