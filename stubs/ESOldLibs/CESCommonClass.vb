' Stand-in for CESCommonClass, an older-version library (COM) that 005_ESMbCore imports and that
' cannot be had here. It hands a business object the database accessor of a connection state.
Namespace Global.CESCommonClass

    Public Class DBPubClass
        ''' <summary>
        ''' The accessor of database otherDb, when given, else connState.db, on the server
        ''' connState.server. Nothing is opened before its first statement.
        ''' </summary>
        Public Shared Function CreateDBA(ByVal connState As CESType_ConnState, Optional ByVal otherDb As String = "") As IDBAccessor
            Return New DBAccessor(connState.server, If(String.IsNullOrEmpty(otherDb), connState.db, otherDb))
        End Function
    End Class
End Namespace
