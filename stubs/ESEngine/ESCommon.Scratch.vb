' Stand-in for the engine's ESCommon library (continued): where the per-session local database of CreateDBA_Local
' lies, for the pages that open it with a SQLite connection of their own (the older tree picker, Scratch.aspx,
' through dhRichClient3).

Namespace ESCommon

    Partial Public Class DBPub
        ''' <summary>The file of the per-session local database of key.</summary>
        Public Function LocalDBPath(ByVal key As String) As String
            Return Store.LocalPath(key)
        End Function
    End Class

End Namespace
