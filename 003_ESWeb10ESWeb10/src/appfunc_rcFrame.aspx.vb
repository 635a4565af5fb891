''' <summary>
''' Stores the report reference and flag from the query string in Session on first load, falling
''' back to an empty reference and the flag "TR". It then has publicCls save group filter values
''' from the request; Appfunc_rcHead reads repref and flag back from Session.
''' </summary>
Public Class Appfunc_rcFrame
    Inherits ESBasePage

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '在此处放置用户代码以初始化页面
        If Not mRm Is Nothing Then
            Me.Page.DataBind()
        End If

        If Not IsPostBack() Then
            If Not Request.QueryString("repref") Is Nothing Then
                Session("repref") = Request.QueryString("repref")
            Else
                Session("repref") = ""
            End If
            If Not Request.QueryString("flag") Is Nothing Then
                Session("flag") = Request.QueryString("flag")
            Else
                Session("flag") = "TR"
            End If
            publicCls.SaveGrpFilterToSession(Me, Request)
        End If

    End Sub

End Class
