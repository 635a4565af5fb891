Option Strict On
Option Explicit On


Partial Public Class frmSelectTmp

    '''<summary>
    '''Head1 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead

    '''<summary>
    '''Form1 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''tvTreeView 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents tvTreeView As Global.System.Web.UI.WebControls.TreeView

    '''<summary>
    '''td_selUser 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents td_selUser As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''txtNames 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents txtNames As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''divTmps 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents divTmps As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''hidRow 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents hidRow As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidIds 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents hidIds As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidNames 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents hidNames As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidTmpName 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents hidTmpName As Global.System.Web.UI.HtmlControls.HtmlInputHidden
End Class
