''' <summary>The JSON answer of the pages that a script calls.</summary>
Partial Public Class PubWeb
    ''' <summary>Answers {isOk:false,errNum,errMsg} (with the request's xh-id) and ends the response.</summary>
    Public Shared Sub ResponseErr(ByVal page As Page, ByVal errNum As Integer, ByVal msg As String)
        Dim h As New Hashtable
        h("isOk") = False
        h("errNum") = errNum
        h("errMsg") = If(msg, "")
        If page.Request.Headers("xh-id") IsNot Nothing Then page.Response.AppendHeader("xh-id", inc.mainfunc.getXHID(page.Request.Headers))
        page.Response.Write(JsonTools.toJson(h, False))
        page.Response.End()
    End Sub
End Class
