Option Strict On
Option Explicit On


Partial Public Class selUser1

    '''<summary>
    '''Form1 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''cboDR 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents cboDR As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''tvTreeView 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents tvTreeView As Global.System.Web.UI.WebControls.TreeView

    '''<summary>
    '''cboDept 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents cboDept As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''igrid 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents igrid As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lstSelUsers 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents lstSelUsers As Global.System.Web.UI.WebControls.ListBox

    '''<summary>
    '''hidselUser 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents hidselUser As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidselIds 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents hidselIds As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidUsers 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents hidUsers As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidIds 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents hidIds As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidDepts 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents hidDepts As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidRoles 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents hidRoles As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidExceptCom 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents hidExceptCom As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidrtId 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents hidrtId As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidAssignedUsers 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents hidAssignedUsers As Global.System.Web.UI.HtmlControls.HtmlInputHidden
End Class
