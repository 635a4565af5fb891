Partial Public Class ImportExcel
End Class
