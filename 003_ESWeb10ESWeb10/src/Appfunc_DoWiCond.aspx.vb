' Lets the user pick either no condition or a start/end date range, kept in Session("DoWiCond") as
' "all" or as "start,end". On first load setTCond reads that value back to set the radio buttons,
' to enable or disable the date boxes and calendar images, and to fill the boxes. Clicking query
' writes the choice to the session and redirects to haveDone.aspx.
Imports System.Web.UI.WebControls

Public Class Appfunc_DoWiCond
    Inherits ESBasePage
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents btnQry As System.Web.UI.WebControls.Button
    Protected WithEvents Table1 As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents rboAll As System.Web.UI.WebControls.RadioButton
    Protected WithEvents rboCond As System.Web.UI.WebControls.RadioButton
    Protected WithEvents txtStartDate As System.Web.UI.WebControls.TextBox
    Protected WithEvents imgStart As System.Web.UI.WebControls.Image
    Protected WithEvents txtEndDate As System.Web.UI.WebControls.TextBox
    Protected WithEvents imgEnd As System.Web.UI.WebControls.Image
    Public msBrowserLang As String = ""

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not IsPostBack Then
            '生成页面控件
            Call setTCond()
            Me.DataBind()
        End If
    End Sub

    '生成页面控件
    Private Sub setTCond()
        Dim sCond(2) As String
        ' An empty value is treated like "all", so the unrestricted mode is the default before any
        ' query has been saved.
        If Session("DoWiCond") = "all" Or Session("DoWiCond") = "" Then
            rboAll.Checked = True
            txtStartDate.Enabled = False
            txtEndDate.Enabled = False
            ' Image controls have no Enabled state tied to the text boxes, so a disabled attribute
            ' is added to match them.
            imgStart.Attributes.Add("disabled", "disabled")
            imgEnd.Attributes.Add("disabled", "disabled")

        Else
            rboCond.Checked = True
            txtStartDate.Enabled = True
            txtEndDate.Enabled = True
            imgStart.Attributes.Remove("disabled")
            imgEnd.Attributes.Remove("disabled")

            ' Expects the "start,end" form written by btnQry_Click, e.g. "A,B" gives sCond(0)="A"
            ' and sCond(1)="B".
            sCond = Session("DoWiCond").ToString.Split(",")
            txtStartDate.Text = sCond(0)
            txtEndDate.Text = sCond(1)
        End If
    End Sub

    Protected Sub btnQry_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQry.Click
        If rboAll.Checked = True Then
            Session("DoWiCond") = "all"
        Else
            ' Trimmed dates are joined with a comma for setTCond to split later; two empty boxes
            ' store ",".
            Session("DoWiCond") = txtStartDate.Text.Trim & "," & txtEndDate.Text.Trim
        End If
        ''重新显示主控面板
        Response.Redirect("../Appfunc/haveDone.aspx?ifHasCond=1")
    End Sub

End Class
