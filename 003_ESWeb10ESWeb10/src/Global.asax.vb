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
        style.thbgFontColor = "Black"
        style.thbgFontSize = 12
        style.HbgColor = "White"
        style.HbgFontColor = "Black"
        style.HbgFontSize = 12
        style.thselBgColor = GetSettings("thselBgColor", "#FFFFCC")
        style.thoverColor = GetSettings("thoverColor", "#EEF3FB")
        style.thoutColor = GetSettings("thoutColor", "White")
        style.setHWeight = 1
        Session("GridStyleStructure") = style
    End Sub
End Class
