Partial Public Class left_begin1

    '''<summary>
    '''form1 control.
    '''</summary>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''tvTreeView control.
    '''</summary>
    Protected WithEvents tvTreeView As Global.System.Web.UI.WebControls.TreeView
End Class
