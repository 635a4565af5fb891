' Stand-in for the engine's ESCore library (continued): work items (to do, done, in progress) and what is done to
' them, process instances and their schedule, users' messages, notices and the templates offered for download,
' on the engine stand-in's SQLite store (es_wi, es_proc, es_msg, es_notice, es_rt; see engine.sql).
Imports ESCommon

Namespace ESCore

    Public Enum CESEnum_wiState1
        wiState1_normal = 0
        WFISNOTACTION = 0
        WFISACTIONED = 1
        wiState_NONE = -1
    End Enum

    Public Enum CESEnum_RefType
        es_PersonalView = 2
    End Enum

    Partial Public Class ESM

        ''' <summary>The user's own work item wiId (its row), or Nothing with error 24641.</summary>
        Private Function OwnWi(ByVal wiId As String) As DataRow
            Dim r As DataRow = Store.Row("select * from es_wi where id=@p0 and userId=@p1", Val(wiId), UserId)
            If r Is Nothing Then Fail(24641, "No such work item: " & wiId)
            Return r
        End Function

        ''' <summary>True when a step that wiId sent on has been done already.</summary>
        Private Shared Function NextDone(ByVal wiId As Long) As Boolean
            Return Store.Scalar("select count(*) from es_wi where prevWiId=@p0 and state=2", wiId) > 0
        End Function

        ''' <summary>Checks the case of an in-progress work item back in: it goes back to the to-do list.</summary>
        Public Function CheckIn(ByVal rcId As String, ByVal wiId As String, ByVal p3 As Object, Optional ByVal p4 As Boolean = False) As Boolean
            If Not InSession() Then Return False
            If Store.Exec("update es_wi set held=0 where id=@p0 and rcId=@p1 and userId=@p2 and held=1", Val(wiId), rcId, UserId) = 0 Then
                Return Fail(24644, "The case is not checked out: " & rcId)
            End If
            Return True
        End Function

        ''' <summary>
        ''' Withdraws a done work item: the steps it sent on are taken back and it is to do again. When one of those
        ''' steps is done already it returns False with no error.
        ''' </summary>
        Public Function Undo(ByVal wiId As String, ByVal p2 As Object, ByVal p3 As Object, ByVal p4 As Boolean, ByVal p5 As String, ByVal p6 As Boolean, ByVal p7 As Object) As Boolean
            If Not InSession() Then Return False
            Dim r As DataRow = OwnWi(wiId)
            If r Is Nothing Then Return False
            If r("state") <> 2 OrElse NextDone(r("id")) Then Return False
            Store.Exec("delete from es_wi where prevWiId=@p0", r("id"))
            Store.Exec("update es_wi set state=1, comDate=null, comBy=0 where id=@p0", r("id"))
            Return True
        End Function

        ''' <summary>
        ''' Deletes a work item with the steps it sent on, and its process when no step is left. When one of those
        ''' steps is done already it returns False with no error.
        ''' </summary>
        Public Function RepearWorkItem(ByVal wiId As String, ByVal p2 As Boolean, Optional ByVal p3 As String = "") As Boolean
            If Not InSession() Then Return False
            Dim r As DataRow = OwnWi(wiId)
            If r Is Nothing OrElse NextDone(r("id")) Then Return False
            Store.Exec("delete from es_wi where prevWiId=@p0 or id=@p0", r("id"))
            Store.Exec("delete from es_proc where id=@p0 and not exists (select 1 from es_wi where procId=@p0)", r("procId"))
            Return True
        End Function

        ''' <summary>Gives back a work item that the user took from a shared task (state1 WFISACTIONED).</summary>
        Public Function ReleaseWorkItem(ByVal wiId As String) As Boolean
            If Not InSession() Then Return False
            If Store.Exec("update es_wi set state1=0 where id=@p0 and userId=@p1 and state=1 and state1=@p2", Val(wiId), UserId, CInt(CESEnum_wiState1.WFISACTIONED)) = 0 Then
                Return Fail(24642, "The work item is not taken: " & wiId)
            End If
            Return True
        End Function

        ''' <summary>Deletes the whole process of a work item with all its steps; process administrators only.</summary>
        Public Function DeleteProc(ByVal wiId As String, ByVal p2 As Object, ByVal p3 As Object) As Boolean
            If Not InSession() Then Return False
            If Store.Scalar("select isProcAdmin from es_user where id=@p0", UserId) = 0 Then Return Fail(24643, "Only a process administrator may delete a process.")
            Dim procId As Object = Store.Scalar("select procId from es_wi where id=@p0", Val(wiId))
            If procId Is Nothing Then Return Fail(24641, "No such work item: " & wiId)
            Store.Exec("delete from es_wi where procId=@p0", procId)
            Store.Exec("delete from es_proc where id=@p0", procId)
            Return True
        End Function

        ''' <summary>The count of the messages sent to userId after since; text gets them, one "from: text" a line.</summary>
        Public Function GetCurrentMsgNum(ByVal userId As Object, ByVal since As Date, ByRef text As String) As Integer
            text = ""
            If Not InSession() Then Return 0
            Dim l As New List(Of String)
            For Each r As DataRow In Store.Query("select fromName, body from es_msg where userId=@p0 and sendTime>@p1 order by sendTime, id", Val(userId), since.ToString("yyyy-MM-dd HH:mm:ss.fff")).Rows
                l.Add(r("fromName") & ": " & r("body"))
            Next
            text = String.Join(vbCrLf, l)
            Return l.Count
        End Function
    End Class

    ''' <summary>The work item lists: to do, done, in progress (checked out).</summary>
    Public Class ESWorkItems
        Inherits EngineObject

        ' The columns a list may show (the c entries of the fields XML) and the system columns after them.
        Friend Shared ReadOnly m_cols As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
            {"tName", "t.name"}, {"CreByName", "coalesce(c.name,'')"}, {"CreDate", "w.creDate"}, {"wiDesc", "w.wiDesc"},
            {"dlDate", "w.dlDate"}, {"ComDate", "w.comDate"}, {"ComByName_A", "coalesce(a.name,'')"}}
        Friend Const SysCols As String = "w.id as _wiId, w.rcId as _rcId, w.rtId as _rtId, w.state1 as _state1, w.isFirst as _first, w.dlDate as _dlDate, 0 as _lockState, 0 as _lockDeleteState, 1 as _del"

        Public Sub connect(ByVal state As CESType_ConnState)
            conn(state)
        End Sub

        ''' <summary>
        ''' One page (1-based, pageSize rows; 0: all) of userId's work items in wiState (to do, done or in progress),
        ''' with the columns that flds names (&lt;field&gt;&lt;c fldName="heading"&gt;column&lt;/c&gt;...), headed by
        ''' fldName, then the system columns. ordFld is a heading or column; count gets the number of all rows.
        ''' For done items filter is "all" or "start,end", dates that the completion date lies within.
        ''' </summary>
        Public Function GetList(ByVal userId As Object, Optional ByVal wiState As CESEnum_wiState = CESEnum_wiState.es_wiTodo, Optional ByVal p3 As Object = Nothing,
                                Optional ByVal pageSize As Integer = 0, Optional ByVal page As Integer = 1, Optional ByVal flds As String = "",
                                Optional ByVal ordFld As String = "", Optional ByVal ordType As CESEnum_OrdType = CESEnum_OrdType.OrdType_Asc,
                                Optional ByVal replacerId As Object = Nothing, Optional ByRef count As Integer = 0, Optional ByVal filter As String = "",
                                Optional ByVal p12 As String = "", Optional ByVal p13 As Integer = 0) As IRecordset
            If Not InSession() Then Return Nothing
            Dim sel As New List(Of String), dates As New List(Of String), order As String = ""
            If flds <> "" Then
                Dim doc As New XmlDocument
                doc.LoadXml(flds)
                For Each c As XmlElement In doc.DocumentElement.SelectNodes("c")
                    Dim expr As String = Nothing
                    If Not m_cols.TryGetValue(c.InnerText, expr) Then Continue For
                    Dim head As String = If(c.GetAttribute("fldName") <> "", c.GetAttribute("fldName"), c.InnerText)
                    sel.Add(expr & " as """ & head.Replace("""", "") & """")
                    If c.InnerText.ToLower.EndsWith("date") Then dates.Add(head)
                    If ordFld <> "" AndAlso (head = ordFld OrElse c.InnerText = ordFld) Then order = expr & If(ordType = CESEnum_OrdType.OrdType_Desc, " desc, ", " asc, ")
                Next
            End If
            sel.Add(SysCols)
            Dim where As String = "w.userId=@p0 and " & If(wiState = CESEnum_wiState.wiWorking, "w.state=1 and w.held=1", "w.state=@p1")
            Dim args As New List(Of Object) From {Val(userId), If(wiState = CESEnum_wiState.wiState_done, 2, 1)}
            Dim range As String() = If(filter, "").Split(","c)
            If wiState = CESEnum_wiState.wiState_done AndAlso range.Length = 2 Then
                If IsDate(range(0)) Then where &= " and date(w.comDate)>=@p2" : args.Add(CDate(range(0)).ToString("yyyy-MM-dd"))
                If IsDate(range(1)) Then where &= " and date(w.comDate)<=@p" & args.Count : args.Add(CDate(range(1)).ToString("yyyy-MM-dd"))
            End If
            Dim from As String = " from es_wi w join es_rt t on t.id=w.rtId left join es_user c on c.id=w.creBy left join es_user a on a.id=w.comBy and w.comBy<>w.userId where " & where
            count = CInt(Store.Scalar("select count(*)" & from, args.ToArray()))
            Dim sql As String = "select " & String.Join(", ", sel) & from & " order by " & order & "w.id"
            If pageSize > 0 Then sql &= " limit " & pageSize & " offset " & (Math.Max(page, 1) - 1) * pageSize
            Dim t As DataTable = Store.Query(sql, args.ToArray())
            Return New Recordset(Typed(t, dates))
        End Function

        ''' <summary>A copy of t whose date columns hold DateTime values.</summary>
        Friend Shared Function Typed(ByVal t As DataTable, ByVal dates As List(Of String)) As DataTable
            For Each d As String In dates
                Dim c As DataColumn = t.Columns(d), n As New DataColumn(d & "~", GetType(Date))
                t.Columns.Add(n)
                For Each r As DataRow In t.Rows
                    If Not IsDBNull(r(c)) AndAlso IsDate(r(c)) Then r(n) = CDate(r(c))
                Next
                n.SetOrdinal(c.Ordinal)
                t.Columns.Remove(c)
                n.ColumnName = d
            Next
            Return t
        End Function
    End Class

    Public Class ESWorkItemsClass
        Inherits ESWorkItems
    End Class

    ''' <summary>A process instance, reached through one of its work items.</summary>
    Public Class ESProcInst
        Inherits EngineObject

        Public Sub connect(ByVal state As CESType_ConnState, Optional ByVal localDBKey As String = "")
            conn(state)
        End Sub

        ''' <summary>
        ''' The schedule of wiId's process as xml: &lt;proc id name rtId rcId creDate&gt; with a &lt;wi&gt; for each step
        ''' (id, task, user, state 1 to do / 2 done, creDate, comDate, prevWiId), in order; time gets the server's time.
        ''' </summary>
        Public Function getSchedule(ByVal wiId As String, ByRef xml As String, ByRef time As String, Optional ByVal p4 As Integer = 0) As Boolean
            If Not InSession() Then Return False
            Dim p As DataRow = Store.Row("select p.* from es_proc p join es_wi w on w.procId=p.id where w.id=@p0", Val(wiId))
            If p Is Nothing Then Return Fail(24641, "No such work item: " & wiId)
            Dim doc As New XmlDocument, root As XmlElement = doc.CreateElement("proc")
            doc.AppendChild(root)
            For Each k As String In New String() {"id", "name", "rtId", "rcId", "creDate"}
                root.SetAttribute(k, CStr(p(k)))
            Next
            For Each r As DataRow In Store.Query("select w.id, w.wftId, w.wftName, u.name as userName, w.state, w.creDate, w.comDate, w.prevWiId from es_wi w left join es_user u on u.id=w.userId where w.procId=@p0 order by w.id", p("id")).Rows
                Dim e As XmlElement = doc.CreateElement("wi")
                For Each c As DataColumn In r.Table.Columns
                    e.SetAttribute(c.ColumnName, If(IsDBNull(r(c)), "", CStr(r(c))))
                Next
                root.AppendChild(e)
            Next
            xml = doc.OuterXml
            time = Store.Now()
            Return True
        End Function
    End Class

    Public Class ESNoticeListClass
        Inherits ESNoticeList
    End Class

End Namespace

Namespace ESCommon

    Public Enum CESEnum_FieldType
        ES_iString = 1
        ES_iLong = 3
        ES_iDateTime = 4
    End Enum

    Partial Public Interface IRecordset
        ReadOnly Property BOF As Boolean
        ''' <summary>The column's type: ES_iDateTime for dates, ES_iLong for numbers, else ES_iString.</summary>
        Function FieldType(ByVal i As Integer) As CESEnum_FieldType
    End Interface

    Partial Friend Class Recordset
        Public ReadOnly Property BOF As Boolean Implements IRecordset.BOF
            Get
                Return m_t.Rows.Count = 0
            End Get
        End Property

        Public Function FieldType(ByVal i As Integer) As CESEnum_FieldType Implements IRecordset.FieldType
            Dim t As Type = m_t.Columns(i).DataType
            If t Is GetType(Date) Then Return CESEnum_FieldType.ES_iDateTime
            If t Is GetType(Long) OrElse t Is GetType(Integer) OrElse t Is GetType(Double) Then Return CESEnum_FieldType.ES_iLong
            Return CESEnum_FieldType.ES_iString
        End Function
    End Class

End Namespace
