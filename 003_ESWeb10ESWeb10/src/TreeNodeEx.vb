Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class TreeNodeEx
  Inherits TreeNode

  Protected Overrides Sub RenderPreText(ByVal writer As System.Web.UI.HtmlTextWriter)
    ' Queued before the base call so the next rendered tag gets them; the page must define
    ' nodeClicked, which reads the node's value from the value attribute.
    writer.AddAttribute("onclick", "nodeClicked(this);")
    writer.AddAttribute("value", Me.Value)
    MyBase.RenderPreText(writer)
  End Sub


End Class
