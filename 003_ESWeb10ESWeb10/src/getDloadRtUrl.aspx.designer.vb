Partial Public Class getDloadRtUrl
End Class
