Option Strict On
Option Explicit On

Partial Public Class sysSelectDepts

    '''<summary>
    '''Form1 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''txtDept 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents txtDept As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''tvTreeView 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents tvTreeView As Global.System.Web.UI.WebControls.TreeView

    '''<summary>
    '''hidnoMulti 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents hidnoMulti As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidDeptids 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents hidDeptids As Global.System.Web.UI.HtmlControls.HtmlInputHidden
End Class
