Partial Public Class PubWeb
    ''' <summary>What a book's bytes in the session hold (BookData.TpXml: the template).</summary>
    Public Enum esSec_op
        Tpxml = 0
    End Enum

    ''' <summary>The text of a book's bytes kept in the session (the pages keep them as UTF-8).</summary>
    Public Shared Function Decrypt(ByVal data() As Byte, ByVal op As esSec_op) As String
        Return Text.Encoding.UTF8.GetString(data)
    End Function

    ''' <summary>An application configuration file as XML, or Nothing when it is missing.</summary>
    Public Shared Function GetAppConfigXml(ByVal path As String) As Xml.XmlDocument
        If Not IO.File.Exists(path) Then Return Nothing
        Dim d As New Xml.XmlDocument
        d.Load(path)
        Return d
    End Function
End Class
