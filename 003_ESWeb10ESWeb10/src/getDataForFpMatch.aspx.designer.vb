Partial Public Class getDataForFpMatch
End Class
