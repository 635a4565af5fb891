Imports System.Drawing
Imports System.Web.UI.WebControls

''' <summary>The grid helpers of the list pages: the user's grid style and the row colours.</summary>
Partial Public Class publicCls
    ''' <summary>Applies the grid style: the header's colours, font and height, and the rows' font.</summary>
    Public Shared Sub DataStyleSet(ByVal g As DataGrid, ByVal s As inc.styleInfo)
        With g.HeaderStyle
            If Not String.IsNullOrEmpty(s.thBgColor) Then .BackColor = Color.FromName(s.thBgColor)
            If Not String.IsNullOrEmpty(s.thbgFontColor) Then .ForeColor = Color.FromName(s.thbgFontColor)
            If Not String.IsNullOrEmpty(s.thbgFontName) Then .Font.Name = s.thbgFontName
            If s.thbgFontSize > 0 Then .Font.Size = FontUnit.Point(s.thbgFontSize)
            If s.theight > 0 Then .Height = Unit.Pixel(s.theight)
            .Font.Bold = s.setBold = 1
        End With
        With g.ItemStyle
            If Not String.IsNullOrEmpty(s.HbgFontColor) Then .ForeColor = Color.FromName(s.HbgFontColor)
            If Not String.IsNullOrEmpty(s.HbgFontName) Then .Font.Name = s.HbgFontName
            If s.HbgFontSize > 0 Then .Font.Size = FontUnit.Point(s.HbgFontSize)
            If s.Htheight > 0 Then .Height = Unit.Pixel(s.Htheight)
        End With
    End Sub

    ''' <summary>A row takes overColor under the mouse and outColor after, unless it is the selected row (selColor).</summary>
    Public Shared Sub SetGridBgColorOnMouseover(ByVal item As DataGridItem, ByVal selColor As String, ByVal overColor As String, ByVal outColor As String)
        item.Attributes("onmouseover") = "if(this.style.backgroundColor!='" & selColor & "')this.style.backgroundColor='" & overColor & "'"
        item.Attributes("onmouseout") = "if(this.style.backgroundColor!='" & selColor & "')this.style.backgroundColor='" & outColor & "'"
    End Sub
End Class
