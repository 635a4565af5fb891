''' <summary>
''' The texts of this assembly, kept in ResourceControl.resx under the keys R45500-R45526 and looked
''' up for the current UI culture.
''' </summary>
Friend Module ResourceControl

    Private ReadOnly rm As New Resources.ResourceManager("ESFpCore.ResourceControl", GetType(ResourceControl).Assembly)

    ''' <summary>The text stored under key, or defaultText when there is none.</summary>
    Public Function loadResString(ByVal key As String, ByVal defaultText As String) As String
        Dim s As String = rm.GetString(key)
        If String.IsNullOrEmpty(s) Then Return defaultText
        Return s
    End Function

    ''' <summary>
    ''' Gives a control whose Tag holds a key the text stored under that key, and with recursive
    ''' the controls inside it as well.
    ''' </summary>
    Public Sub LoadResStrings(ByVal ctl As Control, ByVal recursive As Boolean)
        If TypeOf ctl.Tag Is String Then ctl.Text = loadResString(ctl.Tag, ctl.Text)
        If Not recursive Then Return
        For Each child As Control In ctl.Controls
            LoadResStrings(child, True)
        Next
    End Sub
End Module
