Imports ESWeb10.ESWeb10
Imports System.Data.SqlClient

Namespace Global.ESWeb10
Partial Public Class RequestUrl_openLinkBlank
    Inherits System.Web.UI.Page

    Protected Sub Page_PreLoad(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreLoad
        '页面第一次请求
        If Not IsPostBack Then
            Dim strNewUrl As String = Request.QueryString("newUrl")
            If Not String.IsNullOrEmpty(strNewUrl) Then
                strNewUrl = strNewUrl.Replace("|", "&")
                Response.Redirect(strNewUrl)
            End If
        End If

        Response.Write("<script type='text/javascript' language='javascript'>window.opener=null;window.close()</script>")

    End Sub
End Class
End Namespace
