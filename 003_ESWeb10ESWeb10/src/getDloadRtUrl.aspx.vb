' Copies a stored file, identified by the "sTid" request value, into the site's ../chart folder
' under a random name and replies with JSON holding its relative URL. Without a session connection
' an error reply is written and Response.End ends the request. An empty sTid ends the page with no
' body. A failed copy goes to errWindow instead of a JSON reply.
Imports ESWeb10.ESWeb10.inc
Partial Public Class getDloadRtUrl
    Inherits ESBasePage

    Private thisBookData As BookData
    Private mhBookDatas As Hashtable
    ''' <summary>
    ''' Builds a name from 16 random bytes as 32 lowercase hex characters, e.g. bytes 0A,FF,... give
    ''' "0aff...", so concurrent downloads in the shared folder do not collide.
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
        If Request("sTid").Trim = "" Then Exit Sub
        Dim s As String
        Dim t As ESCore.ESTmp
        s = Server.MapPath("../chart")
        Dim Tmp As String, rtnUrl As String, httpRoot As String = "../chart"
        Tmp = NewTmpName()
        Dim strFileExt As String = String.Empty
        ' The target path has no extension; GetTmpFile reports the stored file's extension through
        ' strFileExt, which is appended afterwards.
        Dim strDir As String = Server.MapPath("../chart") & "\"
        strDir = strDir & Tmp
        t = New ESCore.ESTmp
        t.conn(thisConn.m_state, "")
        If t.GetTmpFile(Request("sTid").Trim, strDir, "", Nothing, Nothing, strFileExt, Not 0, 1) = False Then
            ' Subtracting -2147221504 (vbObjectError) strips that offset, e.g. -2147221503 becomes
            ' 1.
            errWindow.errDebug(Me, t.errNumber - -2147221504, t.errDescription, True)
            t = Nothing
            Exit Sub
        End If
        t = Nothing

        ' The reply URL stays relative, e.g. "../chart/0aff....xlsx" when the call reports "xlsx".
        Tmp = Tmp & "." & strFileExt
        rtnUrl = httpRoot & "/" & Tmp
        s = rtnUrl
        outHash.Add("isOk", True)
        outHash.Add("sRturl", s)
        Dim eStr1 As String = "{isOk:false,errNum:-2,errMsg:'error'}"
        eStr1 = JsonTools.toJson(outHash, False)
        Response.AppendHeader("xh-id", mainfunc.getXHID(Request.Headers))
        Response.Write(eStr1)
        Response.Flush()
        Response.End()
        Response.Close()

    End Sub
End Class
