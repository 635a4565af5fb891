' Binds the page's data expressions on first load only, and only when mRm is set; postbacks run no
' server logic here.
Imports System.Web.UI
Imports System.Resources
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Public Class ProcStateTree_
    Inherits ESBasePage

    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '在此处放置用户代码以初始化页面
        If Not IsPostBack Then
            If Not mRm Is Nothing Then
                Me.Page.DataBind()
            End If
        End If
    End Sub

End Class
