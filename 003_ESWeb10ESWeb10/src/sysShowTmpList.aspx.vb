' Code-behind of sys/sysShowTmpList.aspx?n=T<folder id> (T-1: all templates), the frame beside sysTmpSet's folder tree,
' which sysTmpSet links to: the templates of the folder; the markup opens a template's
' rights (sysTmpAuth.aspx) or designers (sysTmpDesigner.aspx) in its frame frmAcl, and they hand back to its closeAcl.
Public Class sysShowTmpList
    Inherits ESBasePage

    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents divTmps As System.Web.UI.HtmlControls.HtmlGenericControl

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Session("conn") Is Nothing Then
            errWindow.errDebug(Me, 3859, mRm.GetString("S00272"), True)
            Exit Sub
        End If

        Dim oClass As ESCore.ESTmpClass = New ESCore.ESTmpClassClass
        Dim oTmps As ESCore.ESTmps = New ESCore.ESTmpsClass
        Dim oFilter As New ESCore.CESType_FilterTmp
        Dim sFolder As String = Nothing
        Try
            ' The folder's full name, which its templates carry as their ClassFullName.
            Dim id As String = Mid(Request.QueryString("n") & "", 2)
            oClass.conn(thisConn.m_state)
            If Not oClass.GetAll(0, False) Then
                errWindow.errDebug(Me, oClass.errNumber, oClass.errDescription, True)
                Exit Sub
            End If
            For i As Integer = 1 To oClass.Count
                If CStr(oClass.Item(i).Id) = id Then sFolder = oClass.Item(i).FullName
            Next

            oFilter.userId = thisConn.m_state.userId
            oTmps.conn(thisConn.m_state)
            oTmps.setFilter(oFilter)
            If Not oTmps.GetAll() Then
                errWindow.errDebug(Me, oTmps.errNumber, oTmps.errDescription, True)
                Exit Sub
            End If

            ' One row a template: its id (hidden) and name; a click selects it for the markup's buttons.
            Dim Table As New System.Web.UI.HtmlControls.HtmlTable
            Table.ID = "tbTmps"
            For i As Integer = 1 To oTmps.Count
                With oTmps.Item(i)
                    If id = "-1" OrElse .ClassFullName = sFolder Then
                        Dim Row As New System.Web.UI.HtmlControls.HtmlTableRow
                        For Each s As String In {.rtId, .rtName}
                            Dim Cell As New System.Web.UI.HtmlControls.HtmlTableCell
                            Cell.InnerText = s
                            Row.Cells.Add(Cell)
                        Next
                        Row.Cells(0).Style.Add("display", "none")
                        Row.Attributes.Add("onclick", "setRow(" & Table.Rows.Count & ")")
                        Table.Rows.Add(Row)
                    End If
                End With
            Next
            divTmps.Controls.Add(Table)
        Catch ex As Exception
            errWindow.errDebug(Me, -3001, ex.Message, True)
        Finally
            oClass = Nothing
            oTmps = Nothing
        End Try
    End Sub

End Class
