Option Strict Off
Option Explicit On
Imports System.Web.UI

''' <summary>
''' Builds the personal menu tree for the signed-in user: change password, agent settings and
''' automatic tasks.
''' </summary>
Public Class main_left_me
    Inherits ESWeb10.ESBasePage

#Region "Web Form Designer Generated Code "

    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm

#End Region

    Dim KeyNameStyle As inc.esKeyNameForGet
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '在此处放置初始化页的用户代码

        '-- Put user code to initialize the page here
        If IsPostBack = False Then
            If Not (mRm Is Nothing) Then
                Me.Page.DataBind()
            End If
        End If
        ' workByReplacer is read late-bound from the session object. Sessions working by replacer,
        ' or without a connection, get no menu.
        If IsNothing(Session("conn")) OrElse Session("conn").workByReplacer Then
            Exit Sub
        End If
        Session("target") = "main"

        Dim thisUser As ESSa10.ESUser = New ESSa10.ESUserClass
        thisUser.conn(thisConn.m_state)
        ' Loads the current user, whose noAgent and pwdNoChange flags decide which optional
        ' entries appear.
        Call thisUser.GetOne(1, thisConn.m_state.userId, Nothing, False, False, False, False)

        Dim count As Integer = 0
        Dim b_chgPwd As Boolean
        If Not thisUser.noAgent Then
            count = count + 1
        End If
        ' A password entry appears only when the login is not acting as an agent, uType is 0, and
        ' pwdNoChange is False.
        b_chgPwd = (Not thisConn.m_login.workAsAgent) And ((thisConn.m_login.uType = 0) And Not thisUser.pwdNoChange)
        If b_chgPwd Then
            count = count + 1
        End If
        If count = -1 Then Exit Sub

        ' The column bound equals count, which leaves one column for the fixed auto-tasks entry.
        ' With both optional entries, count is 2, so columns 0..2 hold change password, agent
        ' settings and auto tasks. Rows 0, 1 and 2 hold group label, item label and URL.
        Dim aryMenu(3, count) As String
        Dim o_change As Integer = -1
        If b_chgPwd Then
            o_change = o_change + 1
            aryMenu(0, o_change) = mRm.GetString("S00012")
            aryMenu(1, o_change) = mRm.GetString("S00044")
            aryMenu(2, o_change) = "../sa/chgpwd.aspx"
        End If

        If Not thisUser.noAgent Then
            o_change = o_change + 1
            aryMenu(0, o_change) = mRm.GetString("S00012")
            aryMenu(1, o_change) = mRm.GetString("S00576")
            aryMenu(2, o_change) = "../Sa/AgentSet.aspx"
        End If
        o_change = o_change + 1
        aryMenu(0, o_change) = mRm.GetString("S00012")
        aryMenu(1, o_change) = mRm.GetString("S00813")
        aryMenu(2, o_change) = "../Sa/frmAutoTasks.aspx"

        Dim thisMenu As New Menu
        thisMenu.ShowTree(Me, aryMenu, 0)
        thisMenu = Nothing

    End Sub

End Class
