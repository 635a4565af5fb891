''' <summary>
''' The menus of the left frame: items grouped under their captions, each a link into the "main"
''' frame.
''' </summary>
Public Class Menu
    ''' <summary>
    ''' items(0, i) is the group caption, items(1, i) the item text, items(2, i) its address;
    ''' entries from iFirst on are shown, empty ones skipped.
    ''' </summary>
    Public Sub ShowTree(ByVal page As Page, ByVal items As String(,), ByVal iFirst As Integer)
        Dim sb As New Text.StringBuilder("<div class='menu'>")
        Dim sGroup As String = Nothing
        For i As Integer = iFirst To items.GetUpperBound(1)
            If String.IsNullOrEmpty(items(1, i)) Then Continue For
            If items(0, i) <> sGroup Then
                If sGroup IsNot Nothing Then sb.Append("</ul>")
                sGroup = items(0, i)
                sb.Append("<h4>" & HttpUtility.HtmlEncode(sGroup) & "</h4><ul>")
            End If
            sb.Append("<li><a href='" & HttpUtility.HtmlAttributeEncode(items(2, i)) & "' target='main'>" & HttpUtility.HtmlEncode(items(1, i)) & "</a></li>")
        Next
        If sGroup IsNot Nothing Then sb.Append("</ul>")
        sb.Append("</div>")
        page.Form.Controls.Add(New LiteralControl(sb.ToString))
    End Sub
End Class
