' Stand-in for the calculator library's ESCalculator (ESCal10): only the member that 003's JSON
' reader calls.
Public Class ESCalculator
    ''' <summary>
    ''' Takes the marks off a quoted text: "abc" (with its double quotes) gives abc. mark names
    ''' another quote character; "" means the double quote. Text that is not quoted comes back as it is.
    ''' </summary>
    Public Shared Function clearDblMarks(ByVal s As String, ByVal mark As String) As String
        If s Is Nothing Then Return s
        Dim q As String = If(String.IsNullOrEmpty(mark), """", mark)
        Dim t As String = s.Trim()
        If t.Length >= 2 AndAlso t.StartsWith(q) AndAlso t.EndsWith(q) Then Return t.Substring(q.Length, t.Length - 2 * q.Length)
        Return s
    End Function
End Class
