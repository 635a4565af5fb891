Imports System.Web.UI.WebControls

''' <summary>
''' The DataGrid of the pages' markup. Mono's DataGrid.LoadViewState reads the grid's own style state (slot 9 of
''' what SaveViewState gave) a second time as a list of columns, so a grid whose width or spacing the code set
''' fails on postback. This grid keeps that style state apart and gives it back after the rest. Mono's DataGrid
''' also empties itself when bound with no data source (as Page.DataBind does on postback) but keeps its Items:
''' this grid keeps the rows it shows then. Mono also numbers the cells' buttons in the order their ids are first
''' asked for, which differs between a page and its postback, so a row's command would reach another column's
''' button: here each cell's control is named after its column. Mono's grid makes its link buttons of its own
''' type (DataGridColumn+ForeColorLinkButton), the pages test for .NET's name: here they are DataGridLinkButtons.
''' </summary>
Public Class DataGridEx
    Inherits DataGrid

    Public Overrides Sub DataBind()
        If DataSource Is Nothing AndAlso String.IsNullOrEmpty(DataSourceID) AndAlso Items.Count > 0 Then Return
        ' Mono's HyperLinkColumn gives a row made as the selected one no link (the first row's 流程 after a postback): the
        ' rows are made unselected, and the selection is set again after.
        Dim selected As Integer = SelectedIndex
        SelectedIndex = -1
        MyBase.DataBind()
        SelectedIndex = selected
    End Sub

    Protected Overrides Function SaveViewState() As Object
        Dim s As Object() = TryCast(MyBase.SaveViewState(), Object())
        If s Is Nothing OrElse s.Length < 10 OrElse s(9) Is Nothing Then Return s
        Dim style As Object = s(9)
        s(9) = Nothing
        Return New Pair(s, style)
    End Function

    Protected Overrides Sub OnItemCreated(ByVal e As DataGridItemEventArgs)
        For c As Integer = 0 To e.Item.Cells.Count - 1
            For i As Integer = 0 To e.Item.Cells(c).Controls.Count - 1
                Dim b As LinkButton = TryCast(e.Item.Cells(c).Controls(i), LinkButton)
                If b Is Nothing OrElse b.GetType().Name <> "ForeColorLinkButton" Then Continue For
                e.Item.Cells(c).Controls.RemoveAt(i)
                e.Item.Cells(c).Controls.AddAt(i, New DataGridLinkButton With {.Text = b.Text, .CommandName = b.CommandName,
                    .CommandArgument = b.CommandArgument, .CausesValidation = b.CausesValidation, .ValidationGroup = b.ValidationGroup})
            Next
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
        Else
            MyBase.LoadViewState(p.First)
            CType(ControlStyle, IStateManager).LoadViewState(p.Second)
        End If
    End Sub
End Class

''' <summary>A link button of a grid's cell (a button column's or a sort heading's), in its cell's fore colour.</summary>
Public Class DataGridLinkButton
    Inherits LinkButton

    ''' <summary>The id that the page's code gives the link (its attribute "id", e.g. delete-3), else its own.</summary>
    Public Overrides ReadOnly Property ClientID As String
        Get
            Return If(Attributes("id"), MyBase.ClientID)
        End Get
    End Property

    Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
        Dim p As WebControl = TryCast(Parent, WebControl)
        While ForeColor.IsEmpty AndAlso p IsNot Nothing
            ForeColor = p.ForeColor
            If TypeOf p Is Table Then Exit While
            p = TryCast(p.Parent, WebControl)
        End While
        MyBase.Render(writer)
    End Sub
End Class
