Partial Public Class Main_head

    '''<summary>
    '''pnlOwn control.
    '''</summary>
    Protected WithEvents pnlOwn As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''pnlMenuSys control.
    '''</summary>
    Protected WithEvents pnlMenuSys As Global.System.Web.UI.HtmlControls.HtmlGenericControl
End Class
