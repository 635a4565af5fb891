''' <summary>
''' Public error contract exposing number, description and source read-only, plus text conversion
''' and separate success and failure checks.
''' </summary>
Public Interface ICesError
    ReadOnly Property errNumber() As Integer
    ReadOnly Property errDescription() As String
    ReadOnly Property source() As String

    Function ToString() As String
    Function IsOk() As Boolean
    Function HasError() As Boolean
End Interface
