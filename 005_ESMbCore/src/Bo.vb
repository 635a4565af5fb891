''' <summary>
''' Base of the business objects: their error, and, for one made with a connection state, that state
''' and the accessor of its database.
''' </summary>
Public MustInherit Class Bo
    Protected m_err As New CesError
    Protected m_oConnState As CESType_ConnState
    Protected m_oDba As IDBAccessor
    ''' <summary>Whether the object stands for a row that is already stored.</summary>
    Protected m_bExistsDb As Boolean

    Public Sub New()
    End Sub

    Public Sub New(ByVal connState As CESType_ConnState, Optional ByVal otherDb As String = "")
        m_oConnState = connState
        m_oDba = DBPubClass.CreateDBA(connState, otherDb)
    End Sub

    Public ReadOnly Property errNumber() As Integer
        Get
            Return m_err.errNumber
        End Get
    End Property

    Public ReadOnly Property errDescription() As String
        Get
            Return m_err.errDescription
        End Get
    End Property

    Protected ReadOnly Property DBPub() As DBPub
        Get
            Return Global.ESMbCore.DBPub.Instance()
        End Get
    End Property

    ''' <summary>
    ''' True when no row of table holds value in field, leaving out the row whose keyField is
    ''' keyValue when keyField is given. False, with m_err set, when the query fails.
    ''' </summary>
    Protected Function CheckAKIsUnique(ByVal value As String, ByVal table As String, ByVal field As String,
                                       ByVal keyField As String, ByVal keyValue As Integer) As Boolean
        Dim params As New cESParams
        Dim strSql As String = "select 1 from " & table & " where " & field & "=?"
        params.SetText(0, field, value)
        If keyField <> "" Then
            strSql = strSql & " and " & keyField & "<>?"
            params.SetInt(1, keyField, keyValue)
        End If
        Dim rs As IESRecordset = m_oDba.ExecQuery(strSql, params)
        If Not m_err.CheckExecIsOk(m_oDba, Me.ToString) Then Return False
        Return rs.eof
    End Function
End Class
