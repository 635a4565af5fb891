' Stand-in for dhRichClient3's cConnection, the SQLite connection of the outside wrapper (COM) that 003's older
' tree picker (Scratch.aspx) uses on the per-session local database: open a file, run statements, nest
' transactions, read rows into a cRecordset. Over Mono.Data.Sqlite (libsqlite3).

''' <summary>A connection to one SQLite file.</summary>
Public Class cConnection
    Private m_conn As SqliteConnection
    Private m_depth As Integer

    ''' <summary>Opens the database file; another connection's write waits up to 10 s.</summary>
    Public Sub OpenDB(ByVal FileName As String)
        m_conn = New SqliteConnection("Data Source=" & FileName & ";Version=3;Pooling=False")
        m_conn.Open()
        Execute("PRAGMA busy_timeout=10000")
    End Sub

    ''' <summary>Runs a statement; returns the rows it changed.</summary>
    Public Function Execute(ByVal SQL As String) As Integer
        Using cmd As SqliteCommand = m_conn.CreateCommand()
            cmd.CommandText = SQL
            Return cmd.ExecuteNonQuery()
        End Using
    End Function

    ''' <summary>The rows of a query.</summary>
    Public Function OpenRecordset(ByVal SQL As String) As cRecordset
        Using cmd As SqliteCommand = m_conn.CreateCommand()
            cmd.CommandText = SQL
            Using r As SqliteDataReader = cmd.ExecuteReader()
                Return New cRecordset(r)
            End Using
        End Using
    End Function

    ''' <summary>How many transactions are open: BeginTrans within one nests a savepoint.</summary>
    Public ReadOnly Property TransactionStackCounter As Integer
        Get
            Return m_depth
        End Get
    End Property

    Public Sub BeginTrans()
        Execute(If(m_depth = 0, "BEGIN", "SAVEPOINT s" & m_depth))
        m_depth += 1
    End Sub

    Public Sub CommitTrans()
        m_depth -= 1
        Execute(If(m_depth = 0, "COMMIT", "RELEASE s" & m_depth))
    End Sub

    Public Sub RollbackTrans()
        m_depth -= 1
        Execute(If(m_depth = 0, "ROLLBACK", "ROLLBACK TO s" & m_depth & "; RELEASE s" & m_depth))
    End Sub
End Class
