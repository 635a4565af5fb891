Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls


''' <summary>
''' The page is refreshed on a timer and asks the message component how many messages have arrived
''' since the session's last check. It then pops those messages up in the browser through a client
''' script.
''' </summary>
Public Class Appfunc_currentMsg
    Inherits ESBasePage
    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected Sub Page_Load1(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Without a connection in the session, the response is ended and nothing is written.
        If Session("conn") Is Nothing Then
            Response.End()
            Exit Sub
        End If

        ' This runs on the first load only. Setting lastTime to now makes the first query wait a
        ' full interval. The interval comes from setting searchMsgTime (default 10) and is clamped
        ' to 10–900 seconds, so a setting of 5 becomes 10.
        If Not IsPostBack Then
            If Session("lastTime") Is Nothing Then
                Session("lastTime") = Now
            End If
            ViewState("SearchMsgTime") = WebPubFunc.GetSettings("searchMsgTime", 10)
            If ViewState("SearchMsgTime") < 10 Then
                ViewState("SearchMsgTime") = 10
            ElseIf ViewState("SearchMsgTime") > 900 Then
                ViewState("SearchMsgTime") = 900
            End If
        End If
        ' The page comes back on its own once the time is past (DateDiff below must exceed it).
        Response.AddHeader("Refresh", ViewState("SearchMsgTime") + 1)

        ' Once the interval has passed, getMsgNum runs and lastTime moves to now, even if
        ' getMsgNum hit an error. Each span of time is therefore queried once.
        If DateDiff(DateInterval.Second, CDate(Session("lastTime")), Now) > ViewState("SearchMsgTime") Then
            getMsgNum()
            Session("lastTime") = Now
        End If
    End Sub

    ''' <summary>
    ''' The component is connected with the session's state and asked for the count and the text of
    ''' messages since lastTime. On an error, the error is reported, the component is released and
    ''' no popup is shown.
    ''' </summary>
    Private Sub getMsgNum()
        Dim msgNum As Integer = 0
        Dim DownMsg As ESCore.ESM = New ESCore.ESMClass
        Dim msgText As String = ""
        DownMsg.connect(thisConn.m_state, "", 1)
        msgNum = DownMsg.GetCurrentMsgNum(thisConn.m_state.userId, CDate(Session("lastTime")), msgText)
        If DownMsg.errNumber <> 0 Then
            errWindow.errDebug(Me, DownMsg.errNumber, DownMsg.errDescription, True)
            PubWeb.ReleaseComObject(DownMsg)
            Exit Sub
        End If
        PubWeb.ReleaseComObject(DownMsg)
        '消息内容
        msgText = System.Web.HttpUtility.HtmlEncode(msgText).Replace("\", "\\").Replace(vbCrLf, "<br>").Replace(" ", "&nbsp;")

        '有文件消息
        If msgNum > 0 Then
            ' Backslashes are doubled because the text goes inside a double-quoted script string.
            ' The count is passed with resource S00311 to PubWeb.rmFunc to build the popup title.
            Dim sScript As String = "popmsg(""" & PubWeb.rmFunc(Global.ESWeb10.Resources.res.S00311, msgNum.ToString) & """,""" & msgText & """)"
            errWindow.innerScript(Me, sScript, "JavaScript", "showMsgClientScript", False, 0)
        End If

    End Sub


End Class
