' Stand-in for the engine's ESCore library, its forms part: a template's content (sheets, tables, fields, properties,
' pre-save rules, standard lists and trees), the per-session local tables of an open workbook (T<tableId>, one row per
' table row, keyed by the book's kk) and cases (CaseSave), on the engine stand-in's SQLite store (see ESCommon.vb and
' the es_rt*/es_std*/es_case* tables of engine.sql).
Imports ESCommon

Namespace ESCore

    ''' <summary>A template's properties (es_rtprop; a template without a row there has the defaults).</summary>
    Public Class CESType_TmpProp
        Public webfillable As Boolean = True
        Public canDownLoad As Boolean
        Public PopWinOnSave As Boolean
        Public PromptNext As Boolean
        Public PromptPrint As Integer
        Public noPromptAfterSave As Boolean
    End Class

    Partial Public Class ESTmp
        Public Prop As New CESType_TmpProp

        Private Sub LoadProp(ByVal id As String)
            rtId = id
            Prop = New CESType_TmpProp
            Dim r As DataRow = Store.Row("select * from es_rtprop where rtId=@p0", id)
            If r Is Nothing Then Return
            Prop.webfillable = CLng(r("webfillable")) <> 0
            Prop.canDownLoad = CLng(r("canDownLoad")) <> 0
            Prop.PopWinOnSave = CLng(r("popWinOnSave")) <> 0
            Prop.PromptNext = CLng(r("promptNext")) <> 0
            Prop.PromptPrint = CInt(r("promptPrint"))
            Prop.noPromptAfterSave = CLng(r("noPromptAfterSave")) <> 0
        End Sub

        ''' <summary>The stand-in keeps no copy of templates in the local database: the caller reads the store.</summary>
        Public Function GetOne_Local(ByVal rtId As String, ByVal localDBKey As String) As Boolean
            Return False
        End Function

        Public Function GetProp_Local(ByVal localDBKey As String, ByVal rtId As String) As Boolean
            Return False
        End Function
    End Class

    Partial Public Class ESxlField
        Public Name As String = ""
        Public TabId As Integer
        Public r As Integer
        Public c As Integer
        Public NotNull As Boolean
    End Class

    Partial Public Class ESxlTable
        Public Name As String = ""
        Public Sheet As Integer

        ''' <summary>The local table's name: T, the table id and the template's (table ids are counted per template).</summary>
        Public ReadOnly Property LocalName As String
            Get
                Return "T" & Id & "_" & Text.RegularExpressions.Regex.Replace(RtId, "\W", "_")
            End Get
        End Property

        ''' <summary>Book kk's rows (@p0) of the local table, a number field's value a number, or none (null) when it holds none.</summary>
        Friend ReadOnly Property LocalRows As String
            Get
                Return "(select rn" & String.Concat(Fields.Select(Function(f) ", " & If(f.BaseType = CESEnum_BaseType.ESBT_NUMBER,
                    "case when typeof(F" & f.Id & ") in ('integer', 'real') then F" & f.Id & " end", "F" & f.Id) & " as F" & f.Id)) &
                    " from " & LocalName & " where kk=@p0)"
            End Get
        End Property
    End Class

    Partial Public Class ESxlTables
        ''' <summary>The names of the template's sheets, by number (what GetAll read).</summary>
        Public ReadOnly SheetNames As New SortedDictionary(Of Integer, String)

        ''' <summary>The tables of template rtId with their fields; with a local database key, makes its tables there too.</summary>
        Public Function GetAll(ByVal rtId As String, ByVal localDBKey As String, ByVal p3 As Boolean) As Boolean
            ClearErr()
            m_items.Clear()
            SheetNames.Clear()
            For Each r As DataRow In Store.Query("select no, name from es_rtsheet where rtId=@p0", rtId).Rows
                SheetNames(CInt(r("no"))) = r("name")
            Next
            For Each r As DataRow In Store.Query("select * from es_rttab where rtId=@p0 order by id", rtId).Rows
                Dim t As New ESxlTable With {.Id = CInt(r("id")), .RtId = rtId, .Name = r("name"), .Sheet = CInt(r("sheet")), .style = CInt(r("style"))}
                For Each f As DataRow In Store.Query("select f.*, ifnull(s.stdType, 0) as std, ifnull(d.opCond, '') as opCond from es_rtfld f left join es_std s on s.name=f.stdName left join es_rtdyn d on d.rtId=f.rtId and d.fldId=f.id where f.rtId=@p0 and f.tabId=@p1 order by f.r, f.c", rtId, t.Id).Rows
                    Dim x As New ESxlField With {.Id = CLng(f("id")), .TabId = t.Id, .Name = f("name"), .BaseType = CInt(f("baseType")),
                                 .r = CInt(f("r")), .c = CInt(f("c")), .stdName = f("stdName"), .stdType = CInt(f("std")), .NotNull = CLng(f("required")) <> 0,
                                 .ScopeOfFpMatch = CInt(f("fpScope")), .RtfIdForFpMatch = CInt(f("fpFld")), .FpSign = CLng(f("fpSign")) <> 0, .opCondSpec = f("opCond")}
                    x.ReadLink(f, t.Sheet) : x.Formula = f("formula")
                    t.Fields.Add(x)
                Next
                m_items.Add(t)
            Next
            If m_items.Count = 0 Then Return Fail(24630, "No such template, or it has no tables: " & rtId)
            If p3 AndAlso Not String.IsNullOrEmpty(localDBKey) Then
                Using c As SqliteConnection = Store.OpenLocal(localDBKey)
                    For Each t As ESxlTable In m_items
                        Dim cols As New List(Of String) From {"kk TEXT NOT NULL", "rn INTEGER"}
                        For Each f As ESxlField In t.Fields
                            cols.Add("F" & f.Id & If(f.BaseType = CESEnum_BaseType.ESBT_NUMBER, " NUMERIC", " TEXT"))
                        Next
                        Store.Command(c, "create table if not exists " & t.LocalName & " (" & String.Join(", ", cols) & ")", New Object() {}).ExecuteNonQuery()
                    Next
                End Using
            End If
            Return True
        End Function
    End Class

    Partial Public Class ESM
        ''' <summary>
        ''' Puts a workbook into the local tables under kk: case rcId's rows, or for a new case ("") one empty row of each
        ''' one-row table.
        ''' </summary>
        Public Function OpenCase(ByVal kk As String, ByVal rtId As String, ByRef rcId As String, Optional ByVal wiId As String = "",
                                 Optional ByRef wftId As String = "", Optional ByRef wftName As String = "") As Boolean
            If Not InSession() Then Return False
            If wiId <> "" Then
                ' One of the user's work items: to do, or done (the done list opens it to read; its save is refused).
                Dim wi As DataRow = Store.Row("select wftId, wftName, rcId from es_wi where id=@p0 and rtId=@p1 and userId=@p2 and state in (1, 2)", Val(wiId), rtId, UserId)
                If wi Is Nothing Then Return Fail(24575, "The work item is not on your lists: " & wiId)
                rcId = CStr(wi("rcId"))
                wftId = CStr(wi("wftId"))
                wftName = wi("wftName")
            End If
            Dim ts As New ESxlTables
            If Not ts.GetAll(rtId, m_localKey, True) Then Return Fail(ts.errNumber - vbObjectError, ts.errDescription)
            If rcId <> "" AndAlso Store.Scalar("select count(*) from es_case where rcId=@p0 and rtId=@p1", Val(rcId), rtId) = 0 Then
                Return Fail(24631, "No such case: " & rcId)
            End If
            Using c As SqliteConnection = Store.OpenLocal(m_localKey), tr As SqliteTransaction = c.BeginTransaction()
                For i As Integer = 1 To ts.Count
                    Dim t As ESxlTable = ts.Item(i)
                    Store.Command(c, "delete from " & t.LocalName & " where kk=@p0", {kk}).ExecuteNonQuery()
                    Dim rows As New SortedDictionary(Of Integer, Dictionary(Of Long, Object))
                    If t.style = CESEnum_TabStyle.ESTS_1 Then rows(1) = New Dictionary(Of Long, Object)
                    If rcId <> "" Then
                        For Each r As DataRow In Store.Query("select rn, fldId, v from es_casev where rcId=@p0 and tabId=@p1", Val(rcId), t.Id).Rows
                            If Not rows.ContainsKey(CInt(r("rn"))) Then rows(CInt(r("rn"))) = New Dictionary(Of Long, Object)
                            rows(CInt(r("rn")))(CLng(r("fldId"))) = r("v")
                        Next
                    End If
                    For Each row In rows
                        Dim names As New List(Of String) From {"kk", "rn"}, args As New List(Of Object) From {kk, row.Key}
                        For Each v In row.Value
                            names.Add("F" & v.Key)
                            args.Add(v.Value)
                        Next
                        Dim marks = Enumerable.Range(0, args.Count).Select(Function(n) "@p" & n)
                        Store.Command(c, "insert into " & t.LocalName & " (" & String.Join(",", names) & ") values (" & String.Join(",", marks) & ")", args.ToArray()).ExecuteNonQuery()
                    Next
                Next
                tr.Commit()
            End Using
            If rcId <> "" Then CopyLinksAndPics(kk, rcId, False)
            Return True
        End Function

        ''' <summary>
        ''' Saves the workbook held in the local tables under kk as case rcId of template rtId (a new case when isNew: rcId
        ''' and updId get its id), once each of the template's rules holds for every row of its table; else the error
        ''' 24680 with the rule's message.
        ''' </summary>
        Public Function CaseSave(ByVal kk As String, ByVal rtId As String, ByRef rcId As String, ByRef isNew As Boolean, ByVal wiId As String,
                                 ByVal wftId As Object, ByVal wftName As String, ByVal tempWi As Boolean, ByVal p9 As Integer,
                                 ByVal nextWftsIn As String, ByVal p11 As Object, ByRef nextWfts As String, ByVal p13 As Boolean,
                                 ByRef prompt As String, ByRef updId As String, ByVal p16 As Object, ByVal p17 As Boolean,
                                 ByVal p18 As String, ByVal wiReadOnly As Boolean) As Boolean
            If Not InSession() Then Return False
            Dim ts As New ESxlTables
            If Not ts.GetAll(rtId, m_localKey, True) Then Return Fail(ts.errNumber - vbObjectError, ts.errDescription)
            Dim rows As New List(Of Object())
            Using c As SqliteConnection = Store.OpenLocal(m_localKey)
                If Not tempWi Then
                    For Each rule As DataRow In Store.Query("select tabId, cond, msg from es_rule where rtId=@p0 order by id", rtId).Rows
                        Dim sql As String = "select count(*) from " & ts.Item("T" & CStr(rule("tabId"))).LocalRows & " where not coalesce((" & rule("cond") & "), 0)"
                        If CLng(Store.Command(c, sql, {kk}).ExecuteScalar()) > 0 Then Return Fail(24680, rule("msg"))
                    Next
                End If
                For i As Integer = 1 To ts.Count
                    Dim t As ESxlTable = ts.Item(i)
                    Using r As SqliteDataReader = Store.Command(c, "select * from " & t.LocalRows & " order by rn", {kk}).ExecuteReader()
                        Dim rn As Integer = 0
                        While r.Read()
                            rn += 1
                            For Each f As ESxlField In t.Fields
                                Dim v As Object = r("F" & f.Id)
                                If Not IsDBNull(v) AndAlso CStr(v) <> "" Then rows.Add({t.Id, rn, f.Id, v})
                            Next
                        End While
                    End Using
                Next
            End Using
            Dim sends As New List(Of Object())
            If wiId <> "" AndAlso Not tempWi Then
                If Not WorkItemToDo(wiId) Then Return False
                For Each item As String In Split(If(nextWftsIn, ""), "|")
                    If item = "" Then Continue For
                    Dim tId As String = Split(item, "-")(0), users As String = Mid(item, Len(tId) + 2)
                    Dim task As DataRow = Store.Row("select id, name from es_wft where rtId=@p0 and id=@p1", rtId, Val(tId))
                    If task Is Nothing Then Return Fail(24681, "No such task: " & tId)
                    For Each u As String In Split(users, ",")
                        Dim user As Object = Store.Scalar("select id from es_user where login=@p0 or cast(id as text)=@p0", Trim(u))
                        If user Is Nothing Then Return Fail(24682, "Choose who does the task " & task("name") & ".")
                        sends.Add({task("id"), task("name"), user})
                    Next
                Next
            End If
            Dim first As DataRow = If(isNew, Store.Row("select id, name from es_wft where rtId=@p0 order by id limit 1", rtId), Nothing)
            Using c As SqliteConnection = Store.Open(), tr As SqliteTransaction = c.BeginTransaction()
                If isNew Then
                    Store.Command(c, "insert into es_case (rtId, userId, creTime, updTime) values (@p0,@p1,@p2,@p2)", {rtId, UserId, Store.Now()}).ExecuteNonQuery()
                    rcId = CStr(Store.Command(c, "select last_insert_rowid()", {}).ExecuteScalar())
                Else
                    If Store.Command(c, "update es_case set updTime=@p0 where rcId=@p1 and rtId=@p2", {Store.Now(), Val(rcId), rtId}).ExecuteNonQuery() = 0 Then
                        Return Fail(24631, "No such case: " & rcId)
                    End If
                    Store.Command(c, "delete from es_casev where rcId=@p0", {Val(rcId)}).ExecuteNonQuery()
                End If
                ' A new case of a template with a process becomes a work item of its first task on the saver's to-do list; a
                ' step that is sent on is done, and each next task a work item of whom it was sent to.
                ' A new process is a process instance (es_proc) whose first step has isFirst 2.
                Dim procId As Object = 0
                If first IsNot Nothing Then
                    sends.Add({first("id"), first("name"), UserId})
                    Store.Command(c, "insert into es_proc (rtId, rcId, name, creBy, creDate) values (@p0,@p1,@p2,@p3,@p4)", {rtId, rcId, first("name"), UserId, Store.Now()}).ExecuteNonQuery()
                    procId = Store.Command(c, "select last_insert_rowid()", {}).ExecuteScalar()
                End If
                If wiId <> "" AndAlso Not tempWi Then
                    Store.Command(c, "update es_wi set state=2, comDate=@p1, comBy=@p2 where id=@p0", {Val(wiId), Store.Now(), UserId}).ExecuteNonQuery()
                    procId = Store.Command(c, "select procId from es_wi where id=@p0", {Val(wiId)}).ExecuteScalar()
                End If
                For Each s As Object() In sends
                    Store.Command(c, "insert into es_wi (rtId, wftId, wftName, userId, state, rcId, procId, prevWiId, creBy, creDate, isFirst) values (@p0,@p1,@p2,@p3,1,@p4,@p5,@p6,@p7,@p8,@p9)",
                                  {rtId, s(0), s(1), s(2), rcId, procId, Val(wiId), UserId, Store.Now(), If(s Is sends(0) AndAlso first IsNot Nothing, 2, 0)}).ExecuteNonQuery()
                    SendMsg(c, s(2), rtId, s(1))
                Next
                For Each v In rows
                    Store.Command(c, "insert into es_casev (rcId, tabId, rn, fldId, v) values (@p0,@p1,@p2,@p3,@p4)", {Val(rcId), v(0), v(1), v(2), v(3)}).ExecuteNonQuery()
                Next
                tr.Commit()
            End Using
            CopyLinksAndPics(kk, rcId, True)
            isNew = False
            updId = rcId
            prompt = ""
            nextWfts = ""
            Return True
        End Function

        ''' <summary>True when work item wiId is still on a to-do list; else the error 24575.</summary>
        Private Function WorkItemToDo(ByVal wiId As String) As Boolean
            If Store.Scalar("select count(*) from es_wi where id=@p0 and state=1", Val(wiId)) > 0 Then Return True
            Return Fail(24575, "The work item has been done already: " & wiId)
        End Function

        ''' <summary>Leaves user toId (when he is not the user) a message from the user that template rtId's task has come to him.</summary>
        Private Sub SendMsg(ByVal c As SqliteConnection, ByVal toId As Object, ByVal rtId As String, ByVal task As Object)
            Store.Command(c, "insert into es_msg (userId, fromName, body, sendTime) select @p0, u.name, r.name || ' - ' || @p3, @p4 from es_user u, es_rt r where u.id=@p1 and r.id=@p2 and @p0<>@p1",
                          {toId, UserId, rtId, task, DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff")}).ExecuteNonQuery()
        End Sub

        ''' <summary>ok: work item wiId of case rcId may still be saved (it is to do).</summary>
        Public Function checkoutState(ByVal rcId As String, ByVal wiId As String, ByVal sesId As String, ByRef ok As Boolean) As Boolean
            If Not InSession() Then Return False
            ok = WorkItemToDo(wiId)
            ClearErr()
            Return True
        End Function

        ''' <summary>The tasks that the step wftId of template rtId may go on to: &lt;Tasks&gt;&lt;Task Id Name Roles Depts ExceptCom AssignedUsers/&gt;, or "" at the end.</summary>
        Public Function CheckNextWfts(ByVal kk As String, ByVal rtId As String, ByVal rcId As String, ByVal piId As String, ByVal wftId As String, ByRef xml As String) As Boolean
            If Not InSession() Then Return False
            xml = ""
            Dim cur As DataRow = Store.Row("select nextIds from es_wft where rtId=@p0 and id=@p1", rtId, Val(wftId))
            If cur Is Nothing OrElse cur("nextIds") = "" Then Return True
            Dim d As New XmlDocument
            Dim root As XmlElement = d.AppendChild(d.CreateElement("Tasks"))
            For Each id As String In Split(cur("nextIds"), ",")
                Dim t As DataRow = Store.Row("select * from es_wft where rtId=@p0 and id=@p1", rtId, Val(id))
                If t Is Nothing Then Continue For
                Dim e As XmlElement = root.AppendChild(d.CreateElement("Task"))
                e.SetAttribute("Id", t("id"))
                e.SetAttribute("Name", t("name"))
                e.SetAttribute("Roles", t("roles"))
                e.SetAttribute("Depts", t("depts"))
                e.SetAttribute("ExceptCom", "")
                ' The task's users: those of its departments that hold one of its roles (either may be left empty, not both).
                e.SetAttribute("AssignedUsers", Store.Scalar("select ifnull(group_concat(id), '') from (select id from es_user where (@p0<>'' or @p1<>'') and " &
                    "(@p0='' or instr(',' || @p0 || ',', ',' || deptId || ',') > 0) and (@p1='' or id in (select userId from es_userrole where " &
                    "instr(',' || @p1 || ',', ',' || roleId || ',') > 0)) order by id)", t("depts"), t("roles")))
            Next
            xml = d.OuterXml
            Return True
        End Function

        ''' <summary>Sends work item wiId back: it is done, and the step before it is on its doer's to-do list again.</summary>
        Public Function BackWorkItem(ByVal wiId As String, ByVal p2 As String, ByVal rcId As String, ByVal rtId As String, ByVal kk As String,
                                     ByVal saveData As Boolean, ByRef prompt As String) As Boolean
            If Not InSession() OrElse Not WorkItemToDo(wiId) Then Return False
            Dim prev As DataRow = Store.Row("select p.* from es_wi w join es_wi p on p.id=w.prevWiId where w.id=@p0", Val(wiId))
            If prev Is Nothing Then Return Fail(24683, "The work item has no step before it to go back to.")
            Using c As SqliteConnection = Store.Open(), tr As SqliteTransaction = c.BeginTransaction()
                Store.Command(c, "update es_wi set state=2, comDate=@p1, comBy=@p2 where id=@p0", {Val(wiId), Store.Now(), UserId}).ExecuteNonQuery()
                Store.Command(c, "insert into es_wi (rtId, wftId, wftName, userId, state, rcId, procId, prevWiId, creBy, creDate, isFirst, state1) values (@p0,@p1,@p2,@p3,1,@p4,@p5,@p6,@p7,@p8,@p9,2)",
                              {rtId, prev("wftId"), prev("wftName"), prev("userId"), prev("rcId"), prev("procId"), prev("prevWiId"), UserId, Store.Now(), prev("isFirst")}).ExecuteNonQuery()
                SendMsg(c, prev("userId"), rtId, prev("wftName"))
                tr.Commit()
            End Using
            prompt = ""
            Return True
        End Function
    End Class

End Namespace
