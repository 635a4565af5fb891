''' <summary>
''' Shows errors and hands scripts to the browser for the pages.
''' </summary>
Public Class errWindow
    ''' <summary>
    ''' Shows an error with its number: as an alert when alert is True, else as text in the page.
    ''' </summary>
    Public Shared Sub errDebug(ByVal page As Page, ByVal errNum As Integer, ByVal msg As String, Optional ByVal alert As Boolean = False)
        Dim sMsg As String = msg & " (" & errNum & ")"
        If alert Then
            innerScript(page, "alert('" & HttpUtility.JavaScriptStringEncode(sMsg) & "');", , "errDebug", True, 0)
        Else
            page.Response.Write("<div class='error'>" & HttpUtility.HtmlEncode(sMsg) & "</div>")
        End If
    End Sub

    ''' <summary>
    ''' Registers a script under key: pos 0 runs it after the form is built, pos 1 puts it at the
    ''' form's start. A second script under a used key is dropped unless bAppend is True.
    ''' </summary>
    Public Shared Sub innerScript(ByVal page As Page, ByVal script As String, Optional ByVal lang As String = "JavaScript", Optional ByVal key As String = "", Optional ByVal bAppend As Boolean = False, Optional ByVal pos As Integer = 0)
        Dim cs As ClientScriptManager = page.ClientScript
        If key = "" Then key = "innerScript"
        If bAppend Then
            Dim n As Integer = 0
            Do While cs.IsStartupScriptRegistered(page.GetType, key & n) OrElse cs.IsClientScriptBlockRegistered(page.GetType, key & n)
                n += 1
            Loop
            key &= n
        End If
        Dim sTag As String = "<script type='text/" & lang.ToLower & "' language='" & lang & "'>" & script & "</script>"
        If pos = 1 Then
            cs.RegisterClientScriptBlock(page.GetType, key, sTag)
        Else
            cs.RegisterStartupScript(page.GetType, key, sTag)
        End If
    End Sub
End Class
