' Stand-in for the engine's ESCommon library (connection and login state, the SQLite accessors, the enums)
' and for the store that the application server keeps: a SQLite file es.db in the folder that the
' appSetting ESEngineStore names (relative to the application's folder), made from engine.sql on first use.
Imports System.Configuration
Imports System.IO
Imports System.Security.Cryptography

Namespace ESCommon

    Public Enum CESEnum_AppNo
        esnAppIDAll = 0
        ES_STD = 1
        esAppESWeb = 3
        gc_AppNo_Web = 3
    End Enum

    Public Enum CESEnum_LogType
        ES_LOG_NORMAL = 0
    End Enum

    Public Enum CESType_Edition
        esFree = 1
    End Enum

    Public Enum CESEnum_DataType
        ESDT_String = 1
        ESDT_int = 2
        ESDT_Double = 3
        ESDT_sString = 4
        [String] = 1
        Number = 3
        DATA_TYPE_NUMERIC = 3
        DATA_TYPE_DATETIME = 4
    End Enum

    Public Enum CESEnum_BaseType
        ESBT_NONE = 0
        ESBT_NUMBER = 1
        ESBT_STRING = 2
        BaseType_VCHAR = 2
        ESBT_EXPR = 3
        ESBT_LIST = 4
        ESBT_GROUP = 5
        ESBT_DATETIME = 6
    End Enum

    Public Enum CESEnum_OrdType
        OrdType_Asc = 0
        OrdType_Desc = 1
    End Enum

    Public Enum CESEnum_IMesop
        IMOP_schChange = 1
    End Enum

    Public Enum CESEnum_IMmsgType
        MT_notice = 1
    End Enum

    <Serializable()>
    Public Structure CESType_ConnState
        Public server As String
        Public port As String
        Public db As String
        Public sesId As String
        Public uid As String
        Public userId As String
        Public userName As String
        Public workDir As String
        Public assigned As Integer
        Public appId As Integer
    End Structure

    <Serializable()>
    Public Structure CESType_LoginState
        Public userId As Long
        Public userLogin As String
        Public userName As String
        Public agentId As Long
        Public agentName As String
        Public isAdmin As Boolean
        Public isDeptAdmin As Boolean
        Public isDesigner As Boolean
        Public isNoticeAdmin As Boolean
        Public isProcessAdmin As Boolean
        Public workAsAgent As Boolean
        Public uType As Integer
        Public edition As Short
        ''' <summary>Licensed users; -1 means unlimited.</summary>
        Public un As Integer
    End Structure

    ''' <summary>One column of an insert, update or delete: its name, value, type and comparison.</summary>
    <Serializable()>
    Public Structure CESType_dbCol
        Public Name As String
        Public Value As Object
        Public DataType As CESEnum_DataType
        Public Op As String
    End Structure

    Public Structure MsgInfo
        Public tag As String
        Public msgType As CESEnum_IMmsgType
        Public fromJid As String
        Public fromDisp As String
        Public esop As CESEnum_IMesop
        Public esRcId As String
        Public esWiId As String
        Public subject As String
        Public body As String
        Public backWi As String
        Public stopSesIds As String
    End Structure

    Partial Public Interface IRecordset
        ReadOnly Property EOF As Boolean
        ReadOnly Property FieldCount As Integer
        ReadOnly Property RowCount As Integer
        ReadOnly Property TotalCount As Integer
        Function FieldName(ByVal i As Integer) As String
        ''' <summary>The rows from the current one on, as values(field, row).</summary>
        Function GetRows() As Object(,)
        ''' <summary>The value of field j in row i (0-based, whatever the current row).</summary>
        Function RowFields(ByVal i As Integer, ByVal j As Integer) As Object
        ''' <summary>The current row's value of a column (index or name); a null gives defaultValue when one is passed.</summary>
        Function Fields(ByVal index As Object, Optional ByVal defaultValue As Object = Nothing) As Object
        Sub moveNext()
    End Interface

    Public Interface IDBAccessor
        Sub ExecSql(ByVal sql As String, Optional ByVal cols As CESType_dbCol() = Nothing, Optional ByVal p3 As Object = Nothing, Optional ByVal p4 As Boolean = False, Optional ByVal p5 As Integer = 0)
        Function ExecQuery(ByVal sql As String, Optional ByVal cols As CESType_dbCol() = Nothing, Optional ByVal p3 As String = "", Optional ByVal p4 As Integer = 0, Optional ByVal p5 As Integer = 0, Optional ByVal p6 As Boolean = False) As IRecordset
        Sub InsertTable(ByVal table As String, ByVal cols As CESType_dbCol(), Optional ByVal p3 As String = "", Optional ByVal p4 As String = "", Optional ByVal p5 As Integer = 0)
        Sub UpdateTable(ByVal table As String, ByVal cols As CESType_dbCol(), ByVal where As CESType_dbCol(), Optional ByVal p4 As String = "", Optional ByVal p5 As String = "", Optional ByVal p6 As Integer = 0)
        Sub DeleteTable(ByVal table As String, ByVal where As CESType_dbCol(), Optional ByVal p3 As String = "", Optional ByVal p4 As String = "", Optional ByVal p5 As Integer = 0)
        ''' <summary>Inserts rows 1..rowCount of v(column, row); the columns are cols(1..).</summary>
        Sub BatchInsert(ByVal table As String, ByVal cols As CESType_dbCol(), ByVal v As Object(,), ByVal p4 As String, ByVal p5 As String, ByVal rowCount As Long, Optional ByVal p7 As Boolean = False)
        Sub BeginTrans()
        Sub CommitTrans()
        Sub RollbackTrans()
        Sub CloseConn()
    End Interface

    Partial Public Class DBPub
        Public Sub SetDbCol(ByRef col As CESType_dbCol, ByVal value As Object, ByVal name As String, ByVal dataType As CESEnum_DataType, ByVal p5 As Boolean, ByVal op As String, ByVal p7 As Boolean, ByVal p8 As Boolean)
            col.Name = name
            col.Value = value
            col.DataType = dataType
            col.Op = op
        End Sub

        ''' <summary>A connection state for calls made before anyone signs in (no server session).</summary>
        Public Sub GetConnBeforeLogin(ByRef state As CESType_ConnState, ByVal server As String, ByVal port As Integer, ByVal db As String)
            state = Store.NewState(server, CStr(port), db)
        End Sub

        Public Sub CloseConnBeforeLogin(ByRef state As CESType_ConnState)
            state = New CESType_ConnState
        End Sub

        Public Function CreateDBA(ByVal state As CESType_ConnState) As IDBAccessor
            Return New SqliteAccessor(Store.Open())
        End Function

        ''' <summary>The per-session local database: a SQLite file named after the key, removed by CloseConn.</summary>
        Public Function CreateDBA_Local(ByVal key As String, Optional ByVal p2 As Object = Nothing) As IDBAccessor
            Return New SqliteAccessor(Store.OpenLocal(key), Store.LocalPath(key))
        End Function
    End Class

    Public Class DBPubClass
        Inherits DBPub
    End Class

    ''' <summary>The engine's messenger to the application server: the message waits in the store's IM queue.</summary>
    Partial Public Class IMA
        Public Sub SendMsg(ByVal server As String, ByVal port As String, ByVal msg As MsgInfo)
            Queue(msg)
        End Sub
    End Class

    Public Class IMAClass
        Inherits IMA
    End Class

    ''' <summary>What every engine object has: the connection it works on and the last error.</summary>
    Public MustInherit Class EngineObject
        Protected m_state As CESType_ConnState
        Private m_errNumber As Integer
        Private m_errDescription As String = ""

        Public ReadOnly Property errNumber As Integer
            Get
                Return m_errNumber
            End Get
        End Property

        Public ReadOnly Property errDescription As String
            Get
                Return m_errDescription
            End Get
        End Property

        Public Function conn(ByVal state As CESType_ConnState) As Boolean
            m_state = state
            Return True
        End Function

        ''' <summary>Records an error (as vbObjectError + code) and returns False.</summary>
        Protected Function Fail(ByVal code As Integer, ByVal text As String) As Boolean
            m_errNumber = vbObjectError + code
            m_errDescription = text
            Return False
        End Function

        ''' <summary>For the members whose data the stand-in does not hold yet.</summary>
        Protected Function NotHeld() As Boolean
            Return Fail(24690, "The engine stand-in holds no workbooks, cases or work item data yet.")
        End Function

        Protected Sub ClearErr()
            m_errNumber = 0
            m_errDescription = ""
        End Sub

        ''' <summary>True when the connection's server session is open; else the error 3859.</summary>
        Protected Function InSession() As Boolean
            ClearErr()
            If Not String.IsNullOrEmpty(m_state.sesId) AndAlso
                Store.Scalar("select count(*) from es_session where sesId=@p0 and endTime is null", m_state.sesId) > 0 Then Return True
            Return Fail(3859, "The session has ended or was never opened.")
        End Function

        Protected ReadOnly Property UserId As Long
            Get
                Return Val(m_state.userId)
            End Get
        End Property
    End Class

    ''' <summary>An engine object that reads a list; Item is 1-based.</summary>
    Public MustInherit Class EngineList(Of T)
        Inherits EngineObject

        Protected ReadOnly m_items As New List(Of T)

        Public ReadOnly Property Count As Integer
            Get
                Return m_items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal i As Integer) As T
            Get
                Return m_items(i - 1)
            End Get
        End Property
    End Class

    ''' <summary>The store: opening it (and making it from engine.sql), queries with parameters, passwords.</summary>
    Friend NotInheritable Class Store
        Private Shared ReadOnly m_lock As New Object

        Friend Shared Function Folder() As String
            Dim f As String = ConfigurationManager.AppSettings("ESEngineStore")
            If String.IsNullOrEmpty(f) Then Throw New ConfigurationErrorsException("appSetting ESEngineStore (the engine stand-in's data folder) is not set.")
            f = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, f)
            Directory.CreateDirectory(f)
            Return f
        End Function

        Private Shared Function OpenFile(ByVal file As String) As SqliteConnection
            Dim c As New SqliteConnection("Data Source=" & file & ";Version=3;Pooling=False")
            c.Open()
            Using cmd As SqliteCommand = c.CreateCommand()
                cmd.CommandText = "PRAGMA busy_timeout=10000"
                cmd.ExecuteNonQuery()
            End Using
            Return c
        End Function

        Private Shared Sub RunScript(ByVal c As SqliteConnection, ByVal name As String)
            Using s As Stream = GetType(Store).Assembly.GetManifestResourceStream(name), r As New StreamReader(s), cmd As SqliteCommand = c.CreateCommand()
                cmd.CommandText = r.ReadToEnd()
                cmd.ExecuteNonQuery()
            End Using
        End Sub

        Friend Shared Function Open() As SqliteConnection
            Dim c As SqliteConnection = OpenFile(Path.Combine(Folder(), "es.db"))
            SyncLock m_lock
                Using cmd As SqliteCommand = c.CreateCommand()
                    cmd.CommandText = "select count(*) from sqlite_master where name='es_home'"
                    If CLng(cmd.ExecuteScalar()) = 0 Then
                        Using t As SqliteTransaction = c.BeginTransaction()
                            RunScript(c, "engine.sql")
                            t.Commit()
                        End Using
                    End If
                End Using
            End SyncLock
            Return c
        End Function

        Friend Shared Function LocalPath(ByVal key As String) As String
            Dim d As String = Path.Combine(Folder(), "local")
            Directory.CreateDirectory(d)
            Using h As New SHA1Managed
                Return Path.Combine(d, BitConverter.ToString(h.ComputeHash(Text.Encoding.UTF8.GetBytes(key))).Replace("-", "") & ".db")
            End Using
        End Function

        Friend Shared Function OpenLocal(ByVal key As String) As SqliteConnection
            Return OpenFile(LocalPath(key))
        End Function

        Friend Shared Sub CreateLocalTables(ByVal key As String)
            Using c As SqliteConnection = OpenLocal(key)
                RunScript(c, "local.sql")
            End Using
        End Sub

        Friend Shared Function Command(ByVal c As SqliteConnection, ByVal sql As String, ByVal args As Object()) As SqliteCommand
            Dim cmd As SqliteCommand = c.CreateCommand()
            cmd.CommandText = sql
            For i As Integer = 0 To args.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, If(args(i), DBNull.Value))
            Next
            Return cmd
        End Function

        Friend Shared Function Query(ByVal sql As String, ByVal ParamArray args As Object()) As DataTable
            Using c As SqliteConnection = Open(), cmd As SqliteCommand = Command(c, sql, args), r As SqliteDataReader = cmd.ExecuteReader()
                Return Load(r)
            End Using
        End Function

        ''' <summary>The rows of a reader, every column plain (no keys or constraints taken from the source).</summary>
        Friend Shared Function Load(ByVal r As IDataReader) As DataTable
            Dim t As New DataTable
            For i As Integer = 0 To r.FieldCount - 1
                t.Columns.Add(r.GetName(i), GetType(Object))
            Next
            Dim v(r.FieldCount - 1) As Object
            While r.Read()
                r.GetValues(v)
                t.Rows.Add(v)
            End While
            Return t
        End Function

        Friend Shared Function Exec(ByVal sql As String, ByVal ParamArray args As Object()) As Integer
            Using c As SqliteConnection = Open(), cmd As SqliteCommand = Command(c, sql, args)
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        Friend Shared Function Scalar(ByVal sql As String, ByVal ParamArray args As Object()) As Object
            Using c As SqliteConnection = Open(), cmd As SqliteCommand = Command(c, sql, args)
                Return cmd.ExecuteScalar()
            End Using
        End Function

        Friend Shared Function Row(ByVal sql As String, ByVal ParamArray args As Object()) As DataRow
            Dim t As DataTable = Query(sql, args)
            Return If(t.Rows.Count = 0, Nothing, t.Rows(0))
        End Function

        Friend Shared Function Now() As String
            Return DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")
        End Function

        Friend Shared Function NewState(ByVal server As String, ByVal port As String, ByVal db As String) As CESType_ConnState
            Dim s As New CESType_ConnState
            s.server = server
            s.port = port
            s.db = db
            Return s
        End Function

        ''' <summary>'' for no password, else salt:hash (hex, PBKDF2-HMAC-SHA1, 10000 rounds).</summary>
        Friend Shared Function HashPwd(ByVal pwd As String) As String
            If String.IsNullOrEmpty(pwd) Then Return ""
            Dim salt(15) As Byte
            Using g As New RNGCryptoServiceProvider
                g.GetBytes(salt)
            End Using
            Return Hex(salt) & ":" & Derive(pwd, salt)
        End Function

        Friend Shared Function CheckPwd(ByVal pwd As String, ByVal stored As String) As Boolean
            If pwd Is Nothing Then pwd = ""
            If stored = "" Then Return pwd = ""
            Dim parts As String() = stored.Split(":"c)
            Dim salt(parts(0).Length \ 2 - 1) As Byte
            For i As Integer = 0 To salt.Length - 1
                salt(i) = Convert.ToByte(parts(0).Substring(i * 2, 2), 16)
            Next
            Return pwd <> "" AndAlso Derive(pwd, salt) = parts(1)
        End Function

        Private Shared Function Derive(ByVal pwd As String, ByVal salt As Byte()) As String
            Using k As New Rfc2898DeriveBytes(pwd, salt, 10000)
                Return Hex(k.GetBytes(32))
            End Using
        End Function

        Private Shared Function Hex(ByVal b As Byte()) As String
            Return BitConverter.ToString(b).Replace("-", "")
        End Function
    End Class

    ''' <summary>IDBAccessor over one open SQLite connection; values go in as parameters.</summary>
    Partial Friend Class SqliteAccessor
        Implements IDBAccessor

        Private m_conn As SqliteConnection
        Private m_trans As SqliteTransaction
        Private ReadOnly m_deleteOnClose As String

        Friend Sub New(ByVal c As SqliteConnection, Optional ByVal deleteOnClose As String = Nothing)
            m_conn = c
            m_deleteOnClose = deleteOnClose
        End Sub

        ''' <summary>A command in the open transaction, with the named cols as parameters @name.</summary>
        Private Function NewCommand(ByVal sql As String, Optional ByVal cols As CESType_dbCol() = Nothing) As SqliteCommand
            Dim cmd As SqliteCommand = m_conn.CreateCommand()
            cmd.CommandText = sql
            cmd.Transaction = m_trans
            If cols IsNot Nothing Then
                For Each c As CESType_dbCol In cols
                    If Not String.IsNullOrEmpty(c.Name) Then cmd.Parameters.AddWithValue("@" & c.Name, If(c.Value, DBNull.Value))
                Next
            End If
            Return cmd
        End Function

        ''' <summary>"name op @wN and ..." for the named columns of where (slot 0 and unnamed slots skipped).</summary>
        Private Shared Function WhereClause(ByVal cmd As SqliteCommand, ByVal where As CESType_dbCol()) As String
            Dim parts As New List(Of String)
            If where IsNot Nothing Then
                For i As Integer = 0 To where.Length - 1
                    If String.IsNullOrEmpty(where(i).Name) Then Continue For
                    parts.Add("""" & where(i).Name & """ " & If(String.IsNullOrEmpty(where(i).Op), "=", where(i).Op) & " @w" & i)
                    cmd.Parameters.AddWithValue("@w" & i, If(where(i).Value, DBNull.Value))
                Next
            End If
            Return If(parts.Count = 0, "", " where " & String.Join(" and ", parts))
        End Function

        Public Sub ExecSql(ByVal sql As String, Optional ByVal cols As CESType_dbCol() = Nothing, Optional ByVal p3 As Object = Nothing, Optional ByVal p4 As Boolean = False, Optional ByVal p5 As Integer = 0) Implements IDBAccessor.ExecSql
            Using cmd As SqliteCommand = NewCommand(sql, cols)
                cmd.ExecuteNonQuery()
            End Using
        End Sub

        Public Function ExecQuery(ByVal sql As String, Optional ByVal cols As CESType_dbCol() = Nothing, Optional ByVal p3 As String = "", Optional ByVal p4 As Integer = 0, Optional ByVal p5 As Integer = 0, Optional ByVal p6 As Boolean = False) As IRecordset Implements IDBAccessor.ExecQuery
            Using cmd As SqliteCommand = NewCommand(sql, cols)
                Using r As SqliteDataReader = cmd.ExecuteReader()
                    Return New Recordset(Store.Load(r))
                End Using
            End Using
        End Function

        Public Sub InsertTable(ByVal table As String, ByVal cols As CESType_dbCol(), Optional ByVal p3 As String = "", Optional ByVal p4 As String = "", Optional ByVal p5 As Integer = 0) Implements IDBAccessor.InsertTable
            Dim v(cols.Length - 1, 1) As Object
            For i As Integer = 0 To cols.Length - 1
                v(i, 1) = cols(i).Value
            Next
            BatchInsert(table, cols, v, "", "", 1)
        End Sub

        Public Sub UpdateTable(ByVal table As String, ByVal cols As CESType_dbCol(), ByVal where As CESType_dbCol(), Optional ByVal p4 As String = "", Optional ByVal p5 As String = "", Optional ByVal p6 As Integer = 0) Implements IDBAccessor.UpdateTable
            Using cmd As SqliteCommand = NewCommand("")
                Dim sets As New List(Of String)
                For i As Integer = 0 To cols.Length - 1
                    If String.IsNullOrEmpty(cols(i).Name) Then Continue For
                    sets.Add("""" & cols(i).Name & """=@s" & i)
                    cmd.Parameters.AddWithValue("@s" & i, If(cols(i).Value, DBNull.Value))
                Next
                cmd.CommandText = "update """ & table & """ set " & String.Join(",", sets) & WhereClause(cmd, where)
                cmd.ExecuteNonQuery()
            End Using
        End Sub

        Public Sub DeleteTable(ByVal table As String, ByVal where As CESType_dbCol(), Optional ByVal p3 As String = "", Optional ByVal p4 As String = "", Optional ByVal p5 As Integer = 0) Implements IDBAccessor.DeleteTable
            Using cmd As SqliteCommand = NewCommand("")
                cmd.CommandText = "delete from """ & table & """" & WhereClause(cmd, where)
                cmd.ExecuteNonQuery()
            End Using
        End Sub

        Public Sub BatchInsert(ByVal table As String, ByVal cols As CESType_dbCol(), ByVal v As Object(,), ByVal p4 As String, ByVal p5 As String, ByVal rowCount As Long, Optional ByVal p7 As Boolean = False) Implements IDBAccessor.BatchInsert
            Dim names As New List(Of String), marks As New List(Of String), idx As New List(Of Integer)
            For i As Integer = 0 To cols.Length - 1
                If String.IsNullOrEmpty(cols(i).Name) Then Continue For
                names.Add("""" & cols(i).Name & """")
                marks.Add("@c" & i)
                idx.Add(i)
            Next
            Using cmd As SqliteCommand = NewCommand("insert into """ & table & """ (" & String.Join(",", names) & ") values (" & String.Join(",", marks) & ")")
                For r As Integer = 1 To CInt(rowCount)
                    cmd.Parameters.Clear()
                    For Each i As Integer In idx
                        cmd.Parameters.AddWithValue("@c" & i, If(v(i, r), DBNull.Value))
                    Next
                    cmd.ExecuteNonQuery()
                Next
            End Using
        End Sub

        Public Sub BeginTrans() Implements IDBAccessor.BeginTrans
            If m_trans Is Nothing Then m_trans = m_conn.BeginTransaction()
        End Sub

        Public Sub CommitTrans() Implements IDBAccessor.CommitTrans
            If m_trans Is Nothing Then Return
            m_trans.Commit()
            m_trans = Nothing
        End Sub

        Public Sub RollbackTrans() Implements IDBAccessor.RollbackTrans
            If m_trans Is Nothing Then Return
            m_trans.Rollback()
            m_trans = Nothing
        End Sub

        Public Sub CloseConn() Implements IDBAccessor.CloseConn
            If m_conn Is Nothing Then Return
            RollbackTrans()
            m_conn.Close()
            m_conn = Nothing
            If m_deleteOnClose IsNot Nothing Then File.Delete(m_deleteOnClose)
        End Sub
    End Class

    ''' <summary>IRecordset over the rows a query returned.</summary>
    Partial Friend Class Recordset
        Implements IRecordset

        Private ReadOnly m_t As DataTable
        Private m_pos As Integer

        Friend Sub New(ByVal t As DataTable)
            m_t = t
        End Sub

        Public ReadOnly Property EOF As Boolean Implements IRecordset.EOF
            Get
                Return m_pos >= m_t.Rows.Count
            End Get
        End Property

        Public ReadOnly Property FieldCount As Integer Implements IRecordset.FieldCount
            Get
                Return m_t.Columns.Count
            End Get
        End Property

        Public ReadOnly Property RowCount As Integer Implements IRecordset.RowCount
            Get
                Return m_t.Rows.Count
            End Get
        End Property

        Public ReadOnly Property TotalCount As Integer Implements IRecordset.TotalCount
            Get
                Return m_t.Rows.Count
            End Get
        End Property

        Public Function FieldName(ByVal i As Integer) As String Implements IRecordset.FieldName
            Return m_t.Columns(i).ColumnName
        End Function

        Public Function Fields(ByVal index As Object, Optional ByVal defaultValue As Object = Nothing) As Object Implements IRecordset.Fields
            Dim v As Object = If(TypeOf index Is String, m_t.Rows(m_pos)(CStr(index)), m_t.Rows(m_pos)(CInt(index)))
            If IsDBNull(v) AndAlso defaultValue IsNot Nothing Then Return defaultValue
            Return v
        End Function

        Public Sub moveNext() Implements IRecordset.moveNext
            m_pos += 1
        End Sub

        Public Function RowFields(ByVal i As Integer, ByVal j As Integer) As Object Implements IRecordset.RowFields
            Return m_t.Rows(i)(j)
        End Function

        Public Function GetRows() As Object(,) Implements IRecordset.GetRows
            Dim v(m_t.Columns.Count - 1, m_t.Rows.Count - m_pos - 1) As Object
            For r As Integer = m_pos To m_t.Rows.Count - 1
                For f As Integer = 0 To m_t.Columns.Count - 1
                    v(f, r - m_pos) = m_t.Rows(r)(f)
                Next
            Next
            m_pos = m_t.Rows.Count
            Return v
        End Function
    End Class

End Namespace
