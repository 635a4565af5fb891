Option Strict On
Option Explicit On

Partial Public Class sysSelectUsers

    '''<summary>
    '''Form1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''tvTreeView control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tvTreeView As TreeViewEx

    '''<summary>
    '''divUsers control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divUsers As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''grd control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents grd As Global.System.Web.UI.WebControls.DataGrid

    '''<summary>
    '''txtNames control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtNames As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''refreshSelf control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents refreshSelf As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''hidIds control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hidIds As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidNames control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hidNames As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidDNames control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hidDNames As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidLogin control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hidLogin As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidrootDeptId control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hidrootDeptId As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidbuiltInIds control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hidbuiltInIds As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidInfo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hidInfo As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidDeptIds control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hidDeptIds As Global.System.Web.UI.HtmlControls.HtmlInputHidden
End Class
