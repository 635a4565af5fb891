''' <summary>
''' Loads a company's contact, bank, tax and accounting-period settings from an ESSa10.ESHome object
''' into the page's inputs and writes them back when the user saves. Page_Load stops early and hides
''' the save button when there is no connection in the session; on the first request it fills the
''' day and hour lists and then copies the stored values in through ShowInfo. btnOk_Click runs
''' Valid, copies every input onto a new ESHome bound to thisConn.m_state, and calls Save. ShowInfo
''' and btnOk_Click share one mapping between list positions and stored day and hour values, so the
''' list contents in InitData must stay in step with both.
''' </summary>
Public Class GlobalInfo
    Inherits ESBasePage

    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents t As Global.System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents tdTab1 As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tdTab2 As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tab1 As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents txtName As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtAddress As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtCode As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtPhone As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtFax As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtEmail As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtWeb As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents tab2 As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents txtBank As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtBankAccount As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtTax As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents selDay As Global.System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents selTime As Global.System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents txtJPerson As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents btnOk As Global.System.Web.UI.WebControls.Button

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '在此处放置用于初始化页的用户代码
        If Session("conn") Is Nothing Then
            ' The missing-session message comes from the mRm resource text and goes through
            ' errWindow like the other errors on this page.
            errWindow.errDebug(Me, "3859", mRm.GetString("S00272"), True)
            Me.DataBind()
            ' Without a session there is no connection, so the save button is hidden to keep
            ' the page from saving.
            btnOk.Visible = False
            Return
        End If
        '初始
        If IsPostBack = False Then
            If mRm IsNot Nothing Then
                Page.DataBind()
            End If
            ' InitData must run before ShowInfo because SelectedIndex can only point at items
            ' that already exist.
            Call InitData()
            ShowInfo()
        End If
    End Sub
    Private Sub InitData()
        ' Only the first tab shows on first load; the bank and tax tab starts hidden.
        tab2.Style.Add("display", "none")
        ' Day "n" sits at index n - 1, for example "5" at index 4, which ShowInfo and btnOk_Click
        ' both rely on; no day past 30 is offered.
        For i As Integer = 1 To 30
            selDay.Items.Add(CStr(i))
        Next
        ' Here each index equals its hour, so index 0 is "0" and index 23 is "23".
        For i As Integer = 0 To 23
            selTime.Items.Add(CStr(i))
        Next
        selDay.SelectedIndex = 0
        selTime.SelectedIndex = 0
    End Sub
    ''''' <summary>
    ''''' 从常量表值设置
    ''''' </summary>
    Private Sub ShowInfo()
        ' A new ESHome is bound to the session's connection state, and its properties are read
        ' straight into the inputs.
        Dim conn As New ESSa10.ESHome
        conn.conn(thisConn.m_state)
        With conn
            .conn(thisConn.m_state)
            '
            txtName.Value = .CompanyName
            txtAddress.Value = .Address
            txtCode.Value = .Zip
            txtPhone.Value = .Tel
            txtFax.Value = .Fax
            txtEmail.Value = .Email
            txtWeb.Value = .WebUrl
            '
            txtBank.Value = .BankName
            txtBankAccount.Value = .BankAccount
            txtTax.Value = .TaxNo
            txtJPerson.Value = .jPerson
            '
            selDay.SelectedIndex = IIf(.acctDay = 0, 0, .acctDay - 1)
            ' The hour list holds "0" to "23", so the stored hour is used directly as the
            ' index.
            selTime.SelectedIndex = .acctTime
            '
        End With
    End Sub
    ''' <summary>
    ''' Every field is written on each save, including ones the user left unchanged.
    ''' </summary>
    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.Click
        If Valid() = False Then Return
        Dim conn As New ESSa10.ESHome
        With conn
            .conn(thisConn.m_state)
            '
            .CompanyName = txtName.Value
            .Address = txtAddress.Value
            .Zip = txtCode.Value
            .Tel = txtPhone.Value
            .Fax = txtFax.Value
            .Email = txtEmail.Value
            .WebUrl = txtWeb.Value
            ' 
            .BankName = txtBank.Value
            .BankAccount = txtBankAccount.Value
            .TaxNo = txtTax.Value
            .jPerson = txtJPerson.Value
            '期赋值
            .acctDay = selDay.SelectedIndex + 1
            .acctTime = selTime.SelectedIndex
            '
            If .Save = False Then
                ' On failure ESHome's own error number and description are shown and the method
                ' returns before the confirmation.
                errWindow.errDebug(Me, .errNumber, .errDescription, True)
                Return
            End If
            ' The confirmation only appears after Save succeeds; a failed save has already
            ' returned.
            Response.Write("<script type='text/javascript' language='javascript'>alert('" + mRm.GetString("S00146") + "');</script>")
        End With
    End Sub
    ''' <summary>
    ''' Only the bank account is checked here; every other input goes to ESHome as typed.
    ''' </summary>
    Private Function Valid() As Boolean
        ' An empty account passes; any other value must be numeric.
        If txtBankAccount.Value <> "" And IsNumeric(txtBankAccount.Value) = False Then
            errWindow.errDebug(Me, "651", mRm.GetString("S00651"), True)
            Return False
        End If
        '
        Valid = True
    End Function
End Class
