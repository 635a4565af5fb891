Imports ESCore
Imports ESCommon
Imports System.Xml

''' <summary>
''' Opens workbooks: a template as a new book, or a case (or a work item's case), into the local tables under the book's
''' kk, with the template as the session keeps it (TpXml) and its cells (FillCells); the form (Appfunc/main.aspx) and the
''' Excel client's pages (ImportExcel, newCaseByXl) open their books through it.
''' </summary>
Public Class WebBook
    ''' <summary>Blank rows that a repeating table offers below its filled ones.</summary>
    Public Const BlankRows As Integer = 3
    ''' <summary>The template's tables (what Open read).</summary>
    Public ReadOnly Tables As New ESxlTables
    ''' <summary>The last failure: the engine's error number (without vbObjectError) and its text.</summary>
    Public errNumber As Integer
    Public errDesc As String = ""
    Private ReadOnly m_thisConn As connInfo
    Private ReadOnly m_tmp As New ESTmpClass_2

    Public Sub New(ByVal thisConn As connInfo, ByVal localDba As IDBAccessor)
        m_thisConn = thisConn
        m_tmp.conn(thisConn.m_state)
    End Sub

    ''' <summary>Reads the book's template and its tables, and puts its case (none: an empty form) into the local tables.</summary>
    Public Function Open(ByVal book As BookProp) As Boolean
        ' A work item or a case opened without its template (the work lists) names its own.
        If book.RtId = "" AndAlso (book.WiId <> "" OrElse book.RcId <> "") Then
            Dim wi As New ESWorkItem, rc As New ESRepCase
            wi.connect(m_thisConn.m_state) : rc.connect(m_thisConn.m_state)
            If If(book.WiId <> "", Not wi.GetOne(book.WiId, Nothing), Not rc.GetOne(book.RcId)) Then Return Failed(wi.errNumber + rc.errNumber, wi.errDescription & rc.errDescription)
            book.RtId = If(book.WiId <> "", wi.rtId, rc.rtId)
        End If
        If Not m_tmp.GetOne(book.RtId) OrElse Not Tables.GetAll(book.RtId, m_thisConn.localDBKey, True) Then
            Return Failed(m_tmp.errNumber + Tables.errNumber, m_tmp.errDescription & Tables.errDescription)
        End If
        Dim esm As New ESM
        esm.connect(m_thisConn.m_state, m_thisConn.localDBKey, 1)
        If Not esm.OpenCase(book.kk, book.RtId, book.RcId, book.WiId, book.wftId, book.wftName) Then Return Failed(esm.errNumber, esm.errDescription)
        book.IsNew = book.RcId = ""
        book.RtName = m_tmp.rtName
        Return True
    End Function

    ''' <summary>The opened book, its cells filled from the local tables.</summary>
    Public Function Build(ByVal book As BookProp) As BaseBook
        Dim data As New BookData With {.thisBook = book, .TpXml = Text.Encoding.UTF8.GetBytes(TpXml(m_tmp).OuterXml)}
        FillCells(data)
        Return New BaseBook(m_thisConn, data)
    End Function

    ''' <summary>Opens book (Open and Build); Nothing with errNumber and errDesc when that fails.</summary>
    Public Function NewBook(ByVal book As BookProp, ByVal p2 As Integer, ByVal p3 As String, ByVal p4 As String, ByVal p5 As Object, ByVal p6 As Boolean) As BaseBook
        If Not Open(book) Then Return Nothing
        Return Build(book)
    End Function

    ''' <summary>The template of book as the session keeps it (TpXml), into root.</summary>
    Public Sub MakeTpRoot(ByRef root As XmlElement, ByVal book As BookProp)
        If Not m_tmp.GetOne(book.RtId) OrElse Not Tables.GetAll(book.RtId, m_thisConn.localDBKey, True) Then
            Failed(m_tmp.errNumber + Tables.errNumber, m_tmp.errDescription & Tables.errDescription)
            Return
        End If
        root = TpXml(m_tmp)
    End Sub

    ''' <summary>The book that the session keeps as data (Nothing: none).</summary>
    Public Function loadFromSession(ByVal data As BookData) As BaseBook
        If data.thisBook Is Nothing Then Return Nothing
        Return New BaseBook(m_thisConn, data)
    End Function

    Private Function Failed(ByVal number As Integer, ByVal desc As String) As Boolean
        errNumber = number - vbObjectError
        errDesc = desc
        Return False
    End Function

    ''' <summary>The template as the session keeps it: &lt;tp rtId name popNext&gt;&lt;t i style sheet&gt;&lt;f i name bt r c std nn/&gt; (see BaseBook).</summary>
    Friend Function TpXml(ByVal tmp As ESTmp) As XmlElement
        Dim d As New XmlDocument
        Dim root As XmlElement = d.AppendChild(d.CreateElement("tp"))
        root.SetAttribute("rtId", tmp.rtId)
        root.SetAttribute("name", tmp.rtName)
        root.SetAttribute("popNext", IIf(tmp.Prop.PromptNext, 1, 0))
        Dim bk As XmlElement = root.AppendChild(d.CreateElement("WebContent")).AppendChild(d.CreateElement("bk"))
        Dim i As Integer = 0
        For Each no As Integer In SheetNos()
            i += 1
            Dim sh As XmlElement = bk.AppendChild(d.CreateElement("sh"))
            sh.SetAttribute("i", i)
            sh.SetAttribute("no", no)
            sh.SetAttribute("n", If(Tables.SheetNames.ContainsKey(no), Tables.SheetNames(no), "Sheet" & no))
        Next
        For i = 1 To Tables.Count
            Dim t As ESxlTable = Tables.Item(i)
            Dim te As XmlElement = root.AppendChild(d.CreateElement("t"))
            te.SetAttribute("i", t.Id)
            te.SetAttribute("style", CInt(t.style))
            te.SetAttribute("sheet", t.Sheet)
            For Each f As ESxlField In t.Fields
                Dim fe As XmlElement = te.AppendChild(d.CreateElement("f"))
                fe.SetAttribute("i", f.Id)
                fe.SetAttribute("name", f.Name)
                fe.SetAttribute("bt", CInt(f.BaseType))
                fe.SetAttribute("r", f.r)
                fe.SetAttribute("c", f.c)
                fe.SetAttribute("std", f.stdName)
                fe.SetAttribute("nn", IIf(f.NotNull, 1, 0))
                If f.opCondSpec <> "" Then fe.SetAttribute("op", f.opCondSpec)
                ' The field's cells as the pickers read them (ts/t/f): its sheet's place, and its range (BaseBook.moTsNode sets r2).
                fe.SetAttribute("sh", SheetNos().ToList().IndexOf(t.Sheet) + 1)
                fe.SetAttribute("r1", f.r) : fe.SetAttribute("r2", f.r) : fe.SetAttribute("c1", f.c) : fe.SetAttribute("c2", f.c)
                If f.Formula <> "" Then fe.SetAttribute("fx", f.Formula)
            Next
        Next
        ' The tables again under ts, their regions (BaseBook.moTsNode), where the pickers, expendForm and requestCal look
        ' for them: each with its style (s), each field with the fill rules that a change to it applies (those that read it).
        Dim ts As XmlElement = root.AppendChild(d.CreateElement("ts"))
        Dim rules As New ESRulesClass
        rules.conn(m_thisConn.m_state)
        rules.setFilter(New CESType_FilterRule With {.rtIds = tmp.rtId})
        rules.GetAll(False)
        Dim agent As New ESRuleAgent
        For Each t As XmlElement In root.SelectNodes("t")
            Dim tc As XmlElement = ts.AppendChild(t.CloneNode(True))
            tc.SetAttribute("s", t.GetAttribute("style"))
            For i = 1 To rules.Count
                For Each v As String In agent.getRepVar(rules.Item(i).Spec).Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
                    Dim f As XmlElement = tc.SelectSingleNode("f[@i='" & v.Substring(1) & "']")
                    If f Is Nothing Then Continue For
                    Dim list As String = f.GetAttribute("rules")
                    PubWeb.f_appItemToList(rules.Item(i).RuleId, list, ",", True)
                    f.SetAttribute("rules", list)
                Next
            Next
        Next
        EsMsChart.AddCharts(root, tmp, HttpContext.Current.Server.MapPath("~/chart/"))
        Return root
    End Function

    ''' <summary>The rows of table t that the local tables hold for book kk, each a field id → value map.</summary>
    Public Function LocalRows(ByVal t As ESxlTable, ByVal kk As String) As List(Of Hashtable)
        Dim rows As New List(Of Hashtable)
        Dim cols(0) As CESType_dbCol
        Call New DBPubClass().SetDbCol(cols(0), kk, "kk", CESEnum_DataType.ESDT_String, False, "=", False, False)
        Dim rs As IRecordset = m_thisConn.localDba.ExecQuery("select * from " & t.LocalName & " where kk=@kk order by rn", cols)
        While Not rs.EOF
            Dim h As New Hashtable
            For Each f As ESxlField In t.Fields
                h(f.Id) = CStr(If(rs.Fields("F" & f.Id, ""), ""))
            Next
            rows.Add(h)
            rs.moveNext()
        End While
        Return rows
    End Function

    ''' <summary>The numbers of the template's sheets, in order.</summary>
    Public Function SheetNos() As SortedSet(Of Integer)
        Dim sheets As New SortedSet(Of Integer)(Tables.SheetNames.Keys)
        For i As Integer = 1 To Tables.Count
            sheets.Add(Tables.Item(i).Sheet)
        Next
        Return sheets
    End Function

    ''' <summary>
    ''' The workbook's cells as the form's script reads them (ESTable_getRowsV1): ArrV(sheet)(row)(column), row and
    ''' column 0 the headers, each cell a Hashtable (fid, v, txt, s: its editStyle); a field's name stands left of a
    ''' one-row table's field and above a repeating table's column. No hidden rows or columns; rows of height 18.
    ''' </summary>
    Friend Sub FillCells(ByRef data As BookData)
        Dim book As BookProp = data.thisBook
        data.ArrV = New ArrayList : data.rowsHidden = New ArrayList : data.rowsNotStd = New ArrayList
        data.rowsStd = New ArrayList : data.colsHidden = New ArrayList
        For Each sh As Integer In SheetNos()
            Dim cells As New Dictionary(Of Drawing.Point, Hashtable)
            For i As Integer = 1 To Tables.Count
                Dim t As ESxlTable = Tables.Item(i)
                If t.Sheet <> sh Then Continue For
                Dim rows As List(Of Hashtable) = LocalRows(t, book.kk)
                Dim n As Integer = If(t.style = CESEnum_TabStyle.ESTS_1, 1, rows.Count + If(book.IsReadOnly, 0, BlankRows))
                For Each f As ESxlField In t.Fields
                    Dim label As New Drawing.Point(If(t.style = CESEnum_TabStyle.ESTS_1, f.c - 1, f.c), If(t.style = CESEnum_TabStyle.ESTS_1, f.r, f.r - 1))
                    If label.X > 0 AndAlso label.Y > 0 Then cells(label) = New Hashtable From {{"txt", f.Name}, {"s", CInt(editStyle.cantEdit)}}
                    Dim s As editStyle = If(book.IsReadOnly, editStyle.cantEdit, If(f.stdType = CESEnum_StdType.CES_List, editStyle.dropdown, If(f.stdType = CESEnum_StdType.CES_Tree, editStyle.tree, editStyle.textbox)))
                    For rn As Integer = 1 To n
                        Dim v As String = If(rn <= rows.Count, rows(rn - 1)(f.Id), "")
                        cells(New Drawing.Point(f.c, f.r + rn - 1)) = New Hashtable From {{"fid", f.Id}, {"v", v}, {"txt", v}, {"s", CInt(s)}}
                    Next
                Next
            Next
            Dim maxR As Integer = If(cells.Count = 0, 0, cells.Keys.Max(Function(p) p.Y)), maxC As Integer = If(cells.Count = 0, 0, cells.Keys.Max(Function(p) p.X))
            Dim sheet As New ArrayList
            For r As Integer = 0 To maxR
                Dim row As New ArrayList
                For c As Integer = 0 To maxC
                    Dim p As New Drawing.Point(c, r)
                    row.Add(If(cells.ContainsKey(p), cells(p), New Hashtable))
                Next
                sheet.Add(row)
            Next
            data.ArrV.Add(sheet)
            data.rowsHidden.Add(New Hashtable) : data.rowsNotStd.Add(New Hashtable) : data.rowsStd.Add(18) : data.colsHidden.Add(New Hashtable)
        Next
    End Sub
End Class
