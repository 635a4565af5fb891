''' <summary>Delimited lists.</summary>
Partial Public Class PubWeb
    ''' <summary>The entries of a that are not in b, joined by sep: ("1,2,3", "2", ",") gives "1,3".</summary>
    Public Shared Function f_setMinus(ByVal a As String, ByVal b As String, ByVal sep As String) As String
        Return String.Join(sep, Split(If(a, ""), sep).Where(Function(x) x <> "" AndAlso Not f_itemExists(x, If(b, ""), sep)))
    End Function
End Class
