Partial Public Class sysTmpAuth

    '''<summary>
    '''Form1 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''chkAll 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents chkAll As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''selFld 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents selFld As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''divAcl 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents divAcl As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''tdTab1 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents tdTab1 As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''tdTab2 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents tdTab2 As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''tdTab3 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents tdTab3 As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''tab1 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents tab1 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''selReadScope 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents selReadScope As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''chkSelf 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents chkSelf As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''chkBySub 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents chkBySub As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''chkFld1 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents chkFld1 As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''selFld1 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents selFld1 As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''chkFld2 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents chkFld2 As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''selFld2 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents selFld2 As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''chkFld3 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents chkFld3 As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''selFld3 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents selFld3 As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''chkFld4 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents chkFld4 As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''selFld4 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents selFld4 As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''chkFld5 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents chkFld5 As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''txtDesc 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents txtDesc As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''tab2 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents tab2 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''selhideScope 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents selhideScope As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''divSelFld 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents divSelFld As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''tvTreeView 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents tvTreeView As Global.System.Web.UI.WebControls.TreeView

    '''<summary>
    '''tab3 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents tab3 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''selScope 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents selScope As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''chkOnlySelf 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents chkOnlySelf As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''divFld 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents divFld As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''tv2 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents tv2 As Global.System.Web.UI.WebControls.TreeView

    '''<summary>
    '''btnAddRole 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents btnAddRole As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''btnAddUser 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents btnAddUser As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''btnDelItem 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents btnDelItem As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''btnAcl 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents btnAcl As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''btnSave 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents btnSave As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''btnCancel 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents btnCancel As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''linkSave 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents linkSave As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''hidRoleIds 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents hidRoleIds As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidRoleNames 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents hidRoleNames As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidData 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents hidData As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidRtId 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents hidRtId As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidRtName 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents hidRtName As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidIsOuter 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents hidIsOuter As Global.System.Web.UI.HtmlControls.HtmlInputHidden
End Class
