' On first load, this page finds a server name and renders a list of notices. The name comes from
' the "Server" setting or, if that is empty, from a registry value. It opens a connection to that
' server and uses it to fetch every notice through a COM list object. It then builds an HTML table
' of the notices into a label. The COM list is released on each exit path, and one panel is hidden
' while another is shown.
Imports Microsoft.Win32

Partial Class Appfunc_noticeList
    Inherits ESBasePage

    Protected Sub Page_Load1(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Page.DataBind()
        If Not IsPostBack Then
            Dim sSvr As String = CStr(WebPubFunc.GetSettings("Server", ""))
            ' The registry is read only when the setting is empty.
            If sSvr = "" Then
                Try
                    Dim AppKey As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Cynoren\Excel Server", False)
                    If Not AppKey Is Nothing Then
                        sSvr = CStr(AppKey.GetValue("DBServer"))
                        AppKey.Close()
                    End If
                    AppKey = Nothing
                Catch ex As Exception
                    ' After an error, sSvr stays empty, so the check below ends the load.
                    errWindow.errDebug(Me, -121, ex.Message, True)
                End Try
            End If

            If sSvr = String.Empty Then Exit Sub
            initNoticeList(sSvr)
        End If
    End Sub

    Private Sub initNoticeList(ByVal sSvr As String)

        Dim noticeList As ESCore.ESNoticeList = New ESCore.ESNoticeListClass
        Dim notice As ESCore.ESNotice
        Dim Id, rcId, db, cretime, strTitle As String
        Dim sb As New Text.StringBuilder
        Dim I, iCount As Integer
        Dim thisConn As connInfo = Nothing
        ' The port defaults to "7777" when the setting is absent.
        ESVbPub.GetThisConn(thisConn, sSvr, WebPubFunc.GetSettings("Port", "7777"), "")
        noticeList.conn(thisConn.m_state)
        If Not noticeList.GetAll(1, -1, "") Then ReleaseComObject(noticeList) : Exit Sub
        iCount = noticeList.Count
        If iCount = 0 Then ReleaseComObject(noticeList) : Exit Sub

        sb.Append("<table>")
        ' The list items are 1-based, so the loop runs from 1 to Count.
        For I = 1 To iCount
            notice = noticeList.Item(I)
            Id = notice.Id
            rcId = notice.RcId
            db = notice.DB
            ' Cut to 50 characters before encoding, so entities like &amp; are never split.
            strTitle = Server.HtmlEncode(Left(notice.Title, 50))
            cretime = notice.CreTime.Date
            ' An empty title becomes a non-breaking space so the link still has content.
            If strTitle.Length = 0 Then strTitle = "&nbsp;"
            ' Each query value is URL-encoded and then HTML-encoded so it is valid inside the
            ' quoted href.
            sb.Append(String.Format("<tr><td  height='10' class='topiccontent'><h4>({4})&nbsp;·<a href='../Appfunc/notice1.aspx?id={0}&rcid={1}&DB={2}' target=_blank>{3}</a></h4></td>", Server.HtmlEncode(Server.UrlEncode(Id)), Server.HtmlEncode(Server.UrlEncode(rcId)), Server.HtmlEncode(Server.UrlEncode(db)), strTitle, Server.HtmlEncode(cretime)))
        Next
        ReleaseComObject(noticeList)
        pnlNoticeList.Visible = False
        sb.Append("</table>")
        lblNotice.Text = sb.ToString
        pList.Visible = True
    End Sub
End Class
