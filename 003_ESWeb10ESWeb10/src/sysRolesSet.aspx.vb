' Code-behind of sys/sysRolesSet.aspx ("角色设置" of main/left_sys.aspx), which the menu links
' to: the roles, each opening its users (sysRoleUser.aspx) in the frame frmRoleUser; sysRoleUser hands back to the
' markup's AfterRoleUser.
Public Class sysRolesSet
    Inherits ESBasePage

    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents divRoles As System.Web.UI.HtmlControls.HtmlGenericControl

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Session("conn") Is Nothing Then
            errWindow.errDebug(Me, 3859, mRm.GetString("S00272"), True)
            Exit Sub
        End If

        Dim oRoles As New ESSa10.ESRoles
        Try
            oRoles.conn(thisConn.m_state)
            If Not oRoles.GetAll(True) Then
                errWindow.errDebug(Me, oRoles.errNumber, oRoles.errDescription, True)
                Exit Sub
            End If
            Dim Table As New System.Web.UI.HtmlControls.HtmlTable
            Table.ID = "tbRoles"
            ' One row a role: its name links to its users, with the arguments that sysRoleUser reads.
            For i As Integer = 1 To oRoles.Count
                Dim Row As New System.Web.UI.HtmlControls.HtmlTableRow
                Dim Cell As New System.Web.UI.HtmlControls.HtmlTableCell
                Dim Link As New System.Web.UI.HtmlControls.HtmlAnchor
                With oRoles.Item(i)
                    Link.InnerText = .Name
                    Link.HRef = "sysRoleUser.aspx?roleId=" & .Id & "&roleName=" & Server.UrlEncode(.Name) & "&builtIn=" & IIf(.BuiltIn, 1, 0)
                End With
                Link.Target = "frmRoleUser"
                Cell.Controls.Add(Link)
                Row.Cells.Add(Cell)
                Table.Rows.Add(Row)
            Next
            divRoles.Controls.Add(Table)
        Catch ex As Exception
            errWindow.errDebug(Me, -3001, ex.Message, True)
        Finally
            oRoles = Nothing
        End Try
    End Sub

End Class
