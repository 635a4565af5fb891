Option Strict Off
Option Explicit On
Imports System.Web.UI

''' <summary>
''' Builds the administrator's system-settings menu tree.
''' </summary>
Public Class main_left_sys
    Inherits ESWeb10.ESBasePage

#Region "Web Form Designer Generated Code "

    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '在此处放置初始化页的用户代码

        '-- Put user code to initialize the page here
        If IsPostBack = False Then
            If Not (mRm Is Nothing) Then
                Me.Page.DataBind()
            End If
        End If
        ' Response.End stops the page for anyone without a session connection or without isAdmin.
        If IsNothing(Session("conn")) OrElse Not thisConn.m_login.isAdmin Then
            Response.End()
        End If
        ' Sessions working by replacer render no menu.
        If IsNothing(Session("conn")) OrElse Session("conn").workByReplacer Then
            Exit Sub
        End If
        Session("target") = "main"

        ' Exactly seven entries fill columns 0..6, so adding an entry means raising this bound.
        Dim aryMenu(3, 6) As String
        Dim o_change As Integer = -1

        o_change = o_change + 1
        ' The first five entries are grouped under S00488 and the last two under S00512.
        aryMenu(0, o_change) = mRm.GetString("S00488")
        aryMenu(1, o_change) = mRm.GetString("S00652")
        aryMenu(2, o_change) = "../sys/GlobalInfo.aspx"
        o_change = o_change + 1
        aryMenu(0, o_change) = mRm.GetString("S00488")
        aryMenu(1, o_change) = mRm.GetString("S00685")
        aryMenu(2, o_change) = "../sys/sysDeptsSet.aspx"
        o_change = o_change + 1
        aryMenu(0, o_change) = mRm.GetString("S00488")
        aryMenu(1, o_change) = mRm.GetString("S00672")
        aryMenu(2, o_change) = "../sys/sysRolesSet.aspx"
        o_change = o_change + 1
        aryMenu(0, o_change) = mRm.GetString("S00488")
        aryMenu(1, o_change) = mRm.GetString("S00686")
        aryMenu(2, o_change) = "../sys/sysUsersSet.aspx"
        o_change = o_change + 1
        aryMenu(0, o_change) = mRm.GetString("S00488")
        aryMenu(1, o_change) = mRm.GetString("S00701")
        aryMenu(2, o_change) = "../sys/sysTmpSet.aspx"

        o_change = o_change + 1
        aryMenu(0, o_change) = mRm.GetString("S00512")
        aryMenu(1, o_change) = mRm.GetString("S00489")
        aryMenu(2, o_change) = "../sys/DefinedUrlList.aspx"

        o_change = o_change + 1
        aryMenu(0, o_change) = mRm.GetString("S00512")
        aryMenu(1, o_change) = mRm.GetString("S00508")
        aryMenu(2, o_change) = "../sa/styledesign.aspx"

        Dim thisMenu As New Menu
        thisMenu.ShowTree(Me, aryMenu, 0)
        thisMenu = Nothing
    End Sub

End Class
