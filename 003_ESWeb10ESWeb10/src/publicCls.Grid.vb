Imports System.Web.UI.WebControls
Imports System.Xml

''' <summary>Grid and tree helpers of the list and administration pages: sorting, the grids' look, the group and date
''' filters, tree nodes and JSON from XML.</summary>
Partial Public Class publicCls
    ''' <summary>Splits a sort "field asc|desc" into the field and the order (1 for desc); "" gives no field.</summary>
    Public Shared Sub getOrderInfo(ByVal sort As String, ByRef fld As String, ByRef ord As Long)
        fld = ""
        ord = ESCommon.CESEnum_OrdType.OrdType_Asc
        If String.IsNullOrEmpty(sort) Then Return
        Dim p As Integer = sort.LastIndexOf(" ")
        fld = If(p < 0, sort, sort.Substring(0, p)).Trim
        If p >= 0 AndAlso sort.Substring(p + 1).Trim.ToLower = "desc" Then ord = ESCommon.CESEnum_OrdType.OrdType_Desc
    End Sub

    ''' <summary>Gives the grid's header the colours and font of the user's grid style; unset values leave the grid's own.</summary>
    Public Shared Sub DataStyleSet(ByVal grid As DataGrid, ByVal style As styleInfo)
        If Not String.IsNullOrEmpty(style.thBgColor) Then grid.HeaderStyle.BackColor = Drawing.ColorTranslator.FromHtml(style.thBgColor)
        If Not String.IsNullOrEmpty(style.thbgFontColor) Then grid.HeaderStyle.ForeColor = Drawing.ColorTranslator.FromHtml(style.thbgFontColor)
        If Not String.IsNullOrEmpty(style.thbgFontName) Then grid.HeaderStyle.Font.Name = style.thbgFontName
        If style.thbgFontSize > 0 Then grid.HeaderStyle.Font.Size = FontUnit.Point(style.thbgFontSize)
        grid.HeaderStyle.Font.Bold = style.setBold <> 0
        If Not String.IsNullOrEmpty(style.HbgColor) Then grid.ItemStyle.BackColor = Drawing.ColorTranslator.FromHtml(style.HbgColor)
        If Not String.IsNullOrEmpty(style.HbgFontColor) Then grid.ItemStyle.ForeColor = Drawing.ColorTranslator.FromHtml(style.HbgFontColor)
        If Not String.IsNullOrEmpty(style.thselBgColor) Then grid.SelectedItemStyle.BackColor = Drawing.ColorTranslator.FromHtml(style.thselBgColor)
    End Sub

    ''' <summary>Marks the header of the column that sortExp ("col" or "col DESC") sorts by with an arrow.</summary>
    Public Shared Sub setGridHeaderText(ByVal grid As DataGrid, ByVal sortExp As String)
        If String.IsNullOrEmpty(sortExp) Then Return
        Dim parts As String() = sortExp.Trim.Split(" "c)
        Dim mark As String = If(parts.Length > 1 AndAlso parts(1).ToUpper = "DESC", " ▼", " ▲")
        If grid.Controls.Count = 0 Then Return
        For Each row As Control In grid.Controls(0).Controls
            Dim item As DataGridItem = TryCast(row, DataGridItem)
            If item Is Nothing OrElse item.ItemType <> ListItemType.Header Then Continue For
            For Each cell As TableCell In item.Cells
                For Each c As Control In cell.Controls
                    Dim lb As LinkButton = TryCast(c, LinkButton)
                    If lb IsNot Nothing AndAlso lb.CommandArgument = parts(0) Then lb.Text &= mark
                Next
            Next
        Next
    End Sub

    ''' <summary>A row takes overColor under the mouse and outColor after, unless it is the selected row (selColor).</summary>
    Public Shared Sub SetGridBgColorOnMouseover(ByVal item As DataGridItem, ByVal selColor As String, ByVal overColor As String, ByVal outColor As String)
        item.Attributes("onmouseover") = "if(this.style.backgroundColor!='" & selColor & "')this.style.backgroundColor='" & overColor & "'"
        item.Attributes("onmouseout") = "if(this.style.backgroundColor!='" & selColor & "')this.style.backgroundColor='" & outColor & "'"
    End Sub

    ''' <summary>Starts the widest-row count of the grid id.</summary>
    Public Shared Sub InitMaxCharCount(ByVal h As Hashtable, ByVal id As String)
        h(id.ToLower) = 0
    End Sub

    ''' <summary>Lets the rows wrap when the widest row (in bytes) is wider than the page can show (200 bytes).</summary>
    Public Shared Sub SetGridWrapOrNo(ByVal g As DataGrid, ByVal style As inc.styleInfo, ByVal maxChars As Integer)
        g.ItemStyle.Wrap = maxChars > 200 OrElse style.setHWeight = 1
    End Sub

    ''' <summary>Expands every node above node, so that it shows.</summary>
    Public Shared Sub ExpandNodeParantAll(ByVal node As TreeNode)
        Dim p As TreeNode = node.Parent
        While p IsNot Nothing
            p.Expanded = True
            p = p.Parent
        End While
    End Sub

    ''' <summary>
    ''' Keeps the group that a grouped-record tree node names (fldId and fldV: "_$"-ended, URL-encoded lists) as
    ''' Session("grpFilter"): &lt;filter&gt;&lt;f id="" v=""/&gt;...&lt;/filter&gt;, or "" when the request names none.
    ''' </summary>
    Public Shared Sub SaveGrpFilterToSession(ByVal page As Page, ByVal request As HttpRequest)
        Dim ids As String = request.QueryString("fldId"), vs As String = request.QueryString("fldV")
        page.Session("grpFilter") = ""
        If String.IsNullOrEmpty(ids) OrElse vs Is Nothing Then Return
        Dim doc As New XmlDocument, root As XmlElement = doc.CreateElement("filter")
        Dim a As String() = Split(ids, "_$"), b As String() = Split(vs, "_$")
        For i As Integer = 0 To Math.Min(a.Length, b.Length) - 1
            If a(i) = "" Then Continue For
            Dim f As XmlElement = doc.CreateElement("f")
            f.SetAttribute("id", HttpUtility.UrlDecode(a(i)))
            f.SetAttribute("v", HttpUtility.UrlDecode(b(i)))
            root.AppendChild(f)
        Next
        page.Session("grpFilter") = root.OuterXml
    End Sub

    ''' <summary>
    ''' The common filter (getComFilter) as xml for the form tables: &lt;filter/&gt;, with start and end dates when set, in
    ''' the group that the list was opened on (Session("grpFilter")).
    ''' </summary>
    Public Shared Function getComFilterXml(ByRef thisConn As connInfo, ByVal page As Page) As String
        Dim s As String = getComFilter(thisConn, page)
        If s = "no" Then Return s
        Dim doc As New XmlDocument, root As XmlElement = doc.CreateElement("filter")
        If CStr(page.Session("grpFilter")) <> "" Then doc.LoadXml(page.Session("grpFilter")) : root = doc.DocumentElement
        Dim d As String() = s.Split(","c)
        If d.Length = 2 Then
            root.SetAttribute("start", d(0))
            root.SetAttribute("end", d(1))
        End If
        Return root.OuterXml
    End Function

    ''' <summary>
    ''' An element as JSON: its attributes as members, and its child elements in "children" (an array), e.g.
    ''' &lt;proc id="1"&gt;&lt;wi id="2"/&gt;&lt;/proc&gt; gives {"id":"1","children":[{"id":"2"}]} (member order may vary).
    ''' </summary>
    Public Shared Function Xml2Json(ByVal e As XmlElement, ByVal needESC As Boolean) As String
        Return JsonTools.toJson(Xml2Table(e), needESC)
    End Function

    Private Shared Function Xml2Table(ByVal e As XmlElement) As Hashtable
        Dim h As New Hashtable
        For Each a As XmlAttribute In e.Attributes
            h(a.Name) = a.Value
        Next
        Dim l As New ArrayList
        For Each c As XmlNode In e.ChildNodes
            If TypeOf c Is XmlElement Then l.Add(Xml2Table(CType(c, XmlElement)))
        Next
        If l.Count > 0 Then h("children") = l
        Return h
    End Function
End Class
