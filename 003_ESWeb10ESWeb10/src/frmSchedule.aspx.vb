' Binds data, rejects requests without a usable session connection, and on first load copies the
' query value v into the hidden field hidV when that value is present.
Partial Public Class frmSchedule : Inherits ESBasePage
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.Page.DataBind()
        If Session("conn") Is Nothing OrElse thisConn.workByReplacer Then
            errWindow.errDebug(Me, 3859, mRm.GetString("S00272"), True)
            Exit Sub
        End If
        If Not IsPostBack Then
            Dim v As String = Request.QueryString("v")
            If String.IsNullOrEmpty(v) Then
                Exit Sub
            Else
                Me.hidV.Value = v
            End If
        End If
    End Sub

End Class
