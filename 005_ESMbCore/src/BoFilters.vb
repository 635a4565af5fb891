''' <summary>The filters of a lookup, each a filterType and its value v, in the order added.</summary>
Public Class BoFilters(Of T)
    Inherits Bos(Of BoFilter(Of T))

    Public Overloads Sub Add(ByVal filterType As T, ByVal v As Object)
        MyBase.Add(New BoFilter(Of T) With {.filterType = filterType, .v = v})
    End Sub
End Class

Public Class BoFilter(Of T)
    Public filterType As T
    Public v As Object
End Class
