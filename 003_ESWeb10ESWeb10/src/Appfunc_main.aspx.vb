Imports ESCore
Imports ESCommon
Imports System.Xml

''' <summary>
''' Appfunc/main.aspx, the form: opens template repref as a new form, or case rcId to read (isReadOnly=1) or
''' edit, keeps the workbook in the session (bookDatas, under its key kk) and in the local tables, shows each
''' sheet's tables as fields (a repeating table as rows), and on save writes what was filled into the local
''' tables and hands the save to preSave.aspx in a frame (?k=kk&amp;...).
''' </summary>
Public Class Appfunc_main
    Inherits ESBasePage

    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents litForm As System.Web.UI.WebControls.Literal
    Protected WithEvents btnSave As System.Web.UI.WebControls.Button
    ''' <summary>Blank rows that a repeating table offers below its filled ones.</summary>
    Private Const BlankRows As Integer = 3
    Public a_sRptName As String = ""
    Private m_tables As New ESxlTables

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Session("conn") Is Nothing Then
            errDebug(Me, 3859, mRm.GetString("S00272"), True)
            btnSave.Visible = False
            Exit Sub
        End If
        If Not IsPostBack Then
            Dim tmp As New ESTmpClass_2
            tmp.conn(thisConn.m_state)
            Dim book As New BookProp(Request.QueryString("isReadOnly") = "1", Request.QueryString("repref"), If(Request.QueryString("rcId"), ""), If(Request.QueryString("wiId"), ""), False)
            Dim esm As New ESM
            esm.connect(thisConn.m_state, thisConn.localDBKey, 1)
            If Not tmp.GetOne(book.RtId) OrElse Not m_tables.GetAll(book.RtId, thisConn.localDBKey, True) Then
                errDebug(Me, tmp.errNumber + m_tables.errNumber - vbObjectError, tmp.errDescription & m_tables.errDescription, True)
                btnSave.Visible = False
                Exit Sub
            End If
            If Not esm.OpenCase(book.kk, book.RtId, book.RcId, book.WiId, book.wftId, book.wftName) Then
                errDebug(Me, esm.errNumber - vbObjectError, esm.errDescription, True)
                btnSave.Visible = False
                Exit Sub
            End If
            book.IsNew = book.RcId = ""
            If Request.QueryString("hasTransData") = "1" Then openLink.PassTransData(Session, book.kk, m_tables, thisConn.localDba)
            Dim data As New BookData With {.thisBook = book, .TpXml = Text.Encoding.UTF8.GetBytes(TpXml(tmp).OuterXml)}
            FillCells(data)
            EsWebCore.SaveBookToSession(Me, New BaseBook(thisConn, data))
            ViewState("k") = book.kk
            ViewState("aepUrl") = If(Request.QueryString("aepUrl"), "")
            btnSave.Visible = Not book.IsReadOnly
            If book.WiId <> "" AndAlso Not book.IsReadOnly Then litSave = String.Format("<a id=""lnkBack"" href=""{0}&amp;submit=btnUntreadWi"">退回</a>", HttpUtility.HtmlAttributeEncode(PreSaveUrl(book)))
        End If
        Dim books As Hashtable = Session("bookDatas")
        If books Is Nothing OrElse Not books.ContainsKey(ViewState("k")) Then
            ' The book was saved and closed (preSave checks it in): it is no longer open.
            errDebug(Me, -2, mRm.GetString("S00643"), True)
            btnSave.Visible = False
            Exit Sub
        End If
        Dim bd As BookData = books(ViewState("k"))
        If IsPostBack Then m_tables.GetAll(bd.thisBook.RtId, thisConn.localDBKey, True)
        a_sRptName = New BaseBook(thisConn, bd).moTpRoot.GetAttribute("name")
        ViewState("book") = bd.thisBook
    End Sub

    ''' <summary>The template as the session keeps it: &lt;tp rtId name popNext&gt;&lt;t i style sheet&gt;&lt;f i name bt r c std nn/&gt; (see BaseBook).</summary>
    Private Function TpXml(ByVal tmp As ESTmp) As XmlElement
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
            sh.SetAttribute("n", If(m_tables.SheetNames.ContainsKey(no), m_tables.SheetNames(no), "Sheet" & no))
        Next
        For i = 1 To m_tables.Count
            Dim t As ESxlTable = m_tables.Item(i)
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
            Next
        Next
        EsMsChart.AddCharts(root, tmp, Server.MapPath("../chart/"))
        Return root
    End Function

    ''' <summary>The rows of table t that the local tables hold for book kk, each a field id → value map.</summary>
    Private Function LocalRows(ByVal t As ESxlTable, ByVal kk As String) As List(Of Hashtable)
        Dim rows As New List(Of Hashtable)
        Dim cols(0) As CESType_dbCol
        Call New DBPubClass().SetDbCol(cols(0), kk, "kk", CESEnum_DataType.ESDT_String, False, "=", False, False)
        Dim rs As IRecordset = thisConn.localDba.ExecQuery("select * from T" & t.Id & " where kk=@kk order by rn", cols)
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
    Private Function SheetNos() As SortedSet(Of Integer)
        Dim sheets As New SortedSet(Of Integer)(m_tables.SheetNames.Keys)
        For i As Integer = 1 To m_tables.Count
            sheets.Add(m_tables.Item(i).Sheet)
        Next
        Return sheets
    End Function

    ''' <summary>
    ''' The workbook's cells as the form's script reads them (ESTable_getRowsV1): ArrV(sheet)(row)(column), row and
    ''' column 0 the headers, each cell a Hashtable (fid, v, txt, s: its editStyle); a field's name stands left of a
    ''' one-row table's field and above a repeating table's column. No hidden rows or columns; rows of height 18.
    ''' </summary>
    Private Sub FillCells(ByRef data As BookData)
        Dim book As BookProp = data.thisBook
        data.ArrV = New ArrayList : data.rowsHidden = New ArrayList : data.rowsNotStd = New ArrayList
        data.rowsStd = New ArrayList : data.colsHidden = New ArrayList
        For Each sh As Integer In SheetNos()
            Dim cells As New Dictionary(Of Drawing.Point, Hashtable)
            For i As Integer = 1 To m_tables.Count
                Dim t As ESxlTable = m_tables.Item(i)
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

    ''' <summary>Each sheet as a fieldset of its tables: a one-row table as labelled fields, a repeating one as rows.</summary>
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        If ViewState("book") Is Nothing Then Exit Sub
        Dim book As BookProp = ViewState("book")
        Dim dis As String = If(book.IsReadOnly, " disabled=""disabled""", "")
        Dim sb As New Text.StringBuilder
        For Each sh As Integer In SheetNos()
            sb.AppendFormat("<fieldset class=""sheet""><legend>{0}</legend>", HttpUtility.HtmlEncode(If(m_tables.SheetNames.ContainsKey(sh), m_tables.SheetNames(sh), "Sheet" & sh)))
            For i As Integer = 1 To m_tables.Count
                Dim t As ESxlTable = m_tables.Item(i)
                If t.Sheet <> sh Then Continue For
                Dim rows As List(Of Hashtable) = LocalRows(t, book.kk)
                sb.AppendFormat("<table class=""tab"" id=""T{0}""><caption>{1}</caption>", t.Id, HttpUtility.HtmlEncode(t.Name))
                If t.style = CESEnum_TabStyle.ESTS_1 Then
                    For Each f As ESxlField In t.Fields
                        sb.AppendFormat("<tr><th>{0}</th><td>{1}</td></tr>", HttpUtility.HtmlEncode(f.Name), Input(f, "f" & f.Id, If(rows.Count > 0, rows(0)(f.Id), ""), dis))
                    Next
                Else
                    sb.Append("<tr><th>#</th>")
                    For Each f As ESxlField In t.Fields
                        sb.AppendFormat("<th>{0}</th>", HttpUtility.HtmlEncode(f.Name))
                    Next
                    sb.Append("</tr>")
                    For n As Integer = 1 To rows.Count + If(book.IsReadOnly, 0, BlankRows)
                        sb.AppendFormat("<tr><td>{0}</td>", n)
                        For Each f As ESxlField In t.Fields
                            sb.AppendFormat("<td>{0}</td>", Input(f, "f" & f.Id & "_" & n, If(n <= rows.Count, rows(n - 1)(f.Id), ""), dis))
                        Next
                        sb.Append("</tr>")
                    Next
                End If
                sb.Append("</table>")
            Next
            sb.Append(EsMsChart.ChartImgs(Session, ViewState("k"), sh))
            sb.Append("</fieldset>")
        Next
        sb.Append(FileUpload.ListHtml(thisConn.localDba, book.kk))
        litForm.Text = sb.ToString
    End Sub

    ''' <summary>
    ''' The input of field f: a list field picks among its standard list's items, a tree field opens popupTree.aspx
    ''' beside its text box.
    ''' </summary>
    Private Function Input(ByVal f As ESxlField, ByVal name As String, ByVal v As String, ByVal dis As String) As String
        Dim box As String = String.Format("<input type=""text"" name=""{0}"" value=""{1}""{2} />", name, HttpUtility.HtmlAttributeEncode(v), dis)
        If f.stdType = CESEnum_StdType.CES_List Then
            Dim list As New ESStdList
            list.conn(thisConn.m_state)
            If Not list.GetOne(CESEnum_StdTbl_ID.CES_StdTreeID, f.stdName) Then Return box
            Dim sb As New Text.StringBuilder(String.Format("<select name=""{0}""{1}><option></option>", name, dis))
            For i As Integer = 1 To list.valSet.Count
                Dim t As String = HttpUtility.HtmlAttributeEncode(list.valSet.Item(i).val)
                sb.AppendFormat("<option{0}>{1}</option>", If(list.valSet.Item(i).val = v, " selected=""selected""", ""), t)
            Next
            Return sb.Append("</select>").ToString
        ElseIf f.stdType = CESEnum_StdType.CES_Tree AndAlso dis = "" Then
            Dim url As String = String.Format("popupTree.aspx?k={0}&treeName={1}&id={2}&r={3}&c={4}&f={5}&value=", ViewState("k"), HttpUtility.UrlEncode(f.stdName), f.Id, f.r, f.c, name)
            Return box & String.Format("<input type=""button"" value=""..."" onclick=""window.open('{0}' + encodeURIComponent(this.previousSibling.value), 'popupTree', 'width=320,height=420')"" />", HttpUtility.JavaScriptStringEncode(url))
        End If
        Return box
    End Function

    ''' <summary>
    ''' Puts the filled fields into the workbook's cells and the cells into the local tables (BaseBook.xl_2_localDb),
    ''' then opens preSave.aspx in a frame to save the case.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSave.Click
        If Not btnSave.Visible Then Exit Sub
        Dim book As BookProp = ViewState("book")
        Dim bb As New BaseBook(thisConn, CType(Session("bookDatas"), Hashtable)(book.kk))
        For Each t As XmlElement In bb.moTpRoot.SelectNodes("t")
            For Each f As XmlElement In t.SelectNodes("f")
                Dim cells As List(Of Hashtable) = bb.FieldCells(t, f)
                For n As Integer = 1 To cells.Count
                    cells(n - 1)("v") = If(Request.Form("f" & f.GetAttribute("i") & If(t.GetAttribute("style") = "1", "", "_" & n)), "")
                Next
            Next
        Next
        If Not bb.xl_2_localDb() Then
            errDebug(Me, -2, bb.ErrDescription, True)
            Exit Sub
        End If
        EsWebCore.SaveBookToSession(Me, bb)
        litSave = "<iframe name=""preSave"" id=""preSave"" src=""" & HttpUtility.HtmlAttributeEncode(PreSaveUrl(book)) & """></iframe>"
    End Sub

    ''' <summary>The save dialog of book.</summary>
    Private Function PreSaveUrl(ByVal book As BookProp) As String
        Return String.Format("preSave.aspx?k={0}&repref={1}&rcId={2}&wiId={3}&aepUrl={4}",
            book.kk, HttpUtility.UrlEncode(book.RtId), HttpUtility.UrlEncode(book.RcId), HttpUtility.UrlEncode(book.WiId), HttpUtility.UrlEncode(ViewState("aepUrl")))
    End Function

    ''' <summary>The frame of the save dialog, once Save was pressed.</summary>
    Public litSave As String = ""
End Class
