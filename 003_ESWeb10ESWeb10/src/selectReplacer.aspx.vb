Option Strict Off
Option Explicit On
Imports System.Web.UI

''' <summary>
''' Lets a user who chose to work by replacer pick the user to act for.
''' </summary>
Public Class selectReplacer
    Inherits ESWeb10.ESBasePage

#Region "Web Form Designer Generated Code "

    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents cboReplacer As System.Web.UI.WebControls.DropDownList

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '在此处放置初始化页的用户代码
        If IsNothing(Session("conn")) Then
            ' Without a session connection the page sends the browser back to the index page.
            Response.Redirect("../index.aspx")
        End If

        If IsPostBack = False Then
            Me.Page.DataBind()

            Dim bAgent As Boolean
            Dim bSetcsv As Boolean = False
            Dim lAgentuser As Long
            Dim sAgentUsers As String
            Dim sUsername As String

            ' The string is a comma-separated list of "id|name|flag" records. For example,
            ' "12|A|0,15|B|1" adds only A with value 12, because a flag of "1" excludes the
            ' record.
            sAgentUsers = ESVbPub.GetAgentUsers(thisConn)
            If sAgentUsers.Length > 0 Then
                Dim aryUsers As Object
                aryUsers = sAgentUsers.Split(",")
                For i As Integer = 0 To UBound(aryUsers)
                    lAgentuser = CLng(Split(aryUsers(i), "|")(0))
                    sUsername = Split(aryUsers(i), "|")(1)
                    bAgent = IIf(Split(aryUsers(i), "|")(2) = "1", True, False)
                    If Not bAgent Then
                        Me.cboReplacer.Items.Add(New WebControls.ListItem(sUsername, CStr(lAgentuser)))
                    End If
                Next
                bSetcsv = True
            End If
            ' An empty agent list skips the choice and goes straight to the frameset.
            If Not bSetcsv Then Response.Redirect("Frameset.aspx")

        End If
    End Sub

End Class
