' Returns culture-specific strings from the assembly's namespace-qualified ".res" resources, or a
' caller default; the one-argument overload uses an empty default.
#Region "Resource External"
Public Class ResourceExternal
    Private Shared m_oRm As New System.Resources.ResourceManager(GetType(ResourceExternal).Namespace & ".res", GetType(ResourceExternal).Assembly)

    Friend Shared Function loadResString(ByVal name As String) As String
        Dim res As String
        res = loadResString(name, "")
        Return res
    End Function

    Friend Shared Function loadResString(ByVal name As String, ByVal defaultText As String) As String
        If name = "" Then Return defaultText

        Dim res As String = m_oRm.GetString(name, System.Globalization.CultureInfo.CurrentCulture)
        ' GetString returns Nothing for an unknown name, and Nothing equals "" in VB, so missing
        ' and empty entries both fall back to the default.
        If res = "" Then res = defaultText

        Return res
    End Function
End Class
#End Region
