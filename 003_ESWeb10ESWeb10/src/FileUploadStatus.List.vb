Imports ESCommon

Partial Public Class FileUpload
    ''' <summary>The attachments, addresses and pictures of book kk (local tables case_link, case_pic), as a list of links to them.</summary>
    Friend Shared Function ListHtml(ByVal dba As IDBAccessor, ByVal kk As String) As String
        Dim cols(0) As CESType_dbCol
        Call New DBPubClass().SetDbCol(cols(0), kk, "kk", CESEnum_DataType.ESDT_String, False, "=", False, False)
        Dim rs As IRecordset = dba.ExecQuery("select type, path, display as label from case_link where kk=@kk union all select type, path, name from case_pic where kk=@kk", cols)
        Dim sb As New System.Text.StringBuilder
        While Not rs.EOF
            Dim url As String = If(CStr(rs.Fields("type", "")) = "@URL", CStr(rs.Fields("label", "")), "../chart/" & IO.Path.GetFileName(CStr(rs.Fields("path", ""))))
            sb.AppendFormat("<li><a href=""{0}"">{1}</a></li>", HttpUtility.HtmlAttributeEncode(url), HttpUtility.HtmlEncode(CStr(rs.Fields("label", ""))))
            rs.moveNext()
        End While
        Return If(sb.Length = 0, "", "<ul class=""files"">" & sb.ToString & "</ul>")
    End Function
End Class
