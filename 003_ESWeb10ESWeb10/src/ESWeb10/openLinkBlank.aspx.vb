Imports ESWeb10.ESWeb10
Imports System.Data.SqlClient

Namespace Global.ESWeb10
Partial Public Class RequestUrl_openLinkBlank
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Only a first, non-postback request with a newUrl value can redirect. Any other request, or
    ''' one whose target is refused, gets the window-closing script at the end.
    ''' </summary>
    Protected Sub Page_PreLoad(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreLoad
        '页面第一次请求
        If Not IsPostBack Then
            Dim strNewUrl As String = Request.QueryString("newUrl")
            If Not String.IsNullOrEmpty(strNewUrl) Then
                ' openLink joins its query pairs with "|" so that the whole target travels as one
                ' newUrl value. This restores them, so "p.aspx?a=5|b=7" becomes "p.aspx?a=5&b=7".
                strNewUrl = strNewUrl.Replace("|", "&")
                Dim targetUri As Uri = Nothing
                '由 openLink 转来的是模板设定的链接地址（可在外站），直接请求只转到本站
                If Not Context.Handler Is Me Then
                    ' After Server.Transfer from openLink, Context.Handler is still the openLink
                    ' page, so a template link may lead to any host.
                    Response.Redirect(strNewUrl)
                ElseIf Uri.TryCreate(Request.Url, strNewUrl, targetUri) AndAlso String.Equals(targetUri.Authority, Request.Url.Authority, StringComparison.OrdinalIgnoreCase) Then
                    Response.Redirect(targetUri.AbsoluteUri)
                End If
            End If
        End If

        Response.Write("<script type='text/javascript' language='javascript'>window.opener=null;window.close()</script>")

    End Sub
End Class
End Namespace
