Imports ESCommon

Partial Public Class FileUpload
    ''' <summary>
    ''' The attachments, addresses and pictures of book kk (local tables case_link, case_pic), as a list of links to them;
    ''' with canDelete, each with a link that deletes it (what this page's DeleteFile, DeleteImage and DeleteLink are posted).
    ''' </summary>
    Friend Shared Function ListHtml(ByVal dba As IDBAccessor, ByVal kk As String, ByVal canDelete As Boolean) As String
        Dim cols(0) As CESType_dbCol
        Call New DBPubClass().SetDbCol(cols(0), kk, "kk", CESEnum_DataType.ESDT_String, False, "=", False, False)
        Dim rs As IRecordset = dba.ExecQuery("select 'File' as op, no, type, path, display as label, rtfId, sh, r, c from case_link where kk=@kk union all select 'Image', no, type, path, name, rtfId, sh, r, c from case_pic where kk=@kk", cols)
        Dim sb As New System.Text.StringBuilder
        While Not rs.EOF
            Dim isUrl As Boolean = CStr(rs.Fields("type", "")) = "@URL", name As String = IO.Path.GetFileName(CStr(rs.Fields("path", "")))
            sb.AppendFormat("<li><a href=""{0}"">{1}</a>", HttpUtility.HtmlAttributeEncode(If(isUrl, CStr(rs.Fields("label", "")), "../chart/" & name)), HttpUtility.HtmlEncode(CStr(rs.Fields("label", ""))))
            If canDelete Then sb.AppendFormat(" <a class=""del"" href=""#"" data-op=""Delete{0}"" data-f=""{1}"" data-x=""{2}|{3}-{4}-{5}"" data-fid=""{6}"" onclick=""return esDelFile(this)"">删除</a>",
                If(isUrl, "Link", rs.Fields("op", "")), HttpUtility.HtmlAttributeEncode(name), HttpUtility.HtmlAttributeEncode(CStr(rs.Fields("no", ""))), CInt(rs.Fields("sh", 1)) - 1, rs.Fields("r", 0), rs.Fields("c", 0), HttpUtility.HtmlAttributeEncode(CStr(rs.Fields("rtfId", ""))))
            sb.Append("</li>")
            rs.moveNext()
        End While
        Return "<ul class=""files"" id=""files"">" & sb.ToString & "</ul>"
    End Function
End Class
