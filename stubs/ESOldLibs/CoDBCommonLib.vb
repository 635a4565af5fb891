' Stand-in for CoDBCommonLib, the older-version database library (COM) that 005_ESMbCore imports
' and that cannot be had here. It holds what 005 calls: IDBAccessor with cESParams, IESRecordset and
' DBMSTypes. The accessor works on SQLite files (Mono.Data.Sqlite over libsqlite3), one file
' <folder>/<database>.db per database, made from ESOldLibs.sql when new. It plays the database
' server's part for the SQL Server statements that 005 sends: the GetNewId/GetNewId_s procedures,
' getdate(), "delete f from T f ..." and db..table names (another database of the same folder).
' No caller begins a transaction: the first write opens one, and CommitTrans commits all done since.
Namespace Global.CoDBCommonLib

    Public Enum DBMSTypes
        DBMS_TYPE_SQLITE3 = 1
    End Enum

    ''' <summary>
    ''' Values by position: the value at index i binds the i-th "?". For InsertTable the indices go
    ''' on from row to row, and a column name that the row already holds starts the next row.
    ''' The arguments after the value are passed as False or "" by every caller and are not used.
    ''' </summary>
    Public Class cESParams
        Friend ReadOnly Items As New SortedList(Of Integer, KeyValuePair(Of String, Object))

        Public Sub SetInt(ByVal index As Integer, ByVal name As String, ByVal value As Integer,
                          Optional ByVal p4 As Boolean = False, Optional ByVal p5 As String = "")
            Items(index) = New KeyValuePair(Of String, Object)(name, value)
        End Sub

        Public Sub SetText(ByVal index As Integer, ByVal name As String, ByVal value As String,
                           Optional ByVal p4 As Boolean = False, Optional ByVal p5 As Boolean = False,
                           Optional ByVal p6 As String = "")
            Items(index) = New KeyValuePair(Of String, Object)(name, value)
        End Sub

        Public Sub Clear()
            Items.Clear()
        End Sub

        Friend Function Rows() As List(Of List(Of KeyValuePair(Of String, Object)))
            Dim all As New List(Of List(Of KeyValuePair(Of String, Object)))
            Dim row As List(Of KeyValuePair(Of String, Object)) = Nothing
            For Each p In Items.Values
                If row Is Nothing OrElse row.Exists(Function(c) String.Equals(c.Key, p.Key, StringComparison.OrdinalIgnoreCase)) Then
                    row = New List(Of KeyValuePair(Of String, Object))
                    all.Add(row)
                End If
                row.Add(p)
            Next
            Return all
        End Function
    End Class

    Public Interface IESRecordset
        ReadOnly Property eof As Boolean
        ReadOnly Property rowCount As Integer
        Function fields(ByVal col As Object, Optional ByVal def As Object = Nothing) As Object
        Function fieldsText(ByVal col As Object, Optional ByVal def As String = "") As String
        Function fieldsInt(ByVal col As Object, Optional ByVal def As Integer = 0) As Integer
        Function fieldsDate(ByVal col As Object, ByVal def As Date) As Date
        Sub MoveNext()
    End Interface

    Public Interface IDBAccessor
        ReadOnly Property errNumber As Integer
        ReadOnly Property errDescription As String
        ReadOnly Property DBMSType As DBMSTypes
        ''' <summary>p3 is passed as "" by every caller and is not used.</summary>
        Function ExecQuery(ByVal sql As String, ByVal params As cESParams, Optional ByVal p3 As String = "") As IESRecordset
        Function ExecSql(ByVal sql As String, Optional ByVal params As cESParams = Nothing) As Boolean
        Function SelectTable(ByVal table As String, ByVal cols As String, ByVal params As cESParams,
                             Optional ByVal orderBy As String = "", Optional ByVal db As String = "",
                             Optional ByVal owner As String = "") As IESRecordset
        Function InsertTable(ByVal table As String, ByVal params As cESParams,
                             Optional ByVal db As String = "", Optional ByVal owner As String = "") As Boolean
        Function UpdateTable(ByVal table As String, ByVal setParams As cESParams, ByVal whereParams As cESParams) As Boolean
        Function DeleteTable(ByVal table As String, ByVal whereParams As cESParams) As Boolean
        Sub BeginQueryBatch()
        Function ExecQueryBatch() As Boolean
        Function rsListItem(ByVal index As Integer) As IESRecordset
        Function CommitTrans() As Boolean
    End Interface

    ''' <summary>The rows of one result, read at once; a column is found by name or position.</summary>
    Friend Class ESRecordset
        Implements IESRecordset
        Private ReadOnly m_oNames As New List(Of String)
        Private ReadOnly m_oRows As New List(Of Object())
        Private m_iRow As Integer

        Friend Sub New(ByVal r As IDataReader)
            For i As Integer = 0 To r.FieldCount - 1
                m_oNames.Add(r.GetName(i))
            Next
            While r.Read()
                Dim v(r.FieldCount - 1) As Object
                r.GetValues(v)
                m_oRows.Add(v)
            End While
        End Sub

        Public ReadOnly Property eof As Boolean Implements IESRecordset.eof
            Get
                Return m_iRow >= m_oRows.Count
            End Get
        End Property

        Public ReadOnly Property rowCount As Integer Implements IESRecordset.rowCount
            Get
                Return m_oRows.Count
            End Get
        End Property

        Public Function fields(ByVal col As Object, Optional ByVal def As Object = Nothing) As Object Implements IESRecordset.fields
            Dim i As Integer = If(TypeOf col Is String, m_oNames.FindIndex(Function(n) String.Equals(n, col, StringComparison.OrdinalIgnoreCase)), CInt(col))
            If i < 0 Then Throw New ArgumentException("No column " & col)
            Dim v As Object = m_oRows(m_iRow)(i)
            Return If(IsDBNull(v), def, v)
        End Function

        Public Function fieldsText(ByVal col As Object, Optional ByVal def As String = "") As String Implements IESRecordset.fieldsText
            Dim v As Object = fields(col)
            Return If(v Is Nothing, def, Convert.ToString(v, Globalization.CultureInfo.InvariantCulture))
        End Function

        Public Function fieldsInt(ByVal col As Object, Optional ByVal def As Integer = 0) As Integer Implements IESRecordset.fieldsInt
            Dim v As Object = fields(col)
            Return If(v Is Nothing, def, Convert.ToInt32(v, Globalization.CultureInfo.InvariantCulture))
        End Function

        Public Function fieldsDate(ByVal col As Object, ByVal def As Date) As Date Implements IESRecordset.fieldsDate
            Dim v As Object = fields(col)
            Return If(v Is Nothing, def, Convert.ToDateTime(v, Globalization.CultureInfo.InvariantCulture))
        End Function

        Public Sub MoveNext() Implements IESRecordset.MoveNext
            m_iRow += 1
        End Sub
    End Class

    Friend Class DBAccessor
        Implements IDBAccessor
        Private ReadOnly m_sFolder As String
        Private ReadOnly m_sDb As String
        Private m_oConn As SqliteConnection
        Private m_oTrans As SqliteTransaction
        Private ReadOnly m_oAttached As New List(Of String)
        Private m_oBatch As List(Of KeyValuePair(Of String, List(Of Object)))
        Private ReadOnly m_oResults As New List(Of IESRecordset)
        Private m_lErr As Integer
        Private m_sErr As String = ""

        Friend Sub New(ByVal folder As String, ByVal db As String)
            m_sFolder = folder
            m_sDb = db
        End Sub

        Public ReadOnly Property errNumber As Integer Implements IDBAccessor.errNumber
            Get
                Return m_lErr
            End Get
        End Property

        Public ReadOnly Property errDescription As String Implements IDBAccessor.errDescription
            Get
                Return m_sErr
            End Get
        End Property

        Public ReadOnly Property DBMSType As DBMSTypes Implements IDBAccessor.DBMSType
            Get
                Return DBMSTypes.DBMS_TYPE_SQLITE3
            End Get
        End Property

        Public Function ExecQuery(ByVal sql As String, ByVal params As cESParams, Optional ByVal p3 As String = "") As IESRecordset Implements IDBAccessor.ExecQuery
            Return Query(sql, ValuesOf(params))
        End Function

        Public Function ExecSql(ByVal sql As String, Optional ByVal params As cESParams = Nothing) As Boolean Implements IDBAccessor.ExecSql
            Run(sql, ValuesOf(params), False)
            Return m_lErr = 0
        End Function

        Public Function SelectTable(ByVal table As String, ByVal cols As String, ByVal params As cESParams,
                                    Optional ByVal orderBy As String = "", Optional ByVal db As String = "",
                                    Optional ByVal owner As String = "") As IESRecordset Implements IDBAccessor.SelectTable
            Dim sql As String = "select " & cols & " from " & TableName(table, db, owner) & Where(params)
            If orderBy <> "" Then sql &= " order by " & orderBy
            Return Query(sql, ValuesOf(params))
        End Function

        Public Function InsertTable(ByVal table As String, ByVal params As cESParams,
                                    Optional ByVal db As String = "", Optional ByVal owner As String = "") As Boolean Implements IDBAccessor.InsertTable
            m_lErr = 0
            For Each row In params.Rows()
                Dim cols As String = String.Join(",", row.Select(Function(c) c.Key))
                Dim marks As String = String.Join(",", row.Select(Function(c) "?"))
                Run("insert into " & TableName(table, db, owner) & " (" & cols & ") values (" & marks & ")",
                    row.Select(Function(c) c.Value).ToList(), False)
                If m_lErr <> 0 Then Return False
            Next
            Return True
        End Function

        Public Function UpdateTable(ByVal table As String, ByVal setParams As cESParams, ByVal whereParams As cESParams) As Boolean Implements IDBAccessor.UpdateTable
            Dim sets As String = String.Join(",", setParams.Items.Values.Select(Function(c) c.Key & "=?"))
            Run("update " & table & " set " & sets & Where(whereParams), ValuesOf(setParams).Concat(ValuesOf(whereParams)).ToList(), False)
            Return m_lErr = 0
        End Function

        Public Function DeleteTable(ByVal table As String, ByVal whereParams As cESParams) As Boolean Implements IDBAccessor.DeleteTable
            Run("delete from " & table & Where(whereParams), ValuesOf(whereParams), False)
            Return m_lErr = 0
        End Function

        ''' <summary>Queries from here to ExecQueryBatch are only queued; their results come by rsListItem.</summary>
        Public Sub BeginQueryBatch() Implements IDBAccessor.BeginQueryBatch
            m_oBatch = New List(Of KeyValuePair(Of String, List(Of Object)))
        End Sub

        Public Function ExecQueryBatch() As Boolean Implements IDBAccessor.ExecQueryBatch
            Dim batch = m_oBatch
            m_oBatch = Nothing
            m_oResults.Clear()
            For Each q In batch
                Dim rs As IESRecordset = Run(q.Key, q.Value, True)
                If m_lErr <> 0 Then Return False
                m_oResults.Add(rs)
            Next
            Return True
        End Function

        Public Function rsListItem(ByVal index As Integer) As IESRecordset Implements IDBAccessor.rsListItem
            Return m_oResults(index)
        End Function

        Public Function CommitTrans() As Boolean Implements IDBAccessor.CommitTrans
            m_lErr = 0
            Try
                If m_oTrans IsNot Nothing Then m_oTrans.Commit()
                m_oTrans = Nothing
                Return True
            Catch ex As Exception
                Fail(ex)
                Return False
            End Try
        End Function

        Private Function Query(ByVal sql As String, ByVal values As List(Of Object)) As IESRecordset
            If m_oBatch Is Nothing Then Return Run(sql, values, True)
            m_oBatch.Add(New KeyValuePair(Of String, List(Of Object))(sql, values))
            Return Nothing
        End Function

        Private Shared Function ValuesOf(ByVal params As cESParams) As List(Of Object)
            If params Is Nothing Then Return New List(Of Object)
            Return params.Items.Values.Select(Function(c) c.Value).ToList()
        End Function

        Private Shared Function Where(ByVal params As cESParams) As String
            If params Is Nothing OrElse params.Items.Count = 0 Then Return ""
            Return " where " & String.Join(" and ", params.Items.Values.Select(Function(c) c.Key & "=?"))
        End Function

        ''' <summary>A table of another database is named as the server names it: db.owner.table.</summary>
        Private Shared Function TableName(ByVal table As String, ByVal db As String, ByVal owner As String) As String
            Return If(db = "", table, db & "." & owner & "." & table)
        End Function

        ''' <summary>Runs one statement; a query gives its rows. A failure gives Nothing and errNumber.</summary>
        Private Function Run(ByVal sql As String, ByVal values As List(Of Object), ByVal isQuery As Boolean) As IESRecordset
            m_lErr = 0
            m_sErr = ""
            Try
                Dim proc As Match = Regex.Match(sql, "^\s*GetNewId(_s)?\s+(.*)$", RegexOptions.IgnoreCase)
                If proc.Success Then Return GetNewId(proc, values)
                Using cmd = Command(sql, values, Not isQuery)
                    If Not isQuery Then
                        cmd.ExecuteNonQuery()
                        Return Nothing
                    End If
                    Using r = cmd.ExecuteReader()
                        Return New ESRecordset(r)
                    End Using
                End Using
            Catch ex As Exception
                Fail(ex)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' The server's GetNewId(idName, n) reserves n ids of one kind and gives the first;
        ''' GetNewId_s(idName, n) gives the serial, today's date, the serial's width and the prefix.
        ''' </summary>
        Private Function GetNewId(ByVal proc As Match, ByVal values As List(Of Object)) As IESRecordset
            Dim q As New Queue(Of Object)(values)
            Dim args = proc.Groups(2).Value.Split(","c).Select(Function(a) If(a.Trim() = "?", q.Dequeue(), CObj(a.Trim()))).ToList()
            Using cmd = Command("insert or ignore into ES_SysId(IdName) values(?)", args.Take(1).ToList(), True)
                cmd.ExecuteNonQuery()
            End Using
            Using cmd = Command("update ES_SysId set CurId=CurId+? where IdName=?", {args(1), args(0)}.ToList(), True)
                cmd.ExecuteNonQuery()
            End Using
            Dim sql As String = "select CurId-?+1 from ES_SysId where IdName=?"
            Dim sel As List(Of Object) = {args(1), args(0)}.ToList()
            If proc.Groups(1).Success Then
                sql = "select CurId, date('now','localtime'), Width, Prefix from ES_SysId where IdName=?"
                sel = args.Take(1).ToList()
            End If
            Using cmd = Command(sql, sel, False), r = cmd.ExecuteReader()
                Return New ESRecordset(r)
            End Using
        End Function

        Private Function Command(ByVal sql As String, ByVal values As List(Of Object), ByVal write As Boolean) As SqliteCommand
            If m_oConn Is Nothing Then m_oConn = Open(m_sDb)
            ' db.owner.table: the other database is attached under its name; SQLite knows no owner.
            For Each m As Match In Regex.Matches(sql, "\b(\w+)\.\w*\.\w+")
                Attach(m.Groups(1).Value)
            Next
            ' SQL Server looks a three-part name up under its owner, so a wrong owner fails there.
            ' Here the owner part is dropped, so db..table and db.anyowner.table reach the same
            ' attached table.
            sql = Regex.Replace(sql, "\b(\w+)\.\w*\.(\w+)", "$1.$2")
            ' SQL Server's getdate() gives a datetime that carries milliseconds. SQLite's
            ' datetime('now','localtime') gives text in the form yyyy-MM-dd HH:mm:ss, to whole
            ' seconds only.
            sql = Regex.Replace(sql, "\bgetdate\(\)", "datetime('now','localtime')", RegexOptions.IgnoreCase)
            ' SQL Server's "delete alias from T alias" form also takes joins and further FROM
            ' items. This rewrite only turns the table and the alias that directly follows it into
            ' "delete from T as alias", and whatever follows goes to SQLite unchanged.
            sql = Regex.Replace(sql, "^\s*delete\s+(\w+)\s+from\s+(\w+)\s+\1\b", "delete from $2 as $1", RegexOptions.IgnoreCase)
            If write AndAlso m_oTrans Is Nothing Then m_oTrans = m_oConn.BeginTransaction()
            Command = m_oConn.CreateCommand()
            Command.CommandText = sql
            Command.Transaction = m_oTrans
            For Each v In values
                Command.Parameters.Add(New SqliteParameter With {.Value = If(v, DBNull.Value)})
            Next
        End Function

        Private Function Open(ByVal db As String) As SqliteConnection
            If String.IsNullOrEmpty(m_sFolder) OrElse String.IsNullOrEmpty(db) Then
                Throw New InvalidOperationException("No database folder or name in the connection state")
            End If
            Dim file As String = Path.Combine(m_sFolder, db & ".db")
            Dim isNew As Boolean = Not System.IO.File.Exists(file)
            Open = New SqliteConnection("Data Source=" & file & ";Version=3;Default Timeout=10")
            Open.Open()
            If isNew Then
                Using s As New StreamReader(GetType(DBAccessor).Assembly.GetManifestResourceStream("ESOldLibs.sql")),
                      cmd = Open.CreateCommand()
                    cmd.CommandText = s.ReadToEnd()
                    cmd.ExecuteNonQuery()
                End Using
            End If
        End Function

        Private Sub Attach(ByVal db As String)
            If m_oAttached.Contains(db, StringComparer.OrdinalIgnoreCase) Then Return
            Open(db).Close()
            Using cmd = m_oConn.CreateCommand()
                cmd.CommandText = "attach database ? as " & db
                cmd.Parameters.Add(New SqliteParameter With {.Value = Path.Combine(m_sFolder, db & ".db")})
                cmd.ExecuteNonQuery()
            End Using
            m_oAttached.Add(db)
        End Sub

        Private Sub Fail(ByVal ex As Exception)
            m_lErr = -1
            m_sErr = ex.Message
        End Sub
    End Class
End Namespace
