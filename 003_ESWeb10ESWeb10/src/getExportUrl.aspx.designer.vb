Partial Public Class getExportUrl
End Class
