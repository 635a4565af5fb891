Imports System.Web.UI.WebControls

''' <summary>
''' The DataGrid of the list pages' markup, for Mono 6.8: Mono's DataGrid saves its own style (size, borders set in
''' code) at index 9 of its view state and reads index 9 back as columns, so such a grid fails on every postback.
''' This grid keeps the style beside that state and gives it back to the style itself. Mono also numbers the
''' cells' buttons in the order their ids are first asked for, which differs between a page and its postback,
''' so a row's command would reach another column's button: here each cell's control is named after its column.
''' </summary>
Public Class MonoDataGrid
    Inherits DataGrid

    Protected Overrides Function SaveViewState() As Object
        Dim a As Object() = TryCast(MyBase.SaveViewState(), Object())
        If a Is Nothing OrElse a.Length <> 11 Then Return a
        Dim style As Object = a(9)
        a(9) = Nothing
        Return New Pair(a, style)
    End Function

    Protected Overrides Sub OnItemCreated(ByVal e As DataGridItemEventArgs)
        For c As Integer = 0 To e.Item.Cells.Count - 1
            For Each k As Control In e.Item.Cells(c).Controls
                If k.ID Is Nothing AndAlso Not TypeOf k Is LiteralControl Then k.ID = "c" & c
            Next
        Next
        MyBase.OnItemCreated(e)
    End Sub

    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        Dim p As Pair = TryCast(savedState, Pair)
        If p Is Nothing Then
            MyBase.LoadViewState(savedState)
            Return
        End If
        MyBase.LoadViewState(p.First)
        If p.Second IsNot Nothing Then CType(ControlStyle, IStateManager).LoadViewState(p.Second)
    End Sub
End Class
