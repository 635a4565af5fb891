' Stand-in for the product's COM engine (ESCore): the queries of a template's cases (dataQuery), locking a case,
' deleting one, the template rights that the query and export pages read, and the template file for download.
' Works on the stand-in's SQLite store (engine.sql). See /work/notes/getdata-contract.md.
Imports ESCommon

Namespace ESCore

    Partial Public Class ESxlTable
        ''' <summary>The template that the table belongs to (set by ESxlTables.GetAll).</summary>
        Friend RtId As String = ""

        ''' <summary>
        ''' The rows of this table in the saved cases of its template: system columns (_rcId, _wiId: the user's last work item of the case, else its last one, _lstFiller: who it is for,
        ''' _lockState, _lockDeleteState, _upd, _del, _lock, _unlock, _first), then one column per field under the
        ''' field's name. rcId: one case; cond and filter: filter XML (&lt;cond rtfId op1 v1 v2/&gt;, &lt;f id v/&gt;);
        ''' page is 1-based; recCount the count before paging; hiddenCols the fields hidden from the user (es_tmpacl.fldsHidden).
        ''' </summary>
        Friend Function QueryCases(ByVal userId As Object, ByVal filter As String, ByVal rcId As String, ByVal pageSize As Integer, ByVal page As Integer,
                                   ByVal cond As String, ByRef hiddenCols As String, ByVal ordFld As String, ByVal ordType As CESEnum_OrdType, ByRef recCount As Integer) As IRecordset
            ClearErr()
            If Fields.Count = 0 AndAlso Not Store.Scalar("select count(*) from es_rttab where rtId=@p0 and id=@p1", RtId, Id) > 0 Then
                Fail(24630, "No such template table: " & RtId & "/" & Id)
                Return Nothing
            End If
            Dim args As New List(Of Object) From {RtId, Id, Val(userId)}
            Dim piv As New List(Of String), outCols As New List(Of String), seen As New List(Of String)
            Dim hidden As String = "," & String.Join(",", Store.Query("select fldsHidden from es_tmpacl where rtId=@p0 and userId=@p1", RtId, Val(userId)).Rows.Cast(Of DataRow).Select(Function(r) r(0))) & ","
            hiddenCols = ""
            For Each f As ESxlField In Fields
                piv.Add("max(case when v.fldId=" & f.Id & " then v.v end) as F" & f.Id)
                Dim name As String = f.Name.Replace("""", "")
                outCols.Add("F" & f.Id & " as """ & name & """")
                If hidden.Contains("," & f.Name & ",") Then hiddenCols &= If(hiddenCols = "", "", ",") & f.Name
                If name = ordFld Then ordFld = "F" & f.Id
            Next
            Dim joinV As String = If(style = CESEnum_TabStyle.ESTS_1, " left join ", " join ")
            Dim inner As String = "select c.rcId as _rcId, ifnull(cast(w.id as text), '') as _wiId, ifnull(w.userId, c.userId) as _lstFiller, c.locked as _lockState, 0 as _lockDeleteState," &
                " 1 as _upd, 1 as _del, case when c.locked=0 then 1 else 0 end as _lock, case when c.locked<>0 and c.lockBy=@p2 then 1 else 0 end as _unlock," &
                " ifnull(w.isFirst, 0) as _first, v.rn as rn" & If(piv.Count > 0, ", ", "") & String.Join(", ", piv) &
                " from es_case c" & joinV & "es_casev v on v.rcId=c.rcId and v.tabId=@p1" &
                " left join es_wi w on w.id=ifnull((select max(id) from es_wi where rcId=c.rcId and userId=@p2), (select max(id) from es_wi where rcId=c.rcId))" &
                " where c.rtId=@p0" & If(rcId <> "", " and c.rcId=@p3", "") & " group by c.rcId, v.rn"
            If rcId <> "" Then args.Add(Val(rcId))
            Dim where As String = FilterSql(cond, args) & FilterSql(filter, args)
            Dim from As String = " from (" & inner & ") q where 1=1" & where
            recCount = CInt(Store.Scalar("select count(*)" & from, args.ToArray()))
            Dim order As String = If(ordFld <> "" AndAlso (ordFld.StartsWith("F") OrElse ordFld.StartsWith("_")) AndAlso ordFld.All(Function(ch) Char.IsLetterOrDigit(ch) OrElse ch = "_"c),
                                     ordFld & If(ordType = CESEnum_OrdType.OrdType_Desc, " desc, ", " asc, "), "")
            Dim sql As String = "select _rcId, _wiId, _lstFiller, _lockState, _lockDeleteState, _upd, _del, _lock, _unlock, _first" &
                If(outCols.Count > 0, ", ", "") & String.Join(", ", outCols) & from & " order by " & order & "_rcId, rn"
            If pageSize > 0 Then sql &= " limit " & pageSize & " offset " & (Math.Max(page, 1) - 1) * pageSize
            Return New Recordset(Store.Query(sql, args.ToArray()))
        End Function

        ''' <summary>The SQL of filter XML over the fields F&lt;id&gt; (values as parameters); "" when there is none.</summary>
        Private Function FilterSql(ByVal xml As String, ByVal args As List(Of Object)) As String
            If String.IsNullOrEmpty(xml) OrElse Not xml.TrimStart.StartsWith("<") Then Return ""
            Dim doc As New XmlDocument
            doc.LoadXml(xml)
            Dim parts As New List(Of String)
            For Each e As XmlElement In doc.DocumentElement.SelectNodes("cond|f")
                Dim id As String = If(e.Name = "f", e.GetAttribute("id"), e.GetAttribute("rtfId"))
                If Not IsNumeric(id) OrElse Not Fields.Cast(Of ESxlField).Any(Function(x) x.Id = CLng(id)) Then Continue For
                Dim col As String = "F" & CLng(id), p As String = "@p" & args.Count
                Dim op As String = If(e.Name = "f", "=", e.GetAttribute("op1"))
                Dim v1 As String = If(e.Name = "f", e.GetAttribute("v"), e.GetAttribute("v1"))
                Select Case op
                    Case "=", "<>", ">", ">=", "<", "<="
                        parts.Add(col & " " & op & " " & p) : args.Add(Num(v1))
                    Case "like"
                        parts.Add(col & " like " & p) : args.Add("%" & v1 & "%")
                    Case "between"
                        parts.Add(col & " between " & p & " and @p" & (args.Count + 1)) : args.Add(Num(v1)) : args.Add(Num(e.GetAttribute("v2")))
                    Case "is null"
                        parts.Add("ifnull(" & col & ", '') = ''")
                    Case "is not null"
                        parts.Add("ifnull(" & col & ", '') <> ''")
                End Select
            Next
            If parts.Count = 0 Then Return ""
            Return " and (" & String.Join(If(doc.DocumentElement.GetAttribute("op") = "or", " or ", " and "), parts) & ")"
        End Function

        Private Shared Function Num(ByVal v As String) As Object
            If IsNumeric(v) Then Return CDbl(v)
            Return v
        End Function
    End Class

    Partial Public Class ESxlTables
        ''' <summary>The filter XML with each condition's field found by its name where it has no id.</summary>
        Friend Function FilterFlds(ByVal cond As String) As String
            ClearErr()
            If String.IsNullOrEmpty(cond) Then Return ""
            Dim doc As New XmlDocument
            Try
                doc.LoadXml(cond)
            Catch ex As XmlException
                Fail(24691, "The filter is not valid: " & ex.Message)
                Return ""
            End Try
            For Each e As XmlElement In doc.DocumentElement.SelectNodes("cond[not(@rtfId) or @rtfId='']")
                For Each t As ESxlTable In m_items
                    For Each f As ESxlField In t.Fields
                        If f.Name = e.GetAttribute("rtfName") Then e.SetAttribute("rtfId", f.Id)
                    Next
                Next
            Next
            Return doc.OuterXml
        End Function

        ''' <summary>Whether userId may see (es_rtacl, or a right in es_tmpacl) and export (es_tmpacl.export) template rtId's cases.</summary>
        Public Function canExportRep(ByVal userId As String, ByVal rtId As String, ByRef canView As Boolean, ByRef canExport As Boolean, ByVal p5 As Boolean) As Boolean
            ClearErr()
            canView = Store.Scalar("select count(*) from es_rtacl where rtId=@p0 and userId=@p1", rtId, Val(userId)) > 0 OrElse
                      Store.Scalar("select count(*) from es_tmpacl where rtId=@p0 and userId=@p1 and r<>0", rtId, Val(userId)) > 0
            canExport = Store.Scalar("select count(*) from es_tmpacl where rtId=@p0 and userId=@p1 and export<>0", rtId, Val(userId)) > 0
            Return True
        End Function
    End Class

    Partial Public Class ESRepCase
        ''' <summary>Locks case rcId for the session's user (lock True), or unlocks it (only its locker may).</summary>
        Public Function openLock(ByVal rcId As String, ByVal lock As Boolean) As Boolean
            If Not InSession() Then Return False
            Dim r As DataRow = Store.Row("select locked, lockBy from es_case where rcId=@p0", Val(rcId))
            If r Is Nothing Then Return Fail(24631, "No such case: " & rcId)
            If lock Then
                If CInt(r("locked")) <> 0 Then Return Fail(24692, "The case is locked already: " & rcId)
                Store.Exec("update es_case set locked=1, lockBy=@p1 where rcId=@p0", Val(rcId), UserId)
            Else
                If CInt(r("locked")) = 0 OrElse CLng(r("lockBy")) <> UserId Then Return Fail(24693, "The case is not locked by you: " & rcId)
                Store.Exec("update es_case set locked=0, lockBy=0 where rcId=@p0", Val(rcId))
            End If
            Return True
        End Function
        ''' <summary>
        ''' The state of case rcId: checkedOut when a work item of it is checked out (held), fullName its template's name and
        ''' number, desc what a log says of it, writable False when another user holds its lock.
        ''' </summary>
        Friend Function CaseState(ByVal rcId As String, ByRef checkedOut As Boolean, ByRef fullName As String, ByRef desc As String, ByVal userId As String, ByRef writable As Boolean) As Boolean
            If Not InSession() Then Return False
            Dim r As DataRow = Store.Row("select c.locked, c.lockBy, t.name from es_case c join es_rt t on t.id=c.rtId where c.rcId=@p0", Val(rcId))
            If r Is Nothing Then Return Fail(24631, "No such case: " & rcId)
            checkedOut = Store.Scalar("select count(*) from es_wi where rcId=@p0 and held<>0", rcId) > 0
            fullName = r("name") & " " & rcId
            desc = fullName
            writable = CInt(r("locked")) = 0 OrElse CLng(r("lockBy")) = Val(userId)
            Return True
        End Function
    End Class

    Partial Public Class ESM
        ''' <summary>Deletes case rcId of template rtId with its values (a locked case stays).</summary>
        Friend Function DeleteCase(ByVal rcId As String, ByVal rtId As String) As Boolean
            If Not InSession() Then Return False
            Dim r As DataRow = Store.Row("select locked from es_case where rcId=@p0 and rtId=@p1", Val(rcId), rtId)
            If r Is Nothing Then Return Fail(24631, "No such case: " & rcId)
            If CInt(r("locked")) <> 0 Then Return Fail(24692, "The case is locked: " & rcId)
            Store.Exec("delete from es_casev where rcId=@p0", Val(rcId))
            Store.Exec("delete from es_case where rcId=@p0", Val(rcId))
            Return True
        End Function
    End Class

    Partial Public Class ESM
        ''' <summary>The tables of template rtId (the query pages' "bench" tables).</summary>
        Friend Function BenchTables(ByVal rtId As String, ByRef tabs As ESxlTables) As Boolean
            If Not InSession() Then Return False
            tabs = New ESxlTables
            tabs.conn(m_state)
            If tabs.GetAll(rtId, "", False) Then Return True
            Return Fail(tabs.errNumber - vbObjectError, tabs.errDescription)
        End Function
    End Class

    Partial Public Class ESxlTables
        ''' <summary>The user's rights on the tables: GetData leaves the fields hidden from him out of hiddenCols.</summary>
        Friend Function UserAuthData(ByVal rtId As String, ByVal userId As String) As Boolean
            ClearErr()
            Return True
        End Function
    End Class

    ''' <summary>The rights of users on templates (es_tmpacl).</summary>
    Public Class ESACMgrClass
        Inherits EngineObject

        Public Sub connect(ByVal state As CESType_ConnState)
            conn(state)
        End Sub

        ''' <summary>allow: userId may export template rtId's cases (es_tmpacl.export); allowAll: and all of them (no read scope).</summary>
        Public Function UserTmpAcl(ByVal userId As String, ByVal rtId As String, ByRef allow As Boolean, ByRef allowAll As Boolean, ByVal p5 As Boolean, ByVal p6 As Boolean) As Boolean
            ClearErr()
            Dim r As DataRow = Store.Row("select export, readScope from es_tmpacl where rtId=@p0 and userId=@p1 order by export desc", rtId, Val(userId))
            allow = r IsNot Nothing AndAlso CInt(r("export")) <> 0
            allowAll = allow AndAlso CStr(r("readScope")) = ""
            Return True
        End Function
    End Class

    Partial Public Structure CESType_StdDs
        ''' <summary>The list's data table: its name and id.</summary>
        Public dtName As String
        Public dtId As Integer
    End Structure

    Partial Public Structure CESType_ListFld
        Public dispName As String
        Public BaseType As Integer
    End Structure

    Partial Public Class ESStdList
        ''' <summary>The fields of the list that a filter may test: its key (1) and its value (2), both text.</summary>
        Public ReadOnly Property CountListFld As Integer
            Get
                Return 2
            End Get
        End Property

        Public Function ListFld(ByVal i As Integer) As CESType_ListFld
            Return New CESType_ListFld With {.FldId = i, .dispName = If(i = 1, "k", "v"), .BaseType = CInt(CESEnum_BaseType.ESBT_STRING)}
        End Function
    End Class

End Namespace
