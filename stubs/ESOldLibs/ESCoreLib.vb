' Stand-in for ESCoreLib, an older-version library (COM) that 005_ESMbCore imports and that cannot
' be had here. It holds the connection state that 005's business objects are made with.
Namespace Global.ESCoreLib

    ''' <summary>
    ''' Where a business object's data lives: the folder that stands for the database server, and the
    ''' name of the database in it (the file db.db).
    ''' </summary>
    Public Structure CESType_ConnState
        Public server As String
        Public db As String
    End Structure
End Namespace
