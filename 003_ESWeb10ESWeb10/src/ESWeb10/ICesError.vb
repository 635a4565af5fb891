' Declares the error contract: a number, a description and a source, the IsOk and HasError checks,
' and a ToString overload.
Imports ESWeb10.ESWeb10
Namespace Global.ESWeb10

    Public Interface ICesError
        ReadOnly Property errNumber() As Integer
        ReadOnly Property errDescription() As String
        ReadOnly Property source() As String
        Overloads Function ToString() As String
        Function IsOk() As Boolean
        Function HasError() As Boolean
    End Interface

End Namespace
