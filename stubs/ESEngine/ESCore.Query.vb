' Stand-in for the product's COM engine (ESCore): what dataQuery's list of a template's cases shows beside each case
' (its work item, lock and rights), locking, checking and deleting a case, the template rights that the query and export
' pages read, and the fields of a standard list that a filter tests. Works on the stand-in's SQLite store (engine.sql).
Imports ESCommon

Namespace ESCore

    Partial Public Class ESxlTable
        ''' <summary>
        ''' The case columns of GetData's rows when no work items stand beside them (d: the rows, rcId ...): the case's
        ''' last done work item (else its last one) and who did it, its lock, and what may be done with it (g: the user's rights).
        ''' </summary>
        Friend Const CaseCols As String = "d.rcId as _rcId, ifnull(cast(x.wi as text), '') as _wiId, ifnull(w.userId, k.userId) as _lstFiller," &
            " k.locked as _lockState, 0 as _lockDeleteState, ifnull(g.u, 0) as _upd, ifnull(g.d, 0) as _del, case when k.locked=0 then 1 else 0 end as _lock," &
            " case when k.locked<>0 then 1 else 0 end as _unlock, ifnull(w.isFirst, 0) as _first"

        ''' <summary>The joins that CaseCols reads: the case (k), its work item's id (x.wi) and the work item (w); the user's rights (g) follow them.</summary>
        Friend Const CaseJoins As String = " join es_case k on k.rcId=d.rcId" &
            " left join (select rcId, (select id from es_wi i where i.rcId=o.rcId order by i.state=2 desc, i.id desc limit 1) as wi from es_wi o group by rcId) x on x.rcId=cast(d.rcId as text)" &
            " left join es_wi w on w.id=x.wi"
    End Class

    Partial Public Class ESxlTables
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
        ''' <summary>When case rcId was filled (fillDate) and by whom (FillUser, the user's name); GetOne reads them.</summary>
        Friend Sub ReadFill(ByVal rcId As String)
            Dim r As DataRow = Store.Row("select c.creTime, ifnull(u.name, '') as name from es_case c left join es_user u on u.id=c.userId where c.rcId=@p0", Val(rcId))
            fillDate = If(IsDate(r("creTime")), CDate(r("creTime")), Date.Today)
            FillUser = r("name")
        End Sub

        Public fillDate As Date = Date.Today
        Public FillUser As String = ""

        ''' <summary>Locks case rcId for the session's user (lock True), or unlocks it (only its locker may).</summary>
        Public Function openLock(ByVal rcId As String, ByVal lock As Boolean) As Boolean
            If Not InSession() Then Return False
            Dim r As DataRow = Store.Row("select locked, lockBy from es_case where rcId=@p0", Val(rcId))
            If r Is Nothing Then Return Fail(24631, "No such case: " & rcId)
            If lock Then
                If CInt(r("locked")) <> 0 Then Return Fail(24695, "The case is locked already: " & rcId)
                Store.Exec("update es_case set locked=1, lockBy=@p1 where rcId=@p0", Val(rcId), UserId)
            Else
                If CInt(r("locked")) = 0 OrElse CLng(r("lockBy")) <> UserId Then Return Fail(24696, "The case is not locked by you: " & rcId)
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
            If CInt(r("locked")) <> 0 Then Return Fail(24695, "The case is locked: " & rcId)
            Store.Exec("delete from es_casev where rcId=@p0", Val(rcId))
            Store.Exec("delete from es_case where rcId=@p0", Val(rcId))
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
        ''' <summary>The fields of the list that a filter may test: its key (1) and its value (2), both text, and its group (3) when its items have one.</summary>
        Public ReadOnly Property CountListFld As Integer
            Get
                Return If(hasGrp, 3, 2)
            End Get
        End Property

        Public Function ListFld(ByVal i As Integer) As CESType_ListFld
            Return New CESType_ListFld With {.FldId = i, .dispName = ListCols(i - 1), .BaseType = CInt(CESEnum_BaseType.ESBT_STRING)}.Named(i)
        End Function
    End Class

End Namespace
