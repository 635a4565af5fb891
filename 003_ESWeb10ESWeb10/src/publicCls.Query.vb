Imports System.Web.UI.WebControls

Partial Public Class publicCls
    ''' <summary>
    ''' Fills ddl from items, comma-separated entries "value" or "value:text" (the text shown), and selects the entry
    ''' whose value is def.
    ''' </summary>
    Public Shared Sub CreateDropListBydef(ByVal ddl As DropDownList, ByVal items As String, ByVal def As String)
        ddl.Items.Clear()
        For Each item As String In items.Split(","c)
            Dim p As Integer = item.IndexOf(":"c)
            Dim li As New ListItem(If(p < 0, item, item.Substring(p + 1)), If(p < 0, item, item.Substring(0, p)))
            li.Selected = li.Value = def
            ddl.Items.Add(li)
        Next
    End Sub
End Class
