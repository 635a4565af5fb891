'''<summary>
'''Main_todoViews class.
'''</summary>
Partial Public Class Main_todoViews

    '''<summary>
    '''form1 control.
    '''</summary>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''btnGotoCond control.
    '''</summary>
    Protected WithEvents btnGotoCond As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''btnBatchDowi control.
    '''</summary>
    Protected WithEvents btnBatchDowi As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lblRecordNum control.
    '''</summary>
    Protected WithEvents lblRecordNum As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''btnFirst control.
    '''</summary>
    Protected WithEvents btnFirst As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lblFirst control.
    '''</summary>
    Protected WithEvents lblFirst As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''btnPre control.
    '''</summary>
    Protected WithEvents btnPre As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lblPre control.
    '''</summary>
    Protected WithEvents lblPre As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''btnNext control.
    '''</summary>
    Protected WithEvents btnNext As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lblNext control.
    '''</summary>
    Protected WithEvents lblNext As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''btnLast control.
    '''</summary>
    Protected WithEvents btnLast As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lblLast control.
    '''</summary>
    Protected WithEvents lblLast As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblCurPage control.
    '''</summary>
    Protected WithEvents lblCurPage As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblPageNum control.
    '''</summary>
    Protected WithEvents lblPageNum As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtCurPage control.
    '''</summary>
    Protected WithEvents txtCurPage As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''btnGo control.
    '''</summary>
    Protected WithEvents btnGo As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''dbGrid1 control.
    '''</summary>
    Protected WithEvents dbGrid1 As Global.System.Web.UI.WebControls.DataGrid

    '''<summary>
    '''panelMain control.
    '''</summary>
    Protected WithEvents panelMain As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''fresh control.
    '''</summary>
    Protected WithEvents fresh As Global.System.Web.UI.HtmlControls.HtmlInputHidden
End Class
