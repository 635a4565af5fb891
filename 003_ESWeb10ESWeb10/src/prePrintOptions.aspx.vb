''' <summary>
''' Binds the print options page's data expressions on the first request only, and skips binding
''' whenever mRm is Nothing.
''' </summary>
Public Class prePrintOptions
    Inherits ESBasePage

    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm


    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '在此处放置用户代码以初始化页面
        If Not IsPostBack Then
            If Not mRm Is Nothing Then Page.DataBind()
        End If

    End Sub


End Class
