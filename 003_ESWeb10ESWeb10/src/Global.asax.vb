''' <summary>
''' Application start-up: the values that the pages read from Application.
''' </summary>
Public Class Global_asax
    Inherits HttpApplication

    Protected Sub Application_Start(ByVal sender As Object, ByVal e As EventArgs)
        Application("RM") = Global.ESWeb10.Resources.res.ResourceManager
        Application("pageSize") = CInt(GetSettings("pageSize", 20))
        Application("thBgColor") = GetSettings("thBgColor", "#D6E3F7")
    End Sub

    ''' <summary>The grid style that the list pages read from the session: the application's page size and colours.</summary>
    Protected Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)
        Dim style As New inc.styleInfo
        style.pageSize = Application("pageSize")
        style.thBgColor = Application("thBgColor")
        style.thselBgColor = GetSettings("thselBgColor", "#FFE6A0")
        style.thoverColor = GetSettings("thoverColor", "#EEF3FB")
        style.thoutColor = GetSettings("thoutColor", "#FFFFFF")
        ' The grids write these into each cell's style: a size of 0 hid the rows' text.
        style.HbgFontSize = GetSettings("HbgFontSize", "12")
        style.HbgFontColor = GetSettings("HbgFontColor", "#000000")
        Session("GridStyleStructure") = style
    End Sub
End Class
