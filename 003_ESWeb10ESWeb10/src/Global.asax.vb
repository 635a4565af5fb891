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

    ''' <summary>The grid style of the session's lists (Session("GridStyleStructure")): the page size and header colour set above.</summary>
    Protected Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)
        Dim st As New inc.styleInfo
        st.pageSize = Application("pageSize")
        st.thBgColor = Application("thBgColor")
        st.thbgFontColor = "Black"
        st.thbgFontSize = 12
        st.HbgColor = "White"
        st.HbgFontColor = "Black"
        st.HbgFontSize = 12
        st.thselBgColor = "#FFFFCC"
        st.thoverColor = "#EEF3FB"
        st.thoutColor = "White"
        st.setHWeight = 1
        Session("GridStyleStructure") = st
    End Sub
End Class
