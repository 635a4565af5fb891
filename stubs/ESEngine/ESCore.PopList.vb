' Stand-in for the product's COM engine (ESCore): what the list picker (popupList) reads of a standard list: its items
' page by page with the search text, the data filter and the group picked, and its groups. A list's columns are the
' items' key (k), value (v) and group (fk, kept in es_stdval's fk column: a list whose items have one is grouped).
Imports ESCommon

Namespace ESCore

    Partial Public Structure CESType_ListFld
        Public FldName As String
        Public RealName As String
        Public Hidden As Boolean
        Public isReturnText As Boolean
        Public isGrp As Boolean
        Public TreeId As Integer
        Public TreeFldId As Integer

        ''' <summary>This field as list column i (1-based) names it: the value is the text a pick returns, the group groups.</summary>
        Friend Function Named(ByVal i As Integer) As CESType_ListFld
            FldName = dispName : RealName = dispName
            isReturnText = (i = 2) : isGrp = (i = 3)
            Return Me
        End Function
    End Structure

    Partial Public Class ESStdList
        Friend Shared ReadOnly ListCols As String() = {"k", "v", "fk"}

        ''' <summary>The list's query spec: the store's lists are their items, so there is none.</summary>
        Public ReadOnly Property expSpec As String
            Get
                Return ""
            End Get
        End Property

        ''' <summary>Whether the picker waits for a filter before it shows items: the store's lists show them at once.</summary>
        Public Function showByFilter() As Boolean
            Return False
        End Function

        ''' <summary>Whether the list's items have groups (fk).</summary>
        Public Function hasGrp() As Boolean
            Return CLng(Store.Scalar("select count(*) from es_stdval where stdName=@p0 and fk<>''", Name)) > 0
        End Function

        ''' <summary>How the list groups: by its own columns (1); 2, by a standard tree, the store does not hold.</summary>
        Public ReadOnly Property GrpType As Integer
            Get
                Return If(hasGrp, 1, 0)
            End Get
        End Property

        ''' <summary>
        ''' One page (1-based; pageSize 0: all) of the items (k, v, fk) whose key or value is like filter (the search text,
        ''' e.g. "%an%"), that meet the group filter (&lt;conds&gt;&lt;cond f="fk" op="=" v=".."/&gt;) and the data filter
        ''' (&lt;filter&gt;&lt;cond rtfId="2" op1="=" v1=".."/&gt;: rtfId the list column), ordered by the column ordFld.
        ''' totalNum gets the number of all such items.
        ''' </summary>
        Public Function Execute(ByVal spec As String, ByVal pageSize As Integer, ByVal page As Integer, ByVal grpFilter As String, ByVal dataFilter As String,
                                ByVal rtId As String, ByVal kk As String, ByVal localDBKey As String, ByVal ordFld As String, ByVal ordBy As Long,
                                ByRef totalNum As Integer, ByVal filter As String) As IRecordset
            ClearErr()
            Dim args As New List(Of Object) From {Name}
            Dim where As String = " from es_stdval where stdName=@p0"
            If Not String.IsNullOrEmpty(filter) Then
                args.Add(filter) : where &= " and (k like @p1 or v like @p1)"
            End If
            where &= Conds(grpFilter, args) & Conds(dataFilter, args)
            If errNumber <> 0 Then Return Nothing
            totalNum = CInt(Store.Scalar("select count(*)" & where, args.ToArray()))
            Dim order As String = If(Array.IndexOf(ListCols, ordFld) >= 0, ordFld & If(ordBy = CESEnum_OrdType.OrdType_Desc, " desc, ", ", "), "")
            Dim sql As String = "select k, v, fk" & where & " order by " & order & "rowid"
            If pageSize > 0 Then sql &= " limit " & pageSize & " offset " & (Math.Max(page, 1) - 1) * pageSize
            Return New Recordset(Store.Query(sql, args.ToArray()))
        End Function

        ''' <summary>The groups of the list's items (fk), one row each.</summary>
        Public Function ExecuteGrp(ByVal spec As String, ByVal pageSize As Integer, ByVal page As Integer, ByVal filter As Object,
                                   ByVal rtId As String, ByVal kk As String, ByVal localDBKey As String, ByVal p8 As String) As IRecordset
            ClearErr()
            Return New Recordset(Store.Query("select distinct fk from es_stdval where stdName=@p0 and fk<>'' order by fk", Name))
        End Function

        ''' <summary>" and col op @pN ..." of a filter's cond elements (f or the list column rtfId; op or op1; v or v1, and v2
        ''' for between).</summary>
        Private Function Conds(ByVal xml As String, ByVal args As List(Of Object)) As String
            If String.IsNullOrEmpty(xml) Then Return ""
            Dim doc As New Xml.XmlDocument With {.XmlResolver = Nothing}
            doc.LoadXml(xml)
            Dim sql As String = ""
            For Each c As Xml.XmlElement In doc.DocumentElement.SelectNodes("cond")
                Dim col As String = c.GetAttribute("f"), op As String = c.GetAttribute("op"), v As String = c.GetAttribute("v")
                If c.HasAttribute("rtfId") Then
                    Dim i As Integer = CInt(Val(c.GetAttribute("rtfId")))
                    col = If(i >= 1 AndAlso i <= ListCols.Length, ListCols(i - 1), "")
                    op = c.GetAttribute("op1") : v = c.GetAttribute("v1")
                End If
                If Array.IndexOf(ListCols, col) < 0 OrElse Array.IndexOf({"=", "<>", ">", ">=", "<", "<=", "like", "between", "is null", "is not null"}, op) < 0 Then
                    Fail(24692, "No such condition on the list: " & c.OuterXml) : Return ""
                End If
                Select Case op
                    Case "is null", "is not null" ' 为空, 不为空: the store keeps an empty value as ''
                        sql &= " and ifnull(" & col & ", '') " & If(op = "is null", "=", "<>") & " ''"
                    Case "between"
                        args.Add(v) : args.Add(c.GetAttribute("v2"))
                        sql &= " and " & col & " between @p" & (args.Count - 2) & " and @p" & (args.Count - 1)
                    Case Else ' like (包含): the value anywhere in the column
                        args.Add(If(op = "like", "%" & v & "%", v)) : sql &= " and " & col & " " & op & " @p" & (args.Count - 1)
                End Select
            Next
            Return sql
        End Function
    End Class

    Partial Public Class _ESStdTree
        ''' <summary>Copies the tree's items into the local table Tree_&lt;id&gt; (id, k, v, fk); rs gets them.</summary>
        Public Function CreateLocalData(ByVal localDBKey As String, ByVal dba As IDBAccessor, ByVal p3 As Integer, ByRef rs As IRecordset) As Boolean
            ClearErr()
            dba.ExecSql("create table if not exists Tree_" & Id & " (id INTEGER, k TEXT, v TEXT, fk TEXT)")
            dba.ExecSql("delete from Tree_" & Id)
            For i As Integer = 1 To valSet.Count
                Dim cols(3) As CESType_dbCol
                cols(0).Name = "id" : cols(0).Value = i
                cols(1).Name = "k" : cols(1).Value = valSet.Item(i).key
                cols(2).Name = "v" : cols(2).Value = valSet.Item(i).val
                cols(3).Name = "fk" : cols(3).Value = valSet.Item(i).fkey
                dba.ExecSql("insert into Tree_" & Id & " (id, k, v, fk) values (@id, @k, @v, @fk)", cols)
            Next
            rs = dba.SelectTable("Tree_" & Id, "k,v,fk", Nothing, Nothing, "", "", 0, 0, False)
            Return True
        End Function
    End Class

End Namespace

Namespace ESCommon

    Partial Public Interface IDBAccessor
        ''' <summary>The columns cols ("a,b") of table's rows that meet where (a SQL condition; "" for all), ordered by order.</summary>
        Function SelectTable(ByVal table As String, ByVal cols As String, ByVal keyCols As CESType_dbCol(), ByVal p4 As Object, ByVal where As String,
                             ByVal order As String, ByVal p7 As Integer, ByVal p8 As Integer, ByVal p9 As Boolean) As IRecordset
    End Interface

    Partial Friend Class SqliteAccessor
        Public Function SelectTable(ByVal table As String, ByVal cols As String, ByVal keyCols As CESType_dbCol(), ByVal p4 As Object, ByVal where As String,
                                    ByVal order As String, ByVal p7 As Integer, ByVal p8 As Integer, ByVal p9 As Boolean) As IRecordset Implements IDBAccessor.SelectTable
            Return ExecQuery("select " & cols & " from " & table & If(where = "", "", " where " & where) & If(order = "", "", " order by " & order))
        End Function
    End Class

End Namespace
