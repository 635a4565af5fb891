' Shows a localized label and, on the first load of a session with a connection, deletes old files
' from the chart folder. Without a connection it reports an error instead.
Imports ESCore
Public Class Appfunc_downLoadXL
    Inherits ESBasePage
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    
    Protected WithEvents l1 As System.Web.UI.WebControls.Label

    Protected Sub Page_Init1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        l1.Text = mRm.GetString("S00190")
    End Sub
    
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Session("conn") Is Nothing Then
            errWindow.errDebug(Me, 3859, mRm.GetString("S00272"), True)
            Page.DataBind()
            Exit Sub
        End If
        If Not IsPostBack Then
            ' This runs only on the first load, so postbacks don't repeat the cleanup.
            Call PubWeb.DeleteOldFileInDir(Server.MapPath("../chart"))
            Page.DataBind()
        End If
    End Sub

End Class
