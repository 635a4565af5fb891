Imports System.Web
Imports System.Web.UI
Imports System.Configuration

''' <summary>
''' Shared helpers that read app settings, query-string values and keyed cookie values, and write
''' keyed cookie values.
''' </summary>
Public Class WebPubFunc
    ''' <summary>
    ''' A configured value comes back as its String, not in the default's type. With neither a
    ''' setting nor a default, an empty string is returned.
    ''' </summary>
    Public Shared Function GetSettings(name As String, Optional defaultV As Object = Nothing) As Object
        If ConfigurationManager.AppSettings(name) IsNot Nothing Then
            Return ConfigurationManager.AppSettings(name)
        ElseIf defaultV IsNot Nothing Then
            Return defaultV
        End If
        Return ""
    End Function
    ''' <summary>
    ''' A missing value and an empty one both give defaultV, which is Nothing when not passed.
    ''' </summary>
    Public Shared Function GetRequest(request As HttpRequest, name As String, Optional defaultV As Object = Nothing) As Object
        Dim rtnV As String = request.QueryString(name)
        If String.IsNullOrEmpty(rtnV) Then
            Return defaultV
        Else
            Return rtnV
        End If
    End Function
    ''' <summary>
    ''' Nothing is written if the request cookie already holds this value. Otherwise the other keys
    ''' from the request cookie are copied into the response cookie, unless already set there, so
    ''' that writing one key does not drop its siblings. The key is then set and the whole cookie
    ''' expires in one year.
    ''' </summary>
    Public Shared Sub SaveCookie(request As System.Web.HttpRequest, response As System.Web.HttpResponse, name As String, key As String, val As String)
        If request.Cookies(name) IsNot Nothing Then
            If Not String.IsNullOrEmpty(request.Cookies(name)(key)) Then
                If request.Cookies(name)(key).Equals(val) Then Return
            End If
        End If
        Dim oldValues As New System.Collections.Specialized.NameValueCollection()
        If request.Cookies(name) IsNot Nothing Then oldValues.Add(request.Cookies(name).Values)
        For Each k As String In oldValues.AllKeys
            If k IsNot Nothing AndAlso response.Cookies(name)(k) Is Nothing Then response.Cookies(name)(k) = oldValues(k)
        Next
        response.Cookies(name)(key) = val
        response.Cookies(name).Expires = DateTime.Now.AddYears(1)
    End Sub
    ''' <summary>
    ''' A stored empty value counts as missing and gives defaultV.
    ''' </summary>
    Public Shared Function GetCookie(request As System.Web.HttpRequest, name As String, key As String, Optional defaultV As String = "") As String
        Dim rtnV As String = defaultV
        If request.Cookies(name) IsNot Nothing Then
            If Not String.IsNullOrEmpty(request.Cookies(name)(key)) Then
                rtnV = request.Cookies(name)(key)
            End If
        End If

        Return rtnV
    End Function
End Class
