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

    ''' <summary>The address of the cell in row r, column c (both 1-based), e.g. (3, 2) gives "B3"; the inverse of CellInterpreter.</summary>
    Public Shared Function CellCombiner(ByVal r As Integer, ByVal c As Integer) As String
        Dim col As String = ""
        Do While c > 0
            col = ChrW(AscW("A"c) + (c - 1) Mod 26) & col
            c = (c - 1) \ 26
        Loop
        Return col & r
    End Function

    ''' <summary>rmFunc with one argument.</summary>
    Public Shared Function rmFunc1(ByVal fmt As String, ByVal arg As Object) As String
        Return rmFunc(fmt, arg)
    End Function
End Class
