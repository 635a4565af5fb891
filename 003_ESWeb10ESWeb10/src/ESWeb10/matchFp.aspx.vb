' Code-behind for a page whose load handler does nothing.
Imports ESWeb10.ESWeb10
Namespace Global.ESWeb10
Public Class matchFp
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

End Class
End Namespace
