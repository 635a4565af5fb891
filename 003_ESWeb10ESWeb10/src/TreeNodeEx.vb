Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class TreeNodeEx
  Inherits TreeNode

  Protected Overrides Sub RenderPreText(ByVal writer As System.Web.UI.HtmlTextWriter)
    ' Queued before the base call so the next rendered tag gets it; the page must define
    ' nodeClicked.
    writer.AddAttribute("onclick", "nodeClicked(this);")
    MyBase.RenderPreText(writer)
  End Sub


End Class
