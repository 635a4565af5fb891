Imports System.Web.UI.WebControls
Imports System.Xml

''' <summary>
''' Page helpers of the work item lists: sorting, the grids' look, the group and date filters, tree nodes and
''' JSON from XML.
''' </summary>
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

    ''' <summary>Gives a grid the header and row look of the grid style.</summary>
    Public Shared Sub DataStyleSet(ByVal g As DataGrid, ByVal style As inc.styleInfo)
        With g.HeaderStyle
            .BackColor = Drawing.Color.FromName(style.thBgColor)
            .ForeColor = Drawing.Color.FromName(style.thbgFontColor)
            If style.thbgFontName <> "" Then .Font.Name = style.thbgFontName
            If style.thbgFontSize > 0 Then .Font.Size = FontUnit.Point(style.thbgFontSize)
            .Font.Bold = style.setBold <> 0
        End With
        With g.ItemStyle
            .BackColor = Drawing.Color.FromName(style.HbgColor)
            .ForeColor = Drawing.Color.FromName(style.HbgFontColor)
            If style.HbgFontName <> "" Then .Font.Name = style.HbgFontName
            If style.HbgFontSize > 0 Then .Font.Size = FontUnit.Point(style.HbgFontSize)
            .Font.Bold = style.setHBold <> 0
        End With
        g.SelectedItemStyle.BackColor = Drawing.Color.FromName(style.thselBgColor)
    End Sub

    ''' <summary>Marks the sorted column's header with ▲ (asc) or ▼ (desc).</summary>
    Public Shared Sub setGridHeaderText(ByVal g As DataGrid, ByVal sort As String)
        Dim fld As String = "", ord As Long
        getOrderInfo(sort, fld, ord)
        If fld = "" OrElse g.Controls.Count = 0 Then Return
        Dim head As DataGridItem = CType(g.Controls(0).Controls(0), DataGridItem)
        For Each c As TableCell In head.Cells
            For Each l As Control In c.Controls
                If TypeOf l Is LinkButton AndAlso CType(l, LinkButton).CommandArgument = fld Then
                    CType(l, LinkButton).Text &= If(ord = ESCommon.CESEnum_OrdType.OrdType_Desc, " ▼", " ▲")
                End If
            Next
        Next
    End Sub

    ''' <summary>Colours a row when the pointer is over it (over) and when it leaves (out).</summary>
    Public Shared Sub SetGridBgColorOnMouseover(ByVal item As DataGridItem, ByVal sel As String, ByVal over As String, ByVal out As String)
        If item.ItemType <> ListItemType.Item AndAlso item.ItemType <> ListItemType.AlternatingItem Then Return
        If over <> "" Then item.Attributes("onmouseover") = "this.style.backgroundColor='" & HttpUtility.JavaScriptStringEncode(over) & "'"
        If out <> "" Then item.Attributes("onmouseout") = "this.style.backgroundColor='" & HttpUtility.JavaScriptStringEncode(out) & "'"
    End Sub

    ''' <summary>Starts the widest-row count of the grid id.</summary>
    Public Shared Sub InitMaxCharCount(ByVal h As Hashtable, ByVal id As String)
        h(id.ToLower) = 0
    End Sub

    ''' <summary>Lets the rows wrap when the widest row (in bytes) is wider than the page can show (200 bytes).</summary>
    Public Shared Sub SetGridWrapOrNo(ByVal g As DataGrid, ByVal style As inc.styleInfo, ByVal maxChars As Integer)
        g.ItemStyle.Wrap = maxChars > 200 OrElse style.setHWeight = 1
    End Sub

    ''' <summary>Opens every folder above a tree node.</summary>
    Public Shared Sub ExpandNodeParantAll(ByVal node As TreeNode)
        Dim p As TreeNode = node.Parent
        Do While p IsNot Nothing
            p.Expanded = True
            p = p.Parent
        Loop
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

    ''' <summary>The common filter (getComFilter) as xml for the form tables: &lt;filter/&gt;, with start and end dates when set.</summary>
    Public Shared Function getComFilterXml(ByRef thisConn As connInfo, ByVal page As Page) As String
        Dim s As String = getComFilter(thisConn, page)
        If s = "no" Then Return s
        Dim doc As New XmlDocument, root As XmlElement = doc.CreateElement("filter")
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
