''' <summary>The rules of an open workbook, as the form's pages apply them.</summary>
Partial Public Class Rules
    ''' <summary>
    ''' The value that a standard's parameter takes in the open workbook: a cell address (A1 style) names a cell of the
    ''' first sheet, whose value it takes (r, c: the cell being filled, for parameters relative to it); anything else is
    ''' the value itself.
    ''' </summary>
    Public Shared Function getTreeParams(ByVal param As String, ByVal arrV As ArrayList, ByVal r As Integer, ByVal c As Integer) As String
        Dim col As Integer, row As Integer
        If param Is Nothing Then Return ""
        If Not Text.RegularExpressions.Regex.IsMatch(param, "^\$?[A-Za-z]{1,3}\$?\d+$") Then Return param
        PubWeb.CellInterpreter(param.Replace("$", ""), col, row)
        If arrV Is Nothing OrElse arrV.Count = 0 Then Return ""
        Dim rows As ArrayList = arrV(0)
        If row >= rows.Count OrElse col >= CType(rows(row), ArrayList).Count Then Return ""
        Return CStr(PubWeb.getProp(CType(rows(row), ArrayList)(col), "v", ""))
    End Function
End Class
