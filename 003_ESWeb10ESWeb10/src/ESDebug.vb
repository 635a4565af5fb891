''' <summary>
''' Builds a timestamped trace log in memory: each Append writes the caller's text, then " begin at
''' " or " end at " with the current time and three-digit milliseconds, plus an optional CRLF;
''' Message returns everything, and Clear starts a fresh log.
''' </summary>
Public Class ESDebug
    Public msMsg As String
    Public m_sb As New System.Text.StringBuilder
    Public Sub Clear()
        m_sb = New System.Text.StringBuilder
    End Sub

    Public Sub Append(ByVal s As String, Optional ByVal isEnd As Boolean = False, Optional ByVal NewLine As Boolean = True)
        m_sb.Append(s)
        Dim sMs As String = Now.ToString & ":" & Format(Date.Now.Millisecond, "000")
        If isEnd Then
            m_sb.Append(" end at " & sMs)
        Else
            m_sb.Append(" begin at " & sMs)
        End If
        If NewLine Then m_sb.Append(vbCrLf)
    End Sub

    Public Function Message() As String
        Return m_sb.ToString
    End Function
End Class
