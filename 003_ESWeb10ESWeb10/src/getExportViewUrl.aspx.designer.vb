Partial Public Class getExportViewUrl
End Class
