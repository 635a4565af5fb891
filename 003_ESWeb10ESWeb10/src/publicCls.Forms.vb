Partial Public Class publicCls
    ''' <summary>Calls method of the web service at url with params, as an HTTP GET query or (any other protocol) a form POST; returns its answer.</summary>
    Public Shared Function InvokeWebServices(ByVal url As String, ByVal method As String, ByVal protocol As String, ByVal params As Hashtable) As String
        Using c As New Net.WebClient With {.Encoding = Text.Encoding.UTF8}
            Dim q As New Specialized.NameValueCollection
            For Each k As Object In params.Keys
                q.Add(CStr(k), CStr(params(k)))
            Next
            Dim target As String = url.TrimEnd("/"c) & "/" & method
            If String.Equals(protocol, "get", StringComparison.OrdinalIgnoreCase) Then
                c.QueryString = q
                Return c.DownloadString(target)
            End If
            Return Text.Encoding.UTF8.GetString(c.UploadValues(target, q))
        End Using
    End Function
End Class
