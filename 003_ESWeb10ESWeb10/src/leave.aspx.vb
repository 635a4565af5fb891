Imports Microsoft.VisualBasic.FileSystem
Imports ESWeb10.ESWeb10.inc

Public Class leave
    Inherits ESBasePage

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Errors are skipped so the response is still flushed and ended below.
        On Error Resume Next
        If IsPostBack Then

            Exit Sub
        End If
        Dim useby As String
        ' The useBy form value picks the action; unknown values only end the response.
        useby = Request.Form("useBy")
        Select Case useby.ToLower()
            Case "leavemain"
                'CheckIn里有Response,保证可以关闭页面
                EsWebCore.checkInAtLeave(Me, Request.QueryString("k"), True, False)
            Case "leavesavebyxl"
                '保存是查是否改动过
                EsWebCore.checkInAtLeave(Me, Request.QueryString("k"), True, False)
            ' The session connection counts the pages using it: a count above one is decremented
            ' and stored back, and only the last user logs out and abandons the session.
            Case "checkout", "checkout_notlog"
                If thisConn.m_state.sesId IsNot Nothing Then
                    If thisConn.connCount > 1 Then
                        thisConn.connCount = thisConn.connCount - 1
                        Session("conn") = thisConn
                    Else
                        logout(Me)
                        Session.Abandon()
                    End If
                End If
            Case Else
        End Select
        Response.Flush()
        Response.End()
        Response.Close()

    End Sub

End Class
