' Prepares the export dialog for a report. On first load it checks the session connection, reads
' the exprotExlToLocal setting and asks ESxlTables whether the user may view the report, ending
' the response if export is refused. The report id comes from the session's repref value unless
' the t parameter overrides it. The s, f and kk parameters fill public fields, and a path saved in
' the ESWeb1 cookie fills the path box. DataBind runs last, so binding expressions see every field
' set above.
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient

Public Class Export
    Inherits ESBasePage
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm

    Protected WithEvents txtPath As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents chkName As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkDate As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkFiller As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkNo As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkProtect As System.Web.UI.WebControls.CheckBox
    Protected WithEvents hidRtId As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents tdOk As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents message As System.Web.UI.HtmlControls.HtmlTableCell

    Public mRcIds As String
    Public mRtId As String
    Public mFormFlag As String
    Public mKK As String
    Private mbCanExport As Boolean = False

    Private Declare Function GetWindowThreadProcessId Lib "user32" (ByVal hWnd As Integer, ByRef lpdwProcessId As IntPtr) As IntPtr

    Protected Sub Page_Init1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        chkName.Text = mRm.GetString("S00353")
        chkDate.Text = mRm.GetString("S00354")
        chkFiller.Text = mRm.GetString("S00355")
        chkNo.Text = mRm.GetString("S00356")
        chkProtect.Text = mRm.GetString("S00357")
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not IsPostBack Then

            If Session("conn") Is Nothing Then
                errWindow.errDebug(Me, 3859, mRm.GetString("S00272"), True)
                Exit Sub
            End If
            ' The setting must exist and be numeric. CDbl then CBool turns 0 into False and any
            ' other number into True, e.g. "1" gives True. Otherwise mbCanExport stays False and
            ' the page refuses export.
            If Not (System.Configuration.ConfigurationManager.AppSettings("exprotExlToLocal") Is Nothing) Then
                If (IsNumeric(System.Configuration.ConfigurationManager.AppSettings("exprotExlToLocal"))) Then
                    mbCanExport = CBool(CDbl(System.Configuration.ConfigurationManager.AppSettings("exprotExlToLocal")))
                End If
            End If
            mRtId = Session("repref")
            If Not (Request.QueryString("t") Is Nothing) Then
                mRtId = Request.QueryString("t")
            End If
            Dim tbl As New ESCore.ESxlTables
            Call tbl.connect(thisConn.m_state, "")
            Dim canView As Boolean
            Dim bCanExport As Boolean

            ' canView and bCanExport are filled by reference, but only canView is tested below,
            ' together with the setting.
            Call tbl.canExportRep(thisConn.m_state.userId, mRtId, canView, bCanExport, False)
            ' Either condition writes the refusal text, and Response.End stops the request, so
            ' nothing after this runs.
            If Not mbCanExport Or Not canView Then
                Response.Write(mRm.GetString("S00360"))
                Response.End()
            End If
            If Not (Request.QueryString("s") Is Nothing) Then
                mRcIds = Request.QueryString("s")
            End If
            If Not (Request.QueryString("f") Is Nothing) Then
                mFormFlag = Request.QueryString("f")
            End If
            If Not (Request.QueryString("kk") Is Nothing) Then
                mKK = Request.QueryString("kk")
            End If
            hidRtId.Value = mRtId
            ' AndAlso keeps the userPath key from being read when the cookie is missing.
            If Not (Request.Cookies("ESWeb1") Is Nothing) AndAlso Request.Cookies("ESWeb1")("userPath") <> Nothing AndAlso Request.Cookies("ESWeb1")("userPath") <> "" Then
                txtPath.Value = Server.UrlDecode(Request.Cookies("ESWeb1")("userPath"))
            End If
            Me.DataBind()
        End If
    End Sub

End Class
