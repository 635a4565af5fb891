Option Strict On
Option Explicit On


Partial Public Class Scratch
'''<summary>
'''Form1 控件。
'''</summary>
'''<remarks>
'''自动生成的字段。
'''若要进行修改，请将字段声明从设计器文件移到后置代码文件。
'''</remarks>
Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

'''<summary>
'''txtOldValue 控件。
'''</summary>
'''<remarks>
'''自动生成的字段。
'''若要进行修改，请将字段声明从设计器文件移到后置代码文件。
'''</remarks>
Protected WithEvents txtOldValue As Global.System.Web.UI.HtmlControls.HtmlInputHidden

'''<summary>
'''tvTreeView 控件。
'''</summary>
'''<remarks>
'''自动生成的字段。
'''若要进行修改，请将字段声明从设计器文件移到后置代码文件。
'''</remarks>
Protected WithEvents tvTreeView As Global.Microsoft.Web.UI.WebControls.TreeView

'''<summary>
'''TextBox1 控件。
'''</summary>
'''<remarks>
'''自动生成的字段。
'''若要进行修改，请将字段声明从设计器文件移到后置代码文件。
'''</remarks>
Protected WithEvents TextBox1 As Global.System.Web.UI.WebControls.TextBox

'''<summary>
'''btnOK 控件。
'''</summary>
'''<remarks>
'''自动生成的字段。
'''若要进行修改，请将字段声明从设计器文件移到后置代码文件。
'''</remarks>
Protected WithEvents btnOK As Global.System.Web.UI.WebControls.Button
End Class
