Imports ESCommon

Public Class main_Framemain
    Inherits ESBasePage
    Public sUrl As String


    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not IsPostBack Then
            Dim sOp As String = ""
            If Not Request.QueryString("op") Is Nothing Then
                sOp = CStr(Request.QueryString("op")).Trim.ToLower
            End If

            ' op is trimmed and lower-cased first, so "DoWi " also matches. A missing or unknown
            ' op leaves sUrl unset.
            If sOp = "newcase" Then
                sUrl = "?repref=" & Request.QueryString("repref") & _
                    "&aepUrl=preMain.aspx&flag=B&isReadOnly=0"
            ElseIf sOp = "dowi" Then
                sUrl = "?repref=" & Request.QueryString("repref") & _
                    "&rcId=" & Request.QueryString("rcId") & _
                    "&wiId=" & Request.QueryString("wiId") & _
                    "&aepUrl=preMain.aspx&isReadOnly=0&flag=B"
            ElseIf sOp = "readwi" Then
                ' readwi differs from dowi only in isReadOnly=1. Both need rcId and wiId.
                sUrl = "?repref=" & Request.QueryString("repref") & _
                    "&rcId=" & Request.QueryString("rcId") & _
                    "&wiId=" & Request.QueryString("wiId") & _
                    "&flag=B&aepUrl=preMain.aspx&isReadOnly=1"
            ElseIf sOp = "readcase" Then
                sUrl = "?repref=" & Request.QueryString("repref") & _
                    "&rcId=" & Request.QueryString("rcId") & _
                    "&flag=B&aepUrl=preMain.aspx&isReadOnly=1"
            End If

            Dim state As String
            ' OuterLoginState is written only when a connection exists and the page is entered with an op (from outside);
            ' the frameset's own main frame (no op) leaves it, so a save there goes back to its list. Otherwise any earlier
            ' value stays.
            If Not Session("conn") Is Nothing AndAlso sOp <> "" Then
                state = "1"
                Session("OuterLoginState") = state
            End If
            ' Bind after sUrl is set so the markup picks up the built address.
            Page.DataBind()
        End If
    End Sub

End Class
