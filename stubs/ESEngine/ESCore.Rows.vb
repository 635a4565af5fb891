' Stand-in for the engine's ESCore library (continued): the lists of a template's form rows – the tables of a
' template for a task's lists (ESM.getBenchTmpTable), the fields a user may not see (es_tmpacl.fldsHidden), a table's
' rows from the saved cases (es_case/es_casev), with the work items of a task (es_wi) beside them, paged, sorted and
' filtered (ESxlTable.GetData), a list condition over field names (ESxlTables.ReplaceFilterFlds) and the group tree of
' a table's list and tree fields (ESxlTable.GetGrpTree), on the engine stand-in's SQLite store.
Imports ESCommon

Namespace ESCore

    Partial Public Class ESM
        ''' <summary>
        ''' The tables of template rtId, with their fields, for the lists of its task tId (0: its cases or all its work
        ''' items); an unknown task is the error 24681.
        ''' </summary>
        Public Function getBenchTmpTable(ByVal rtId As String, ByVal userId As String, ByVal tId As Integer, ByRef tabs As ESxlTables) As Boolean
            If Not InSession() Then Return False
            tabs = New ESxlTables
            tabs.conn(m_state)
            If Not tabs.GetAll(rtId, "", False) Then Return Fail(tabs.errNumber - vbObjectError, tabs.errDescription)
            ' tId 0 or -1 (the group tree of all cases): no task.
            If tId > 0 AndAlso Store.Scalar("select count(*) from es_wft where rtId=@p0 and id=@p1", rtId, tId) = 0 Then
                Return Fail(24681, "No such task: " & tId)
            End If
            For i As Integer = 1 To tabs.Count
                tabs.Item(i).RtId = rtId
                tabs.Item(i).conn(m_state)
            Next
            Return True
        End Function
    End Class

    Partial Public Class ESxlTables
        ''' <summary>Marks the fields that the template's rights (of userId or one of his roles) hide from him.</summary>
        Public Function setUserAuthData(ByVal rtId As String, ByVal userId As String, ByVal tId As Integer) As Boolean
            If Not InSession() Then Return False
            Dim hidden As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            For Each r As DataRow In Store.Query("select fldsHidden from es_tmpacl where rtId=@p0 and (userId=@p1 or roleId in (select roleId from es_userrole where userId=@p1))", rtId, Val(userId)).Rows
                For Each s As String In CStr(r("fldsHidden")).Split(","c)
                    hidden.Add(s.Trim())
                Next
            Next
            For Each t As ESxlTable In m_items
                t.Hidden = t.Fields.Where(Function(f) hidden.Contains(f.Name) OrElse hidden.Contains("F" & f.Id)).Select(Function(f) f.Name).ToList()
            Next
            Return True
        End Function

        ''' <summary>
        ''' A list condition with the template's fields written [name] (or [table.name]), as SQL over the columns F&lt;id&gt;:
        ''' "[Amount] &gt; 100" gives "F7 &gt; 100". A name that is no field is the error 24692.
        ''' </summary>
        Public Function ReplaceFilterFlds(ByVal cond As String, ByVal p2 As Boolean) As String
            ClearErr()
            Dim bad As String = Nothing
            Dim sql As String = System.Text.RegularExpressions.Regex.Replace(If(cond, ""), "\[([^\]]+)\]",
                Function(m)
                    Dim name As String = m.Groups(1).Value, dot As Integer = name.LastIndexOf("."c)
                    For Each t As ESxlTable In m_items
                        If dot > 0 AndAlso t.Name <> name.Substring(0, dot) Then Continue For
                        Dim f As ESxlField = t.Fields.Find(Function(x) x.Name = name.Substring(dot + 1))
                        If f IsNot Nothing Then Return "F" & f.Id
                    Next
                    If bad Is Nothing Then bad = name
                    Return m.Value
                End Function)
            If bad IsNot Nothing Then Fail(24692, "No such field in the condition: " & bad) : Return ""
            Return sql
        End Function
    End Class

    Partial Public Class ESxlTable
        Public [Alias] As String = ""
        Friend RtId As String = ""
        ''' <summary>The names of the fields hidden from the user (setUserAuthData).</summary>
        Friend Hidden As New List(Of String)

        ''' <summary>
        ''' "from ... where ..." of this table's rows (d: rcId, rn, F&lt;id&gt;...) in the template's cases, with the work
        ''' items (w) of userId at task tid (0: any) in state (wiState_ALL with no task and no work item: the cases alone, with
        ''' CaseCols' joins),
        ''' and t (template), c (creator), a (who did it) for the work item columns.
        ''' </summary>
        Private Function Source(ByVal userId As Object, ByVal rcId As String, ByVal tid As Integer, ByVal state As CESEnum_wiState,
                                ByVal wiId As String, ByVal args As List(Of Object), ByRef withWi As Boolean) As String
            Dim cols As String = String.Concat(Fields.Select(Function(f) ", max(case when v.fldId=" & f.Id & " then v.v end) as F" & f.Id))
            args.Add(Id) : args.Add(RtId)
            Dim s As String = " from (select c.rcId, coalesce(v.rn, 1) as rn" & cols & " from es_case c left join es_casev v on v.rcId=c.rcId and v.tabId=@p0" &
                " where c.rtId=@p1 group by c.rcId, coalesce(v.rn, 1)" & If(style = CESEnum_TabStyle.ESTS_1, "", " having count(v.fldId) > 0") & ") d"
            withWi = tid <> 0 OrElse wiId <> "" OrElse state <> CESEnum_wiState.wiState_ALL
            If withWi Then
                s &= " join es_wi w on w.rcId=cast(d.rcId as text) and w.rtId=@p1 and w.userId=@p" & args.Count
                args.Add(Val(userId))
                If state <> CESEnum_wiState.wiState_ALL Then s &= " and w.state=@p" & args.Count : args.Add(If(state = CESEnum_wiState.wiState_done, 2, 1))
                If tid <> 0 Then s &= " and w.wftId=@p" & args.Count : args.Add(tid)
                If wiId <> "" Then s &= " and w.id=@p" & args.Count : args.Add(Val(wiId))
                s &= " join es_rt t on t.id=w.rtId left join es_user c on c.id=w.creBy left join es_user a on a.id=w.comBy and w.comBy<>w.userId"
            Else
                s &= CaseJoins & " left join es_rtacl g on g.rtId=k.rtId and g.userId=@p" & args.Count
                args.Add(Val(userId))
            End If
            s &= " where 1=1"
            If rcId <> "" Then s &= " and d.rcId=@p" & args.Count : args.Add(Val(rcId))
            Return s
        End Function

        ''' <summary>
        ''' One page (1-based, pageSize rows; 0: all) of this table's rows, headed by the field names: the rows of case rcId
        ''' (""; all), with the work items of userId at task tid in state beside them, or of work item wiId. showFlds
        ''' (&lt;field&gt;&lt;c fldName="heading"&gt;column&lt;/c&gt;…) names the work item columns and where the fields stand
        ''' (datatable). filter (&lt;filter start end&gt;&lt;f id="F&lt;id&gt;" v="value"/&gt;…&lt;/filter&gt;) keeps the rows of those
        ''' values, done or made within those dates; cond is SQL over the fields F&lt;id&gt; (ReplaceFilterFlds). ordFld is a
        ''' heading. hiddenCols gets the hidden fields' headings, recCount the count of all rows. The state1 of the lists is not
        ''' told apart: the pages show both.
        ''' </summary>
        Public Function GetData(ByVal userId As Object, Optional ByVal filter As String = "", Optional ByVal rcId As String = "", Optional ByVal tid As Integer = 0,
                                Optional ByVal pageSize As Integer = 0, Optional ByVal page As Integer = 1, Optional ByVal cond As String = "", Optional ByVal showFlds As String = "",
                                Optional ByVal state As CESEnum_wiState = CESEnum_wiState.wiState_ALL, Optional ByVal state1 As CESEnum_wiState1 = CESEnum_wiState1.wiState1_normal,
                                Optional ByVal wiId As String = "", Optional ByRef hiddenCols As String = "", Optional ByVal ordFld As String = "",
                                Optional ByVal ordType As CESEnum_OrdType = CESEnum_OrdType.OrdType_Asc, Optional ByRef recCount As Integer = 0, Optional ByVal p16 As String = "") As IRecordset
            If Not InSession() Then Return Nothing
            Dim args As New List(Of Object), withWi As Boolean
            Dim from As String = Source(userId, If(rcId, ""), tid, state, If(wiId, ""), args, withWi)
            ' The columns: the work item columns of showFlds, the fields where it says datatable (else after them).
            Dim heads As New List(Of KeyValuePair(Of String, String)), dates As New List(Of String)
            Dim fieldCols = Fields.Select(Function(f) New KeyValuePair(Of String, String)(f.Name, "d.F" & f.Id)).ToList()
            Dim doc As New XmlDocument
            If If(showFlds, "").StartsWith("<") Then doc.LoadXml(showFlds)
            If doc.DocumentElement IsNot Nothing Then
                For Each c As XmlElement In doc.DocumentElement.SelectNodes("c")
                    Dim expr As String = Nothing
                    If c.InnerText.ToLower = "datatable" Then
                        heads.AddRange(fieldCols) : fieldCols.Clear()
                    ElseIf withWi AndAlso ESWorkItems.m_cols.TryGetValue(c.InnerText, expr) Then
                        heads.Add(New KeyValuePair(Of String, String)(If(c.GetAttribute("fldName") <> "", c.GetAttribute("fldName"), c.InnerText), expr))
                        If c.InnerText.ToLower.EndsWith("date") Then dates.Add(heads.Last.Key)
                    End If
                Next
            End If
            heads.AddRange(fieldCols)
            dates.AddRange(Fields.Where(Function(f) f.BaseType = CESEnum_BaseType.ESBT_DATETIME).Select(Function(f) f.Name))
            Dim sel As New List(Of String)
            For Each h In heads
                sel.Add(h.Value & " as """ & h.Key.Replace("""", "") & """")
            Next
            sel.Add(If(withWi, ESWorkItems.SysCols, CaseCols) & ", d.rn as _rn")
            ' The filter: values of the group tree's fields, and the dates.
            If If(filter, "").StartsWith("<") Then
                doc.LoadXml(filter)
                For Each f As XmlElement In doc.DocumentElement.SelectNodes("f")
                    If Fields.Item(f.GetAttribute("id")) Is Nothing Then Continue For
                    from &= " and coalesce(d." & f.GetAttribute("id") & ",'')=@p" & args.Count : args.Add(f.GetAttribute("v"))
                Next
                Dim day As String = If(state = CESEnum_wiState.wiState_done, "date(w.comDate)", "date(w.creDate)")
                If withWi AndAlso IsDate(doc.DocumentElement.GetAttribute("start")) Then from &= " and " & day & ">=@p" & args.Count : args.Add(CDate(doc.DocumentElement.GetAttribute("start")).ToString("yyyy-MM-dd"))
                If withWi AndAlso IsDate(doc.DocumentElement.GetAttribute("end")) Then from &= " and " & day & "<=@p" & args.Count : args.Add(CDate(doc.DocumentElement.GetAttribute("end")).ToString("yyyy-MM-dd"))
            End If
            If Not String.IsNullOrEmpty(cond) Then from &= " and (" & cond & ")"
            Dim order As String = ""
            For Each h In heads
                If h.Key = ordFld Then order = h.Value & If(ordType = CESEnum_OrdType.OrdType_Desc, " desc, ", " asc, ")
            Next
            Dim sql As String = "select " & String.Join(", ", sel) & from & " order by " & order & "d.rcId, d.rn"
            If pageSize > 0 Then sql &= " limit " & pageSize & " offset " & (Math.Max(page, 1) - 1) * pageSize
            Try
                recCount = CInt(Store.Scalar("select count(*)" & from, args.ToArray()))
                hiddenCols = String.Join(",", Hidden)
                Return New Recordset(ESWorkItems.Typed(Store.Query(sql, args.ToArray()), dates))
            Catch ex As SqliteException
                Fail(24693, "The list's condition is not understood: " & ex.Message)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' The group tree of this table: the distinct values of its list and tree fields (columns F&lt;id&gt;, in cell
        ''' order) in the rows of the user's to-do (withFlow 1) or done (2) work items at task taskId, or of all the template's
        ''' cases (0).
        ''' </summary>
        Public Function GetGrpTree(ByVal userId As String, ByVal withFlow As Integer, ByVal taskId As Long, ByRef rest As String, Optional ByVal p5 As Object = Nothing) As IRecordset
            If Not InSession() Then Return Nothing
            rest = ""
            Dim grp = Fields.Where(Function(f) f.stdName <> "").Select(Function(f) "coalesce(d.F" & f.Id & ",'') as F" & f.Id).ToList()
            If grp.Count = 0 Then Return New Recordset(New DataTable)
            Dim args As New List(Of Object), withWi As Boolean
            Dim from As String = Source(userId, "", If(withFlow <> 0, CInt(taskId), 0), CType(withFlow, CESEnum_wiState), "", args, withWi)
            Return New Recordset(Store.Query("select distinct " & String.Join(", ", grp) & from & " order by " & String.Join(", ", Enumerable.Range(1, grp.Count)), args.ToArray()))
        End Function
    End Class

End Namespace
