''' <summary>
''' Sets up the export dialog for a view. On first load with a session connection, it restores the
''' last save path from the ESWeb2 cookie and the last file type from the ExportFileType cookie,
''' then data-binds. The type values "0", "1" and "2" check the matching radio button; any other
''' value leaves the default from the markup.
''' </summary>
Public Class exportView
    Inherits ESBasePage
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents rdoFileType0 As System.Web.UI.WebControls.RadioButton
    Protected WithEvents rdoFileType2 As System.Web.UI.WebControls.RadioButton
    Protected WithEvents rdoFileType1 As System.Web.UI.WebControls.RadioButton
    Protected WithEvents rdoCurrentPage As System.Web.UI.WebControls.RadioButton
    Protected WithEvents rdoAll As System.Web.UI.WebControls.RadioButton
    Protected WithEvents txtPath As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtFileName As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents tdOk As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents message As System.Web.UI.HtmlControls.HtmlTableCell
    Private mbCanExport As Boolean = False

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not IsPostBack Then


            ' Without a connection the error is shown, and the cookie restore and DataBind are
            ' skipped.
            If Session("conn") Is Nothing Then
                errWindow.errDebug(Me, 3859, mRm.GetString("S00272"), True)
                Exit Sub
            End If
            Dim sFileType As String
            Dim sPath As String
            sPath = WebPubFunc.GetCookie(Request, "ESWeb2", "userPathView", "")
            If Not String.IsNullOrEmpty(sPath) Then
                ' The cookie holds the path URL-encoded, so it is decoded before display.
                txtPath.Value = Server.UrlDecode(sPath)
            End If
            sFileType = WebPubFunc.GetCookie(Request, "ExportFileType", "ExportFileType", "")
            If Not String.IsNullOrEmpty(sFileType) Then
                If sFileType = "0" Then
                    rdoFileType0.Checked = True
                ElseIf sFileType = "1" Then
                    rdoFileType1.Checked = True
                ElseIf sFileType = "2" Then
                    rdoFileType2.Checked = True
                End If
            End If
            Me.DataBind()
        End If
    End Sub

End Class
