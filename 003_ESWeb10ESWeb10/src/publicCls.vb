Imports System.Web.UI.HtmlControls

''' <summary>
''' Page helpers of the sign-in and navigation pages.
''' </summary>
Partial Public Class publicCls
    ''' <summary>After sign-in, sends the browser back to the page named by ReturnUrl, when the request names one.</summary>
    Public Shared Sub ReturnStr(ByRef thisConn As connInfo, ByVal page As Page)
        Dim sUrl As String = page.Request.QueryString("ReturnUrl")
        If String.IsNullOrEmpty(sUrl) Then Return
        errWindow.innerScript(page, "window.top.location.href='" & HttpUtility.JavaScriptStringEncode(sUrl) & "';", , "ReturnStr")
    End Sub

    ''' <summary>The address without its query string or fragment: "http://a/b.aspx?x=1" gives "http://a/b.aspx".</summary>
    Public Shared Function GetURLBeforeSpecialChar(ByVal url As String) As String
        Dim i As Integer = url.IndexOfAny(New Char() {"?"c, "#"c})
        Return If(i >= 0, url.Substring(0, i), url)
    End Function

    ''' <summary>The client's address; when the server has none, the host name.</summary>
    Public Shared Function GetIp(ByVal address As String, ByVal hostName As String) As String
        Return If(String.IsNullOrEmpty(address), hostName, address)
    End Function

    ''' <summary>Hides a table row in the browser; its fields are still posted.</summary>
    Public Shared Sub HideTr(ByVal tr As HtmlTableRow)
        tr.Style("display") = "none"
    End Sub

    ''' <summary>The product title and the installed version, for the sign-in page.</summary>
    Public Shared Function ShowVersionInfo(ByRef thisConn As connInfo, ByVal rm As System.Resources.ResourceManager, ByVal title As String) As String
        Return title & vbCrLf & "Version：" & EsWebCore.GetReg("version")
    End Function

    ''' <summary>
    ''' The common work-item filter that the user set (Session "DoWiCond": "start,end" dates), or "all"
    ''' for none. It also reads the user's options once into uo.
    ''' </summary>
    Public Shared Function getComFilter(ByRef thisConn As connInfo, ByVal page As Page, Optional ByRef uoGot As Boolean = False, Optional ByRef uo As ESSa10.CESType_UserOption = Nothing) As String
        If Not uoGot Then
            Dim user As New ESSa10.ESUser
            user.conn(thisConn.m_state)
            uo = user.GetOption(thisConn.m_state.userId)
            uoGot = True
        End If
        Dim sCond As String = CStr(page.Session("DoWiCond"))
        Return If(String.IsNullOrEmpty(sCond), "all", sCond)
    End Function
End Class
