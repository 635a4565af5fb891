' Stand-in for the IE WebControls TreeView (Microsoft.Web.UI.WebControls): only the members that
' 003's pages call. It renders the tree as nested lists of links that any browser shows; a node's source of children
' (TreeNodeSrc, TREENODES XML) is fetched by a script on the client, as the real control's client does.
Imports System.Collections.ObjectModel

Public Class TreeNode
    Public Property ID As String = ""
    Public Property Text As String = ""
    Public Property NavigateUrl As String = ""
    Public Property Target As String = ""
    Public Property ImageUrl As String = ""
    Public Property ExpandedImageUrl As String = ""
    ''' <summary>The node's kind (rendered as its class), and whether it shows a check box.</summary>
    Public Property Type As String = ""
    Public Property CheckBox As Boolean
    ''' <summary>The URL of the TREENODES XML that gives the node's children (TREENODE: Text, NavigateUrl, Target; nested).</summary>
    Public Property TreeNodeSrc As String = ""
    Public ReadOnly Property Nodes As New TreeNodeCollection
End Class

Public Class TreeNodeCollection
    Inherits Collection(Of TreeNode)
End Class

Public Class TreeViewClickEventArgs
    Inherits EventArgs
    Public Property Node As String
End Class

Public Class TreeViewSelectEventArgs
    Inherits EventArgs
    Public Property OldNode As String
    Public Property NewNode As String
End Class

Public Class TreeView
    Inherits WebControl
    Implements IPostBackEventHandler

    Public Property SystemImagesPath As String = ""
    Public Property Target As String = ""
    Public Property ImageUrl As String = ""
    Public Property ExpandedImageUrl As String = ""
    Public ReadOnly Property Nodes As New TreeNodeCollection

    Private m_hasSrc As Boolean

    Public Event Expand(sender As Object, e As TreeViewClickEventArgs)
    Public Event SelectedIndexChange(sender As Object, e As TreeViewSelectEventArgs)

    ''' <summary>The client posts "old,new" node indexes when the selection changes.</summary>
    Public Sub RaisePostBackEvent(eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
        Dim parts = If(eventArgument, "").Split(","c)
        If parts.Length = 2 Then
            RaiseEvent SelectedIndexChange(Me, New TreeViewSelectEventArgs With {.OldNode = parts(0), .NewNode = parts(1)})
        Else
            RaiseEvent Expand(Me, New TreeViewClickEventArgs With {.Node = eventArgument})
        End If
    End Sub

    Protected Overrides ReadOnly Property TagKey As HtmlTextWriterTag
        Get
            Return HtmlTextWriterTag.Div
        End Get
    End Property

    Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
        RenderNodes(writer, Nodes)
        ' Each node with a source (li[treenodesrc]) gets the TREENODE elements that it answers as nested lists of links,
        ' opened where the node's own link opens.
        If m_hasSrc Then writer.Write("<script>(function () {" &
            "function add(li, x, t) { var ul = document.createElement('ul');" &
            " for (var c = x.firstChild; c; c = c.nextSibling) { if (c.nodeName != 'TREENODE') continue;" &
            " var n = document.createElement('li'), a = document.createElement('a'); a.href = c.getAttribute('NavigateUrl');" &
            " a.target = c.getAttribute('Target') || t; a.appendChild(document.createTextNode(c.getAttribute('Text')));" &
            " n.appendChild(a); ul.appendChild(n); add(n, c, t); }" &
            " if (ul.firstChild) li.appendChild(ul); }" &
            "var s = document.querySelectorAll('li[treenodesrc]');" &
            "for (var i = 0; i < s.length; i++) (function (li) { var r = new XMLHttpRequest(); r.open('GET', li.getAttribute('treenodesrc'));" &
            " r.onload = function () { add(li, new DOMParser().parseFromString(r.responseText, 'text/xml').documentElement, li.getElementsByTagName('a')[0].target); };" &
            " r.send(); })(s[i]); })();</script>")
    End Sub

    Private Sub RenderNodes(writer As HtmlTextWriter, nodes As TreeNodeCollection)
        If nodes.Count = 0 Then Return
        writer.RenderBeginTag(HtmlTextWriterTag.Ul)
        For Each n In nodes
            If n.ID <> "" Then writer.AddAttribute(HtmlTextWriterAttribute.Id, n.ID)
            If n.Type <> "" Then writer.AddAttribute(HtmlTextWriterAttribute.Class, n.Type)
            If n.TreeNodeSrc <> "" Then writer.AddAttribute("treenodesrc", n.TreeNodeSrc) : m_hasSrc = True
            writer.RenderBeginTag(HtmlTextWriterTag.Li)
            If n.CheckBox Then
                writer.AddAttribute(HtmlTextWriterAttribute.Type, "checkbox")
                writer.RenderBeginTag(HtmlTextWriterTag.Input)
                writer.RenderEndTag()
            End If
            Dim img = If(n.ImageUrl <> "", n.ImageUrl, ImageUrl)
            If img <> "" Then
                writer.AddAttribute(HtmlTextWriterAttribute.Src, ResolveUrl(img))
                writer.AddAttribute(HtmlTextWriterAttribute.Alt, "")
                writer.RenderBeginTag(HtmlTextWriterTag.Img)
                writer.RenderEndTag()
            End If
            If n.NavigateUrl <> "" Then
                writer.AddAttribute(HtmlTextWriterAttribute.Href, n.NavigateUrl)
                writer.AddAttribute(HtmlTextWriterAttribute.Target, If(n.Target <> "", n.Target, Target))
                writer.RenderBeginTag(HtmlTextWriterTag.A)
            Else
                writer.RenderBeginTag(HtmlTextWriterTag.Span)
            End If
            writer.WriteEncodedText(n.Text)
            writer.RenderEndTag()
            RenderNodes(writer, n.Nodes)
            writer.RenderEndTag()
        Next
        writer.RenderEndTag()
    End Sub
End Class
