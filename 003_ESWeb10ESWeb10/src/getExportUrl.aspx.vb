Imports ESWeb10.ESWeb10.inc
Partial Public Class getExportUrl
    Inherits ESBasePage

    Private mhBookDatas As Hashtable
    ''' <summary>
    ''' Sixteen random bytes become 32 lowercase hex characters with the dashes removed. The result
    ''' is the chart file's base name and, with the extension added later, the name returned to the
    ''' caller.
    ''' </summary>
    Private Shared Function NewTmpName() As String
        Dim bytes(15) As Byte
        Dim rng As System.Security.Cryptography.RandomNumberGenerator = System.Security.Cryptography.RandomNumberGenerator.Create()
        rng.GetBytes(bytes)
        Return BitConverter.ToString(bytes).Replace("-", "").ToLower()
    End Function
    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Collects the keys of the JSON reply. The missing-session branch sends isOk false with
        ' errNum -2, and the success path sends isOk, sRturl and sFileName.
        Dim outHash As New Hashtable
        If Session("conn") Is Nothing Then
            outHash.Add("isOk", False)
            outHash.Add("errNum", -2)
            outHash.Add("errMsg", mRm.GetString("S00272"))
            Dim eStr As String = "{isOk:false,errNum:-2,errMsg:'error'}"
            eStr = JsonTools.toJson(outHash, False)
            Response.AppendHeader("xh-id", mainfunc.getXHID(Request.Headers))
            Response.Write(eStr)
            Response.Flush()
            Response.End()
            ' Response.End stops the request here, so nothing below runs without a connection.
            Response.Close()
        End If
        Dim sTid As String
        sTid = Request("sTid").Trim
        Dim sPath As String
        sPath = Request("sPath").Trim
        ' If either value is empty, the page ends without writing any reply body.
        If sTid = "" Then Exit Sub
        If sPath = "" Then Exit Sub
        Dim s As String
        Dim t As ESCore.ESTmp
        ' Only the form field is read here, and a missing field becomes an empty string so the
        ' port parsing below finds no scheme.
        Dim imgUrlInBw As String = Request.Form("urlInBw")
        If String.IsNullOrEmpty(imgUrlInBw) Then
            imgUrlInBw = ""
        End If

        ' The cookie is written only when absent, empty, or decoding to a different path. Each
        ' write renews the one-year expiry.
        If Request.Cookies("ESWeb1") Is Nothing OrElse Request.Cookies("ESWeb1")("userPath") Is Nothing OrElse Request.Cookies("ESWeb1")("userPath") = "" Then
            Response.Cookies("ESWeb1")("userPath") = Server.UrlEncode(sPath)
            Response.Cookies("ESWeb1").Expires = Date.Now.AddYears(1)
        Else

            If Not Server.UrlDecode(Request.Cookies("ESWeb1")("userPath")).Equals(sPath) Then
                Response.Cookies("ESWeb1")("userPath") = Server.UrlEncode(sPath)
                Response.Cookies("ESWeb1").Expires = Date.Now.AddYears(1)
            End If
        End If
        Dim httpRoot As String
        Dim fileName As String
        Dim Tmp As String
        Dim pos As Integer
        Dim strFileExt As String = String.Empty
        Dim strDir As String
        Tmp = NewTmpName()
        ' The full path has no extension yet; the extension comes back through strFileExt from
        ' GetTmpFile.
        strDir = Server.MapPath("../chart") & "\"
        strDir = strDir & Tmp
        httpRoot = ""
        fileName = ""
        pos = imgUrlInBw.IndexOf("://")
        If pos < 0 Then pos = imgUrlInBw.IndexOf(":\\")
        If pos > 0 Then
            ' Both ":\\".Length and "://".Length are 3, so either separator is skipped correctly.
            imgUrlInBw = imgUrlInBw.Substring(pos + ":\\".Length) 'host:port/dir/page.aspx
            pos = imgUrlInBw.IndexOf("/")
            If pos < 0 Then pos = imgUrlInBw.IndexOf("\")
            If pos > 0 Then
                imgUrlInBw = imgUrlInBw.Substring(0, pos) 'host:port
                ' The colon must come after at least two host characters. A non-numeric part is
                ' dropped.
                If imgUrlInBw.IndexOf(":") > 1 Then
                    fileName = imgUrlInBw.Split(":"c)(1) '取冒号后面的端口号
                    If Not IsNumeric(fileName) Then
                        fileName = ""
                    End If
                End If
            End If
        End If
        ' With no port in urlInBw, the server's own port is used.
        If String.IsNullOrEmpty(fileName) Then
            fileName = Request.ServerVariables("SERVER_PORT")
        End If
        ' Port 80 is left out of the URL. The scheme follows the one the request used.
        Dim httpScheme As String = If(Request.IsSecureConnection, "HTTPS://", "HTTP://")
        If fileName = "80" Then     'port不是80, 有可能是SLB
            httpRoot = httpScheme + Request.ServerVariables("SERVER_NAME") + Request.ServerVariables("URL")
        Else
            httpRoot = httpScheme + Request.ServerVariables("SERVER_NAME") + ":" + fileName + Request.ServerVariables("URL")
        End If

        t = New ESCore.ESTmp
        t.conn(thisConn.m_state, "")
        ' Fetches the file for sTid into strDir. On failure the error number passed to errWindow
        ' has 2147221504 added, because subtracting a negative adds, and no reply JSON is written.
        If t.GetTmpFile(sTid, strDir, "", Nothing, Nothing, strFileExt, Not 0, 1) = False Then
            errWindow.errDebug(Me, t.errNumber - -2147221504, t.errDescription, True)
            t = Nothing
            Exit Sub
        End If
        t = Nothing

        ' The extension reported by GetTmpFile is appended, so the name matches the file on disk.
        Tmp = Tmp & "." & strFileExt
        s = httpRoot.ToLower.Replace("requesturl/getexporturl.aspx", "chart/" & Tmp.ToLower)
        outHash.Add("isOk", True)
        outHash.Add("sRturl", s)
        outHash.Add("sFileName", Tmp)
        Dim eStr1 As String = "{isOk:false,errNum:-2,errMsg:'error'}"
        eStr1 = JsonTools.toJson(outHash, False)
        Response.AppendHeader("xh-id", mainfunc.getXHID(Request.Headers))
        Response.Write(eStr1)
        Response.Flush()
        ' Ends the request after the JSON is flushed, as in the missing-session branch.
        Response.End()
        Response.Close()
    End Sub
End Class
