Option Strict On
Option Explicit On

Partial Public Class sysTmpSet

    '''<summary>
    '''Head1 控件。
    '''</summary>
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead

    '''<summary>
    '''Form1 控件。
    '''</summary>
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''tvTreeView 控件。
    '''</summary>
    Protected WithEvents tvTreeView As Global.System.Web.UI.WebControls.TreeView

    '''<summary>
    '''frmGrd 控件。
    '''</summary>
    Protected WithEvents frmGrd As Global.System.Web.UI.HtmlControls.HtmlGenericControl
End Class
