Imports System.Web.UI.WebControls

''' <summary>Grid and tree helpers of the list and administration pages.</summary>
Partial Public Class publicCls
    ''' <summary>Gives the grid's header the colours and font of the user's grid style; unset values leave the grid's own.</summary>
    Public Shared Sub DataStyleSet(ByVal grid As DataGrid, ByVal style As styleInfo)
        If Not String.IsNullOrEmpty(style.thBgColor) Then grid.HeaderStyle.BackColor = Drawing.ColorTranslator.FromHtml(style.thBgColor)
        If Not String.IsNullOrEmpty(style.thbgFontColor) Then grid.HeaderStyle.ForeColor = Drawing.ColorTranslator.FromHtml(style.thbgFontColor)
        If Not String.IsNullOrEmpty(style.thbgFontName) Then grid.HeaderStyle.Font.Name = style.thbgFontName
        If style.thbgFontSize > 0 Then grid.HeaderStyle.Font.Size = FontUnit.Point(style.thbgFontSize)
        grid.HeaderStyle.Font.Bold = style.setBold <> 0
        If Not String.IsNullOrEmpty(style.HbgColor) Then grid.ItemStyle.BackColor = Drawing.ColorTranslator.FromHtml(style.HbgColor)
        If Not String.IsNullOrEmpty(style.HbgFontColor) Then grid.ItemStyle.ForeColor = Drawing.ColorTranslator.FromHtml(style.HbgFontColor)
    End Sub

    ''' <summary>Marks the header of the column that sortExp ("col" or "col DESC") sorts by with an arrow.</summary>
    Public Shared Sub setGridHeaderText(ByVal grid As DataGrid, ByVal sortExp As String)
        If String.IsNullOrEmpty(sortExp) Then Return
        Dim parts As String() = sortExp.Trim.Split(" "c)
        Dim mark As String = If(parts.Length > 1 AndAlso parts(1).ToUpper = "DESC", " ▼", " ▲")
        If grid.Controls.Count = 0 Then Return
        For Each row As Control In grid.Controls(0).Controls
            Dim item As DataGridItem = TryCast(row, DataGridItem)
            If item Is Nothing OrElse item.ItemType <> ListItemType.Header Then Continue For
            For Each cell As TableCell In item.Cells
                For Each c As Control In cell.Controls
                    Dim lb As LinkButton = TryCast(c, LinkButton)
                    If lb IsNot Nothing AndAlso lb.CommandArgument = parts(0) Then lb.Text &= mark
                Next
            Next
        Next
    End Sub

    ''' <summary>A row takes overColor under the mouse and outColor after, unless it is the selected row (selColor).</summary>
    Public Shared Sub SetGridBgColorOnMouseover(ByVal item As DataGridItem, ByVal selColor As String, ByVal overColor As String, ByVal outColor As String)
        item.Attributes("onmouseover") = "if(this.style.backgroundColor!='" & selColor & "')this.style.backgroundColor='" & overColor & "'"
        item.Attributes("onmouseout") = "if(this.style.backgroundColor!='" & selColor & "')this.style.backgroundColor='" & outColor & "'"
    End Sub

    ''' <summary>Expands every node above node, so that it shows.</summary>
    Public Shared Sub ExpandNodeParantAll(ByVal node As TreeNode)
        Dim p As TreeNode = node.Parent
        While p IsNot Nothing
            p.Expanded = True
            p = p.Parent
        End While
    End Sub
End Class
