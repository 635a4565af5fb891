''' <summary>
''' The grid style that the list pages read from Session("GridStyleStructure"): the page size and colours
''' of the settings (web.config appSettings pageSize, thBgColor, thselBgColor, thoverColor, thoutColor).
''' </summary>
Partial Public Class Global_asax
    Protected Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)
        Dim s As New inc.styleInfo
        s.pageSize = CInt(GetSettings("pageSize", 20))
        s.thBgColor = GetSettings("thBgColor", "#D6E3F7")
        s.thselBgColor = GetSettings("thselBgColor", "#FFE6A0")
        s.thoverColor = GetSettings("thoverColor", "#EEF3FB")
        s.thoutColor = GetSettings("thoutColor", "#FFFFFF")
        Session("GridStyleStructure") = s
    End Sub
End Class
