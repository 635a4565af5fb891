''' <summary>
''' Features of this installation that web.config switches on.
''' </summary>
Public Class AppSettings
    ''' <summary>True when users may sign in with a fingerprint (appSetting SupportLoginWithFp = 1).</summary>
    Public Shared Function SupportLoginWithFp() As Boolean
        Return WebPubFunc.GetSettings("SupportLoginWithFp", "0") = "1"
    End Function
End Class
