' Exports query results to a file in the site's ../chart folder and replies with JSON giving an
' absolute URL to it and its name. Page_Load records the "sPath" value and chosen file type in
' cookies, then calls ESCore.ESQry.getTxTFile with the export parameters held in session. Without
' a session connection an error reply is written and Response.End ends the request. An empty sPath
' ends the page with no body. A failed export goes to errWindow instead of a JSON reply.
Imports ESWeb10.ESWeb10.inc
Partial Public Class getExportViewUrl
    Inherits ESBasePage

    ''' <summary>
    ''' Numeric file-type codes passed straight to getTxTFile.
    ''' </summary>
    Private Enum ENUM_EXPORT_FILETYPE
        kXls = 0 '导出标准Excel
        kTxt = 1 '原始文本
        kXlsx = 2 '标准Excel2007
    End Enum
    ''' <summary>
    ''' Random 32-character lowercase hex name, so exports from different requests do not overwrite
    ''' each other in ../chart.
    ''' </summary>
    Private Shared Function NewTmpName() As String
        Dim bytes(15) As Byte
        Dim rng As System.Security.Cryptography.RandomNumberGenerator = System.Security.Cryptography.RandomNumberGenerator.Create()
        rng.GetBytes(bytes)
        Return BitConverter.ToString(bytes).Replace("-", "").ToLower()
    End Function
    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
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
            Response.Close()
        End If
        Dim sPath As String
        sPath = Request("sPath").Trim
        If sPath = "" Then Exit Sub

        WebPubFunc.SaveCookie(Request, Response, "ESWeb2", "userPathView", Server.UrlEncode(sPath))
        Dim fileType As ENUM_EXPORT_FILETYPE
        ' kXls is the default when "fileType" is absent.
        fileType = WebPubFunc.GetRequest(Request, "fileType", ENUM_EXPORT_FILETYPE.kXls)
        WebPubFunc.SaveCookie(Request, Response, "ExportFileType", "ExportFileType", fileType)
        Dim s As String
        Dim t As ESCore.ESQry
        Dim tmp As String = NewTmpName()
        Dim strDir As String = Server.MapPath("../chart") & "\"
        Dim httpRoot, filename As String
        If Request.ServerVariables("SERVER_PORT") = "80" Then     'port不是80, 有可能是SLB
            httpRoot = If(Request.IsSecureConnection, "HTTPS://", "HTTP://") + Request.ServerVariables("SERVER_NAME") + Request.ServerVariables("URL")
        Else
            httpRoot = If(Request.IsSecureConnection, "HTTPS://", "HTTP://") + Request.ServerVariables("SERVER_NAME") + ":" + Request.ServerVariables("SERVER_PORT") + Request.ServerVariables("URL")
        End If
        Dim exportAll As Boolean
        ' The query text is converted to Boolean by VB, so it must read "True" or "False".
        exportAll = Request.QueryString("exportAll").ToString
        t = New ESCore.ESQry
        t.conn(thisConn.m_state)
        If t.getTxTFile(Session("exportPara").ToString, strDir, exportAll, fileType, tmp) = False Then
            errWindow.errDebug(Me, t.errNumber - -2147221504, t.errDescription, True)
            t = Nothing
            Exit Sub
        End If
        t = Nothing
        s = httpRoot.ToLower.Replace("requesturl/getexportviewurl.aspx", "chart/" & tmp.ToLower)
        outHash.Add("isOk", True)
        outHash.Add("sRturl", s)
        ' sFileName is tmp with its original case, unlike the lowercased name in sRturl.
        outHash.Add("sFileName", tmp)
        Dim eStr1 As String = "{isOk:false,errNum:-2,errMsg:'error'}"
        eStr1 = JsonTools.toJson(outHash, False)
        Response.AppendHeader("xh-id", mainfunc.getXHID(Request.Headers))
        Response.Write(eStr1)
        Response.Flush()
        Response.End()
        Response.Close()
    End Sub
End Class
