Option Strict On
Option Explicit On


Partial Public Class sysDeptsSet

    '''<summary>
    '''frmDepts control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents frmDepts As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''tvTreeView control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tvTreeView As Global.System.Web.UI.WebControls.TreeView

    '''<summary>
    '''frmGrd control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents frmGrd As Global.System.Web.UI.HtmlControls.HtmlGenericControl
End Class
