Partial Public Class leave
End Class
