' Deletes one file from the chart folder, named by the request value sfN, and replies with isOk
' and bOk set to True. A missing session connection is answered with errNum -2, and a blank name
' ends the request with an empty body.
Imports System
Imports ESWeb10.ESWeb10.inc
Imports System.Collections

Imports System.Xml.XPath
Imports System.IO
Imports ESCommon

Public Class delFile
    Inherits ESBasePage

    Private mhBookDatas As Hashtable

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim oResult As New Hashtable
        Dim sRet As String = "{isOk:false,errNum:-2,errMsg:'error'}"
        If Me.Session("conn") Is Nothing Then

            oResult.Add("isOk", False)
            oResult.Add("errNum", -2)
            oResult.Add("errMsg", mRm.GetString("S00272"))
            sRet = JsonTools.toJson(oResult)
            Response.AppendHeader("xh-id", getXHID(Request.Headers))
            Response.Write(sRet)
            Response.Flush()
            Response.End()
            Response.Close()
        End If
        If Request("sfN").Trim() = "" Then
            Return
        End If
        Dim oPath = Request("sfN").Trim()
        ' Only the text after the last \ or / is kept, so "a/b/x.png" becomes "x.png" and is
        ' looked up directly inside the chart folder.
        oPath = oPath.Substring(oPath.LastIndexOfAny(New Char() {"\"c, "/"c}) + 1)
        Dim path As String = IO.Path.Combine(Server.MapPath("../chart"), oPath)
        ' A file that does not exist still gets a success reply.
        If IO.File.Exists(path) Then IO.File.Delete(path)
        oResult.Add("isOk", True)
        oResult.Add("bOk", True)
        sRet = JsonTools.toJson(oResult)
        Response.AppendHeader("xh-id", getXHID(Request.Headers))
        Response.Write(sRet)
        Response.Flush()
        Response.End()
        Response.Close()
    End Sub

End Class
