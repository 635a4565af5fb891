' Builds a per-session local database and loads report data from an XML document into its tables.
' NewDB creates the local accessor on a connInfo once, keyed by session id and database name, and
' may create the local tables. RcXml2LocalDB then reads the report's table definitions, walks the
' "t" elements under "d" and sends each to a single-row update, a multi-row batch insert or a
' three-pass cross-table insert according to the table style, optionally followed by link and
' picture rows. All writers key rows by kk, and all but the single-row writer delete that case's
' existing rows first, so a rerun replaces rather than appends. getOpsHash reads dropdown option
' values back, grouped by name.
Imports ESCore
Imports ESCommon

Public Class localDB
    ''' <summary>
    ''' Starting value of the local database key, before the session id and database name are
    ''' applied.
    ''' </summary>
    Const cstKey = ""

    '创建数据库
    Public Shared Function NewDB(ByRef thisconn As connInfo, Optional ByVal path As String = "") As Boolean
        ' A Nothing path is turned into an empty string so the Length test below cannot fail.
        If path Is Nothing Then path = ""
        ' Exit Function here returns the default False, so a connection that already has a local
        ' accessor is left untouched.
        If Not thisconn.localDba Is Nothing Then Exit Function
        Try
            If path.Length > 0 Then
                ' Old files in the given directory are cleared before the database is created; an
                ' empty path skips this.
                PubWeb.DeleteOldFileInDir(path)
            End If
            thisconn.localDBKey = cstKey
            ' The session id replaces the base key and the database name is appended after a
            ' space, e.g. sesId "abc" and db "rpt" give the key "abc rpt".
            If Not String.IsNullOrEmpty(thisconn.m_state.sesId) Then
                thisconn.localDBKey = thisconn.m_state.sesId
            End If
            If Not String.IsNullOrEmpty(thisconn.m_state.db) Then
                thisconn.localDBKey = thisconn.localDBKey + " " + thisconn.m_state.db
            End If
            thisconn.localDba = (New DBPubClass).CreateDBA_Local(thisconn.localDBKey, Nothing)
            ' Local tables are created only when the state is assigned and names a database, using
            ' the same key as the accessor.
            If thisconn.m_state.assigned <> 0 AndAlso thisconn.m_state.db IsNot Nothing AndAlso thisconn.m_state.db.Length > 0 Then
                Dim esm As New ESCore.ESMClass
                esm.connect(thisconn.m_state, thisconn.localDBKey, 1)
                esm.CreateLocalTabs()
            End If
        Catch ex As Exception
            ' Any exception yields False. If it happens after localDba was assigned, the accessor
            ' stays set, so a later call stops at the guard above.
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' 将xl中的数据写入到数据库中，
    ''' 在现有些版中，将创建临时表，辅助支持报表指令与显示
    ''' </summary>
    <CLSCompliant(False)>
    Public Shared Sub RcXml2LocalDB(ByVal root As Xml.XmlElement, ByVal rtId As String,
                                    ByVal kk As String, ByRef conn As IDBAccessor,
                                    ByVal localDBKey As String,
                                    Optional ByVal saveLinkAndPic As Boolean = False)

        Dim t As ESCore.ESxlTable
        Dim tId As Long
        Dim tXN As Xml.XmlElement

        Dim ts As New ESxlTables
        '读取表结构
        If Not ts.GetAll(rtId, localDBKey, True) Then
            ' A failure to load the table structure is raised with the loader's error number and
            ' text, before anything is written.
            Err.Raise(ts.errNumber, , ts.errDescription)
        End If

        ' The root may be the "d" element itself or a parent holding it. Without a "d" element,
        ' nothing is written, including links and pictures.
        If root.Name = "d" Then
            tXN = root
        Else
            tXN = CType(root.SelectSingleNode("d"), Xml.XmlElement)
        End If
        If tXN Is Nothing Then Exit Sub

        '逐表处理数据
        For Each sn As Xml.XmlElement In tXN.ChildNodes
            If sn.Name <> "t" Then Continue For
            If sn.ChildNodes.Count = 0 Then Continue For

            ' Attribute "i" is the table id, looked up as "T" plus the id. A missing or
            ' non-numeric value makes the conversion throw.
            tId = CType(sn.GetAttribute("i"), Long)
            t = ts.Item("T" & tId)
            ' Tables absent from the loaded definitions are skipped silently.
            If t Is Nothing Then Continue For

            If t.style = CESEnum_TabStyle.ESTS_1 Then
                ' A single-row table uses only the first row element and is skipped when that row
                ' has no cells.
                If sn.FirstChild.ChildNodes.Count = 0 Then Continue For
                RcXml2LocalDB_1(conn, t, CType(sn.FirstChild, Xml.XmlElement), kk)
            ElseIf t.style = CESEnum_TabStyle.ESTS_X Then
                ' A cross table is written three times, into the table's local name with _1, _2 and _0, one per
                ' head mark.
                RcXml2LocalDB_x(conn, t, sn, kk, 1) '分类部分
                RcXml2LocalDB_x(conn, t, sn, kk, 2) '间接统计
                RcXml2LocalDB_x(conn, t, sn, kk, 0) '一般
            Else
                RcXml2LocalDB_n(conn, t, sn, kk)
            End If
        Next

        ' SelectSingleNode may return Nothing here. Each writer still deletes the case's rows
        ' first and then stops, so a missing section clears old data.
        If saveLinkAndPic Then
            Link2LocalDB(conn, CType(root.SelectSingleNode("links"), Xml.XmlElement), kk)
            Pic2LocalDB(conn, CType(root.SelectSingleNode("pics"), Xml.XmlElement), kk)
        End If
    End Sub

    Private Shared Sub Link2LocalDB(ByRef conn As IDBAccessor, ByRef root As Xml.XmlElement, ByVal kk As String)
        Dim dbs() As CESType_dbCol, fn() As CESType_dbCol
        Dim di As New DBPubClass
        Dim rowNo As Integer
        Dim colNo As Integer
        Dim sRng As String
        ' Column arrays are used from index 1, and element 0 is left unused.
        ReDim fn(1)
        di.SetDbCol(fn(1), kk, "kk", CESEnum_DataType.ESDT_String, False, "=", False, False)
        ' The case's links are deleted before the null and empty checks, so an absent or empty
        ' links element leaves the case with no links.
        conn.DeleteTable("case_link", fn, "", "", 1)
        If root Is Nothing Then Exit Sub
        If root.ChildNodes.Count = 0 Then Exit Sub

        ' kk is set once in column 1. The other columns are overwritten on each pass and the same
        ' array is reused for every insert.
        ReDim dbs(12)
        di.SetDbCol(dbs(1), kk, "kk", CESEnum_DataType.ESDT_String, False, "=", False, False)
        For Each e As Xml.XmlElement In root.ChildNodes
            di.SetDbCol(dbs(2), e.GetAttribute("i"), "no", CESEnum_DataType.ESDT_String, False, "=", False, False)
            di.SetDbCol(dbs(3), 1, "state", CESEnum_DataType.ESDT_int, False, "=", False, False)
            di.SetDbCol(dbs(4), e.GetAttribute("name"), "name", CESEnum_DataType.ESDT_String, False, "=", False, False)
            di.SetDbCol(dbs(5), e.GetAttribute("type"), "type", CESEnum_DataType.ESDT_String, False, "=", False, False)
            di.SetDbCol(dbs(6), e.GetAttribute("path"), "path", CESEnum_DataType.ESDT_String, False, "=", False, False)
            di.SetDbCol(dbs(7), e.GetAttribute("fId"), "rtfId", CESEnum_DataType.ESDT_String, False, "=", False, False)
            di.SetDbCol(dbs(8), e.GetAttribute("sh"), "sh", CESEnum_DataType.ESDT_String, False, "=", False, False)
            sRng = e.GetAttribute("rng")
            ' Column and row numbers are derived from the rng cell reference and stored as
            ' string-typed columns.
            PubWeb.CellInterpreter(sRng, colNo, rowNo)
            di.SetDbCol(dbs(9), colNo, "r", CESEnum_DataType.ESDT_String, False, "=", False, False)
            di.SetDbCol(dbs(10), rowNo, "c", CESEnum_DataType.ESDT_String, False, "=", False, False)
            di.SetDbCol(dbs(11), e.GetAttribute("display"), "display", CESEnum_DataType.ESDT_String, False, "=", False, False)
            di.SetDbCol(dbs(12), e.GetAttribute("display"), "fileName", CESEnum_DataType.ESDT_String, False, "=", False, False)
            ' Each link element becomes one inserted row.
            conn.InsertTable("case_link", dbs, "", "", 1)
        Next
    End Sub

    Private Shared Sub Pic2LocalDB(ByRef conn As IDBAccessor, ByRef root As Xml.XmlElement, ByVal kk As String)
        Dim dbs() As CESType_dbCol, fn() As CESType_dbCol
        Dim di As New DBPubClass
        Dim rowNo As Integer
        Dim colNo As Integer
        Dim sRng As String
        ReDim fn(1)
        di.SetDbCol(fn(1), kk, "kk", CESEnum_DataType.ESDT_String, False, "=", False, False)
        ' As with links, the case's pictures are removed first. The ten columns match the link
        ' layout without display and fileName.
        conn.DeleteTable("case_pic", fn, "", "", 1)
        If root Is Nothing Then Exit Sub
        If root.ChildNodes.Count = 0 Then Exit Sub

        ReDim dbs(10)
        di.SetDbCol(dbs(1), kk, "kk", CESEnum_DataType.ESDT_String, False, "=", False, False)
        For Each e As Xml.XmlElement In root.ChildNodes
            di.SetDbCol(dbs(2), e.GetAttribute("i"), "no", CESEnum_DataType.ESDT_String, False, "=", False, False)
            di.SetDbCol(dbs(3), 1, "state", CESEnum_DataType.ESDT_int, False, "=", False, False)
            di.SetDbCol(dbs(4), e.GetAttribute("name"), "name", CESEnum_DataType.ESDT_String, False, "=", False, False)
            di.SetDbCol(dbs(5), e.GetAttribute("type"), "type", CESEnum_DataType.ESDT_String, False, "=", False, False)
            di.SetDbCol(dbs(6), e.GetAttribute("path"), "path", CESEnum_DataType.ESDT_String, False, "=", False, False)
            di.SetDbCol(dbs(7), e.GetAttribute("fId"), "rtfId", CESEnum_DataType.ESDT_String, False, "=", False, False)
            di.SetDbCol(dbs(8), e.GetAttribute("sh"), "sh", CESEnum_DataType.ESDT_String, False, "=", False, False)
            sRng = e.GetAttribute("rng")
            PubWeb.CellInterpreter(sRng, colNo, rowNo)
            di.SetDbCol(dbs(9), colNo, "r", CESEnum_DataType.ESDT_String, False, "=", False, False)
            di.SetDbCol(dbs(10), rowNo, "c", CESEnum_DataType.ESDT_String, False, "=", False, False)
            conn.InsertTable("case_pic", dbs, "", "", 1)
        Next
    End Sub


    Private Shared Sub RcXml2LocalDB_1(ByRef conn As IDBAccessor, ByRef t As ESCore.ESxlTable,
                                   ByRef oRNode As Xml.XmlElement, ByVal kk As String)
        ' With no cells there is nothing to update, and the existing row is left as it was.
        If oRNode.ChildNodes.Count = 0 Then Exit Sub

        Dim dbs() As CESType_dbCol, fn() As CESType_dbCol
        Dim di As New DBPubClass
        Dim cId As Integer, bt As Integer
        Dim r As Long
        Dim n As Integer
        Dim e As Xml.XmlElement
        Dim tN As String
        Dim v As Object
        With conn
            n = oRNode.ChildNodes.Count
            ' One column per cell, 1-based. A cell with i="3" and a numeric bt becomes column F3
            ' of Double type.
            ReDim dbs(n)
            For cId = 1 To n
                e = CType(oRNode.ChildNodes(cId - 1), Xml.XmlElement)
                r = CLng(e.GetAttribute("i"))
                bt = CInt(e.GetAttribute("bt"))
                v = e.GetAttribute("v")
                di.SetDbCol(dbs(cId), v, "F" & r, dbType_(bt), False, "=", False, False)
            Next
            tN = t.LocalName

            ReDim fn(1)
            di.SetDbCol(fn(1), kk, "kk", CESEnum_DataType.ESDT_String, False, "=", False, False)
            ' Matching rows for kk are updated in place instead of being deleted and inserted.
            .UpdateTable(tN, dbs, fn, "", "", 1)
        End With
    End Sub

    Private Shared Sub RcXml2LocalDB_n(ByRef conn As IDBAccessor, ByRef t As ESCore.ESxlTable,
                                       ByRef oTNode As Xml.XmlElement, ByVal kk As String)
        Dim fs() As CESType_dbCol
        Dim v(,) As Object
        Dim fn() As CESType_dbCol
        Dim n As Long
        Dim nNo As Integer
        Dim cn As Integer
        Dim rn As Long '插入时用
        Dim ncn As Integer
        Dim rowNo As Integer
        Dim tN As String
        Dim di As New DBPubClass

        tN = t.LocalName
        ReDim fn(1)
        di.SetDbCol(fn(1), kk, "kk", CESEnum_DataType.ESDT_String, False, "=", False, False)
        '删除当前库当前案件数据
        conn.DeleteTable(tN, fn, "", "", 1)
        ' After the delete, a table element with no rows leaves the case with no data in this
        ' table.
        If oTNode.ChildNodes.Count = 0 Then Exit Sub

        Dim oRNode As Xml.XmlElement
        ' Column definitions come from the first row's cells. Values are later placed by cell
        ' position, so every row must list its cells in the same order and count.
        oRNode = CType(oTNode.FirstChild, Xml.XmlElement)
        ncn = oRNode.ChildNodes.Count '字段数
        nNo = 2 '前两个为系统字段
        ' Layout: fs(1) is kk, fs(2) is rn, and fields start at 3, so four cells give fs(1) to
        ' fs(6).
        ReDim fs(nNo + ncn)
        '第一行FieldNames
        n = 0
        For Each e As Xml.XmlElement In oRNode.ChildNodes
            n += 1
            di.SetDbCol(fs(nNo + n), 0, "F" & e.GetAttribute("i"), dbType_(CInt(e.GetAttribute("bt"))), False, "=", False, False)
        Next
        di.SetDbCol(fs(1), "", "kk", CESEnum_DataType.ESDT_String, False, "=", False, False)
        di.SetDbCol(fs(2), 0, "rn", CESEnum_DataType.ESDT_String, False, "=", False, False)

        '二维数组
        ReDim v(nNo + ncn, oTNode.ChildNodes.Count)
        ' rn counts kept rows and is the second index into v. The array is sized for all rows, so
        ' skipped rows leave unused slots.
        rn = 0
        For Each oRNode In oTNode.ChildNodes
            ' Rows marked nu="1" are skipped and do not take a slot.
            If oRNode.Attributes.GetNamedItem("nu") IsNot Nothing AndAlso
                oRNode.GetAttribute("nu") = "1" Then
                Continue For
            End If

            rowNo = CInt(oRNode.GetAttribute("n"))
            rn += 1
            v(1, rn) = kk
            ' The rn column stores the row's own n attribute, not the counter.
            v(2, rn) = rowNo
            cn = 0
            rowNo = CInt(oRNode.GetAttribute("n"))
            For Each e As Xml.XmlElement In oRNode.ChildNodes
                cn += 1
                v(nNo + cn, rn) = e.GetAttribute("v")
            Next
        Next
        ' With every row skipped, nothing is inserted, and the table stays empty for this case
        ' after the earlier delete.
        If rn = 0 Then Exit Sub
        conn.BatchInsert(tN, fs, v, "", "", rn, False)
    End Sub

    Private Shared Sub RcXml2LocalDB_x(ByRef conn As IDBAccessor, ByRef t As ESCore.ESxlTable,
                                       ByRef oTNode As Xml.XmlElement, ByVal kk As String, Optional ByVal headmark As Integer = 0)
        Dim fs() As CESType_dbCol
        Dim v(,) As Object
        Dim fn() As CESType_dbCol
        Dim n As Long, b As Boolean, X As Object
        Dim rn As Long
        Dim tN As String
        Dim di As New DBPubClass
        Dim ts As ESCore.ESxlField
        Dim htFld As Hashtable, f0 As Long, bt0 As CESEnum_BaseType
        Dim cNo As Integer, rnx As Integer
        Dim cu As Long, bt As CESEnum_BaseType

        tN = t.LocalName
        ' Each pass writes to its own table, the local name plus "_" and the head mark, e.g. "_1".
        tN = tN & "_" & headmark.ToString

        ReDim fn(1)
        di.SetDbCol(fn(1), kk, "kk", CESEnum_DataType.ESDT_String, False, "=", False, False)
        '删除当前库当前案件数据
        conn.DeleteTable(tN, fn, "", "", 1)
        If oTNode.ChildNodes.Count = 0 Then Exit Sub

        htFld = New Hashtable
        ' f0 and bt0 keep the last field with head mark 0, whose values fill pass 0. Fields
        ' matching the current pass go into htFld. A repeated id would make Hashtable.Add throw.
        For Each ts In t.Fields
            If ts.HeadMark = 0 Then
                f0 = ts.Id  '第一行
                bt0 = ts.BaseType
            End If
            If ts.HeadMark = headmark Then
                htFld.Add(ts.Id.ToString, 0)
            End If
        Next

        Dim oRNode As Xml.XmlElement
        Dim rIdx As Xml.XmlNodeList
        oRNode = CType(oTNode.FirstChild, Xml.XmlElement)
        ' Fixed leading columns: kk and rn for passes 1 and 2, plus cn for pass 0.
        cNo = CInt(IIf(headmark <> 0, 2, 3))
        rnx = 0
        ' Matching cells in the first row are counted first so fs can be sized before the columns
        ' are filled.
        For Each xn As Xml.XmlElement In oRNode.ChildNodes
            If htFld.ContainsKey(xn.GetAttribute("i").ToString) Then rnx += 1
        Next
        ReDim fs(cNo + rnx)
        '第一行FieldNames
        n = 0
        For Each xn As Xml.XmlElement In oRNode.ChildNodes
            If htFld.ContainsKey(xn.GetAttribute("i").ToString) Then
                n += 1
                di.SetDbCol(fs(cNo + n), 0, "F" & xn.GetAttribute("i"), dbType_(CInt(xn.GetAttribute("bt"))), False, "=", False, False)
            End If
        Next
        di.SetDbCol(fs(1), "", "kk", CESEnum_DataType.ESDT_String, False, "=", False, False)
        di.SetDbCol(fs(2), 0, "rn", CESEnum_DataType.ESDT_String, False, "=", False, False)
        If headmark = 0 Then
            di.SetDbCol(fs(3), 0, "cn", CESEnum_DataType.ESDT_String, False, "=", False, False)
        End If

        '二维数组
        Dim cn As Long
        ReDim v(cNo + rnx, oTNode.ChildNodes.Count)
        cu = 1
        rIdx = Nothing
        Dim x1 As Long, y1 As Long
        ' The first row's x and y (default 1) are the origin. Positions are made relative so the
        ' first row or column is 1: with x1=3, a row at x=5 gives cn=3.
        x1 = CLng(IIf(oRNode.HasAttribute("x"), oRNode.GetAttribute("x"), 1))
        y1 = CLng(IIf(oRNode.HasAttribute("y"), oRNode.GetAttribute("y"), 1))
        ' Pass 1 takes non-null rows on the first row's y, pass 2 those on its x, and pass 0 every
        ' cell of field f0 in any row.
        If headmark = 1 Then
            rIdx = oTNode.SelectNodes("r[@y=" & y1 & " and @nu=0]")
        ElseIf headmark = 2 Then
            rIdx = oTNode.SelectNodes("r[@x=" & x1 & " and @nu=0]")
        ElseIf headmark = 0 Then
            rIdx = oTNode.SelectNodes("r/f[@i=" & f0 & "]")
        End If
        For Each oRNode In rIdx
            b = True
            v(1, cu) = kk
            If headmark = 1 Then
                cn = IIf(oRNode.HasAttribute("x"), oRNode.GetAttribute("x"), 1) - x1 + 1
            ElseIf headmark = 2 Then
                cn = IIf(oRNode.HasAttribute("y"), oRNode.GetAttribute("y"), 1) - y1 + 1
            Else
                ' In pass 0 the parent row's relative x goes into column 2 and its relative y into
                ' column 3.
                cn = IIf(CType(oRNode.ParentNode, Xml.XmlElement).HasAttribute("x"), CType(oRNode.ParentNode, Xml.XmlElement).GetAttribute("x"), 1) - x1 + 1
                rn = IIf(CType(oRNode.ParentNode, Xml.XmlElement).HasAttribute("y"), CType(oRNode.ParentNode, Xml.XmlElement).GetAttribute("y"), 1) - y1 + 1
            End If
            v(2, cu) = cn
            If headmark = 0 Then v(3, cu) = rn
            '然后就有4列行的处理
            If headmark = 0 Then
                ' Pass 0 stores one value per cell in column 4, the first field column.
                X = oRNode.GetAttribute("v")
                xl_getV(X, bt0, b)
                v(4, cu) = X
            Else
                n = 0
                For Each e As Xml.XmlElement In oRNode.ChildNodes
                    If htFld.ContainsKey(e.GetAttribute("i").ToString) Then
                        n += 1
                        bt = CInt(e.GetAttribute("bt"))
                        X = e.GetAttribute("v")
                        xl_getV(X, bt, b)
                        v(cNo + n, cu) = X
                    End If
                Next
            End If
            ' b starts True, and xl_getV clears it when any value is non-blank or a non-zero
            ' number. An all-blank row does not advance cu, so the next row overwrites its slot.
            If Not b Then cu += 1
        Next
        ' cu pointed one past the last kept row, so after the decrement it is the row count for
        ' BatchInsert.
        cu -= 1
        If cu = 0 Then Exit Sub
        conn.BatchInsert(tN, fs, v, "", "", cu, False)
    End Sub

    ''' <summary>
    ''' Blanks out error values, a tab and one specific character. bIsNull is only ever set to
    ''' False, so callers reset it per row. For a number, "0" keeps it True and "5" clears it. For
    ''' other types, any non-empty text clears it.
    ''' </summary>
    Private Shared Sub xl_getV(ByRef v As Object, ByVal bt As CESEnum_BaseType, ByRef bIsNull As Boolean)
        If IsError(v) Then v = ""
        If v = vbTab Then v = ""
        If v = Chr(-24159) Then v = ""
        If bIsNull Then
            If bt = CESEnum_BaseType.ESBT_NUMBER Then
                If IsNumeric(v) Then
                    If v <> 0 Then bIsNull = False
                End If
            Else
                If Len(v) > 0 Then bIsNull = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Numbers map to Double, expressions to ESDT_sString, and every other base type, unknown ones
    ''' included, to String.
    ''' </summary>
    Private Shared Function dbType_(ByVal bt As CESEnum_BaseType) As CESEnum_DataType
        If bt = CESEnum_BaseType.ESBT_NUMBER Then
            dbType_ = CESEnum_DataType.ESDT_Double
        ElseIf bt = CESEnum_BaseType.ESBT_EXPR Then
            dbType_ = CESEnum_DataType.ESDT_sString
        ElseIf bt = CESEnum_BaseType.ESBT_STRING Then
            dbType_ = CESEnum_DataType.ESDT_String
        ElseIf bt = CESEnum_BaseType.ESBT_LIST Then
            dbType_ = CESEnum_DataType.ESDT_String
        ElseIf bt = CESEnum_BaseType.ESBT_GROUP Then
            dbType_ = CESEnum_DataType.ESDT_String
        ElseIf bt = CESEnum_BaseType.ESBT_DATETIME Then
            dbType_ = CESEnum_DataType.ESDT_String
        Else 'ESBT_NONE，
            dbType_ = CESEnum_DataType.ESDT_String
        End If
    End Function


    ''' <summary>
    ''' Rows come ordered by cboName, so equal names are adjacent and a new list starts at each
    ''' change of name. Rows (A,1),(A,2),(B,3) give A→[1,2] and B→[3]. Quotes in kk are doubled to
    ''' keep the SQL literal intact.
    ''' </summary>
    Public Shared Function getOpsHash(ByRef conn As IDBAccessor, ByVal kk As String) As Hashtable
        Dim fs(0) As CESType_dbCol, h As New Hashtable
        Dim rc As IRecordset
        Dim cbo As String, ops As String, cbo1 As String
        Dim lo As ArrayList
        With conn
            rc = .ExecQuery("select cboName,v from case_dd_v where kk='" &
                Replace(kk, "'", "''") & "' order by cboName ", fs, "", 0, 0, False)
            ' The wrapper disposes the recordset when the block exits, including the early return
            ' that gives an empty table when there are no rows.
            Using rs As New EsComWrapper(rc)
                If rc.EOF Then Return h
                cbo1 = ""
                lo = New ArrayList
                While Not rc.EOF
                    cbo = rc.Fields(0, "")
                    ops = rc.Fields(1, "")
                    ' A null v is stored as an empty string, so every list entry is a string.
                    If ops Is Nothing Then ops = ""
                    If cbo <> cbo1 Then
                        lo = New ArrayList
                        h.Add(cbo, lo)
                        cbo1 = cbo
                    End If
                    lo.Add(ops)
                    rc.moveNext()
                End While
            End Using
        End With
        Return h
    End Function

End Class
