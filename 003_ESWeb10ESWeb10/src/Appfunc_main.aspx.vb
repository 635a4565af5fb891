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
    Public a_sRptName As String = ""
    Private m_book As WebBook
    Private m_tables As ESxlTables
    ''' <summary>The template as the session keeps it (WebBook.TpXml).</summary>
    Private m_tp As XmlElement

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Session("conn") Is Nothing Then
            errDebug(Me, 3859, mRm.GetString("S00272"), True)
            btnSave.Visible = False
            Exit Sub
        End If
        m_book = New WebBook(thisConn, thisConn.localDba)
        m_tables = m_book.Tables
        If Not IsPostBack Then
            Dim book As New BookProp(Request.QueryString("isReadOnly") = "1", Request.QueryString("repref"), If(Request.QueryString("rcId"), ""), If(Request.QueryString("wiId"), ""), False)
            If Not m_book.Open(book) Then
                errDebug(Me, m_book.errNumber, m_book.errDesc, True)
                btnSave.Visible = False
                Exit Sub
            End If
            If Request.QueryString("hasTransData") = "1" Then openLink.PassTransData(Session, book.kk, m_tables, thisConn.localDba)
            EsWebCore.SaveBookToSession(Me, m_book.Build(book))
            ViewState("k") = book.kk
            ViewState("aepUrl") = If(Request.QueryString("aepUrl"), "")
            btnSave.Visible = Not book.IsReadOnly
            If book.WiId <> "" AndAlso Not book.IsReadOnly Then litSave = String.Format("<a id=""lnkBack"" href=""{0}&amp;submit=btnUntreadWi"" target=""preSave"">退回</a><iframe name=""preSave"" id=""preSave"" style=""display:none""></iframe>", HttpUtility.HtmlAttributeEncode(PreSaveUrl(book)))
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
        m_tp = New BaseBook(thisConn, bd).moTpRoot
        a_sRptName = m_tp.GetAttribute("name")
        ViewState("book") = bd.thisBook
    End Sub

    ''' <summary>Each sheet as a fieldset of its tables: a one-row table as labelled fields, a repeating one as rows.</summary>
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        If ViewState("book") Is Nothing Then Exit Sub
        Dim book As BookProp = ViewState("book")
        Dim dis As String = If(book.IsReadOnly, " disabled=""disabled""", "")
        Dim sb As New Text.StringBuilder
        For Each sh As Integer In m_book.SheetNos()
            sb.AppendFormat("<fieldset class=""sheet""><legend>{0}</legend>", HttpUtility.HtmlEncode(If(m_tables.SheetNames.ContainsKey(sh), m_tables.SheetNames(sh), "Sheet" & sh)))
            For i As Integer = 1 To m_tables.Count
                Dim t As ESxlTable = m_tables.Item(i)
                If t.Sheet <> sh Then Continue For
                Dim rows As List(Of Hashtable) = m_book.LocalRows(t, book.kk)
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
                    For n As Integer = 1 To rows.Count + If(book.IsReadOnly, 0, WebBook.BlankRows)
                        sb.AppendFormat("<tr><td>{0}</td>", n)
                        For Each f As ESxlField In t.Fields
                            sb.AppendFormat("<td>{0}</td>", Input(f, "f" & f.Id & "_" & n, If(n <= rows.Count, rows(n - 1)(f.Id), ""), dis))
                        Next
                        sb.Append("</tr>")
                    Next
                End If
                sb.Append("</table>")
                If t.style <> CESEnum_TabStyle.ESTS_1 AndAlso Not book.IsReadOnly Then sb.Append("<a class=""lnk"" href=""#"" onclick=""return esAddRows(this)"">加行</a>")
            Next
            sb.Append(EsMsChart.ChartImgs(Session, ViewState("k"), sh))
            sb.Append("</fieldset>")
        Next
        sb.Append(ToolsHtml(book))
        litForm.Text = sb.ToString
    End Sub

    ''' <summary>
    ''' The input of field f: a list field picks among its standard list's items, a tree field opens popupTree.aspx
    ''' beside its text box, a dynamic field the picker of the standard that its rule names for the row (esDyn), a
    ''' fingerprint field the match of a press (esFp).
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
        ElseIf f.opCondSpec <> "" AndAlso dis = "" Then
            Return box & String.Format("<input type=""button"" value=""..."" onclick=""esDyn(this, {0})"" />", f.Id)
        ElseIf f.FpSign AndAlso dis = "" Then
            Return box & "<input type=""button"" value=""指纹"" onclick=""esFp(this)"" />"
        End If
        Return box & LinkHtml(f)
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
        ' The book's cells again as the form shows them from here on: the filled rows and blank ones under them.
        Dim bd As BookData = CType(Session("bookDatas"), Hashtable)(book.kk)
        m_book.FillCells(bd) : bb.moArrV = bd.ArrV
        EsWebCore.SaveBookToSession(Me, bb)
        litSave = "<iframe name=""preSave"" id=""preSave"" src=""" & HttpUtility.HtmlAttributeEncode(PreSaveUrl(book)) & """></iframe>"
    End Sub

    ''' <summary>The save dialog of book.</summary>
    Private Function PreSaveUrl(ByVal book As BookProp) As String
        Return String.Format("preSave.aspx?k={0}&repref={1}&rcId={2}&wiId={3}&aepUrl={4}",
            book.kk, HttpUtility.UrlEncode(book.RtId), HttpUtility.UrlEncode(book.RcId), HttpUtility.UrlEncode(book.WiId), HttpUtility.UrlEncode(ViewState("aepUrl")))
    End Function

#Region "Links, attachments, printing and charts: what the form's script links.js works with"
    ''' <summary>Beside a link field's box, a link that follows it (openLink.aspx, in a new window, the form's cells POSTed).</summary>
    Private Function LinkHtml(ByVal f As ESxlField) As String
        Return If(f.linkType = 0, "", String.Format("<a class=""lnk"" href=""#"" onclick=""return esLink(this, {0})"">链接</a>", f.Id))
    End Function

    ''' <summary>
    ''' The form's attachments (with delete links on a form that can be edited), the upload frame FileUploadStatus.aspx
    ''' with the field that the file goes on, and the print button; data-cells maps each field to its cell [sheet, r, c] and
    ''' what a change to it asks requestCal.aspx for (auto: 1 its formulas, 3 also its fill rules, those of ts/t/f/@rules).
    ''' </summary>
    Private Function ToolsHtml(ByVal book As BookProp) As String
        Dim cells As New List(Of String), fields As New Text.StringBuilder, sheets As New List(Of Integer)(m_book.SheetNos())
        For i As Integer = 1 To m_tables.Count
            Dim t As ESxlTable = m_tables.Item(i)
            For Each f As ESxlField In t.Fields
                cells.Add(String.Format("""{0}"":[{1},{2},{3},{4}]", f.Id, sheets.IndexOf(t.Sheet), f.r, f.c, If(m_tp.SelectSingleNode("ts/t/f[@i='" & f.Id & "' and @rules]") Is Nothing, 1, 3)))
                If t.style = CESEnum_TabStyle.ESTS_1 Then fields.AppendFormat("<option value=""{0}|{1}-{2}-{3}"">{4}</option>", f.Id, sheets.IndexOf(t.Sheet), f.r, f.c, HttpUtility.HtmlEncode(f.Name))
            Next
        Next
        Dim sb As New Text.StringBuilder(String.Format("<div id=""esTools"" data-k=""{0}"" data-rc=""{1}"" data-cells=""{2}"">", book.kk, HttpUtility.HtmlAttributeEncode(book.RcId), HttpUtility.HtmlAttributeEncode("{" & String.Join(",", cells) & "}")))
        sb.Append(FileUpload.ListHtml(thisConn.localDba, book.kk, Not book.IsReadOnly))
        If Not book.IsReadOnly Then sb.AppendFormat("<div class=""upload""><select id=""upFld"">{0}</select><select id=""upOp""><option value=""InsertFile"">附件</option><option value=""InsertImage"">图片</option></select><br /><iframe id=""upFrame"" style=""height:70px"" src=""../RequestUrl/FileUploadStatus.aspx?k={1}"" onload=""esUpFrame(this)""></iframe></div>", fields, book.kk)
        Return sb.Append("<input type=""button"" id=""btnPrint"" value=""打印"" onclick=""esPrint()"" /></div>").ToString
    End Function
#End Region

    ''' <summary>The frame of the save dialog, once Save was pressed.</summary>
    Public litSave As String = ""
End Class
