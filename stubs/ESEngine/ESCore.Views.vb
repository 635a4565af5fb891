' Stand-in for the engine's ESCore library (continued): saved query views (ESQry), on the engine stand-in's SQLite
' store (es_view over the saved cases es_case/es_casev and the template's fields es_rtfld; see engine.sql).
Imports ESCommon

Namespace ESCore

    Partial Public Class ESQry
        Private m_view As DataRow

        Public ReadOnly Property Name As String
            Get
                Return If(m_view Is Nothing, "", CStr(m_view("name")))
            End Get
        End Property

        Public ReadOnly Property bExport As Boolean
            Get
                Return m_view IsNot Nothing AndAlso CLng(m_view("bExport")) <> 0
            End Get
        End Property

        ''' <summary>Loads view viewId when userId may see it; else the error 24633.</summary>
        Public Function GetOne(ByVal refType As Short, ByVal viewId As String, ByVal userId As String, ByVal p4 As Boolean) As Boolean
            ClearErr()
            Dim t As DataTable = Store.Query("select * from es_view where id=@p0 and userId in (0, @p1)", Val(viewId), Val(userId))
            m_view = If(t.Rows.Count = 0, Nothing, t.Rows(0))
            If m_view Is Nothing Then Return Fail(24633, "No such view: " & viewId)
            Return True
        End Function

        ''' <summary>
        ''' One page (1-based, pageSize rows; 0: all) of the view's rows: a row of its table in each saved case of the
        ''' template, a column per field (headed by its name), then _rcId; ordered by the column ordFld (a number field's as
        ''' numbers). recNum gets the number of all rows.
        ''' </summary>
        Public Function GetData(ByVal viewId As String, ByVal pageSize As Integer, ByVal page As Integer, ByVal filter As String, ByVal grpFilter As String,
                                ByVal p6 As Boolean, ByRef viewFrom As String, ByVal ordFld As String, ByVal ordBy As CESEnum_OrdType, ByRef recNum As Long,
                                ByVal p11 As String, ByVal p12 As Integer) As IRecordset
            If m_view Is Nothing OrElse CStr(m_view("id")) <> CStr(Val(viewId)) Then
                If Not GetOne(1, viewId, m_state.userId, False) Then Return Nothing
            End If
            ClearErr()
            Dim rtId As String = m_view("rtId"), tabId As Long = m_view("tabId")
            Dim sel As New List(Of String), order As String = ""
            For Each f As DataRow In Store.Query("select id, name, baseType from es_rtfld where rtId=@p0 and tabId=@p1 order by id", rtId, tabId).Rows
                Dim expr As String = "(select v from es_casev v where v.rcId=r.rcId and v.tabId=r.tabId and v.rn=r.rn and v.fldId=" & CLng(f("id")) & ")"
                sel.Add(expr & " as """ & CStr(f("name")).Replace("""", "") & """")
                Dim key As String = If(CInt(f("baseType")) = CESEnum_BaseType.ESBT_NUMBER, "cast(" & expr & " as real)", expr)
                If ordFld = CStr(f("name")) Then order = key & If(ordBy = CESEnum_OrdType.OrdType_Desc, " desc, ", " asc, ")
            Next
            Dim from As String = " from (select distinct v.rcId, v.tabId, v.rn from es_casev v join es_case c on c.rcId=v.rcId where c.rtId=@p0 and v.tabId=@p1) r"
            recNum = CLng(Store.Scalar("select count(*)" & from, rtId, tabId))
            Dim sql As String = "select " & String.Join(", ", sel) & If(sel.Count > 0, ", ", "") & "r.rcId as _rcId" & from & " order by " & order & "r.rcId, r.rn"
            If pageSize > 0 Then sql &= " limit " & pageSize & " offset " & (Math.Max(page, 1) - 1) * pageSize
            Return New Recordset(Store.Query(sql, rtId, tabId))
        End Function
    End Class

End Namespace
