' A tree view whose nodes render their Value as an HTML attribute.
Imports ESWeb10.ESWeb10
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Global.ESWeb10

Public Class TreeViewEx
    Inherits TreeView

    Protected Overrides Function CreateNode() As TreeNode
        Return New TreeNodeEx
    End Function
End Class

Public Class TreeNodeEx
    Inherits TreeNode

    Protected Overrides Sub RenderPreText(ByVal writer As HtmlTextWriter)
        ' Added before the base pre-text, so client script can read each node's value.
        writer.AddAttribute("value", Me.Value)
        MyBase.RenderPreText(writer)
    End Sub
End Class
End Namespace
