''' <summary>
''' Builds a two-list role picker. On the first request it reads the chosen role ids and an optional
''' list of role ids from the query string. It then fills lstSelRoles with the chosen roles and
''' lstRoles with all the others. GetCanSel must run before GetRoles, because it narrows the
''' ViewState list to built-in roles, and GetRoles leaves those roles out of both lists.
''' </summary>
Public Class ShowSelectRoles
    Inherits ESBasePage

    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents lstRoles As Global.System.Web.UI.WebControls.ListBox
    Protected WithEvents btnRight As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnLeft As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnAllRight As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnAllLeft As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents lstSelRoles As Global.System.Web.UI.WebControls.ListBox

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not (mRm Is Nothing) Then Me.Page.DataBind()

        Dim sRoleIds, sRoleNames As String
        ' Without a stored connection the page reports error 3859 and stops before any role is
        ' loaded.
        If Session("conn") Is Nothing Then
            errWindow.errDebug(Me, 3859, mRm.GetString("S00272"), True)
            Me.Page.DataBind()
            Exit Sub
        End If

        If Not Page.IsPostBack Then
            If Not Request.QueryString("Ids") Is Nothing Then
                sRoleIds = Request.QueryString("Ids").ToString
            Else
                sRoleIds = ""
            End If
            If Not Request.QueryString("Nms") Is Nothing Then
                sRoleNames = Server.UrlDecode(Request.QueryString("Nms").ToString)
            Else
                sRoleNames = ""
            End If
            If Not Request.QueryString("rolesCanSel") Is Nothing Then
                ViewState("rolesCanSel") = Request.QueryString("rolesCanSel")
            Else
                ViewState("rolesCanSel") = ""
            End If
            GetCanSel()
            Call GetRoles(sRoleIds, sRoleNames)
        End If
    End Sub
    Private Sub GetCanSel()
        ' An empty list means no role is held back, so no role is looked up.
        If ViewState("rolesCanSel") = "" Then Exit Sub

        ' Each id is loaded on its own and only built-in roles are kept. For example, "3,7,9"
        ' where 3 and 9 are built-in becomes "3,9".
        Dim Arr As String() = Split(ViewState("rolesCanSel"), ",")
        Dim i As Integer
        Dim tmps As String
        For i = 0 To UBound(Arr)
            Dim role As New ESSa10.ESRole
            role.conn(thisConn.m_state)
            role.GetOne(1, Arr(i), False)
            If role.BuiltIn = True Then
                tmps = IIf(tmps = "", Arr(i), tmps & "," & Arr(i))
            End If
            role = Nothing
        Next
        ' If no id is built-in, tmps was never assigned and the ViewState entry ends up Nothing.
        ViewState("rolesCanSel") = tmps
    End Sub
    ''' <summary>
    ''' Sorts every role into one of two lists by its id, using 1-based indexes into the collection;
    ''' roles named in the filtered rolesCanSel appear in neither list.
    ''' </summary>
    Private Sub GetRoles(ByVal sRoleIds As String, ByVal sRoleNames As String)
        Dim lItemNo As Integer
        Dim Roles As New ESSa10.ESRoles

        Try
            With Roles
                .conn(thisConn.m_state)
                If Not .GetAll(False) Then
                    errWindow.errDebug(Me, .errNumber, .errDescription, True)
                    Roles = Nothing
                    Me.Page.DataBind()
                    Exit Sub
                End If
                ' With no roles both lists stay empty and no first item gets selected.
                If .Count() = 0 Then Exit Sub
                For lItemNo = 1 To .Count()
                    ' The id list is wrapped in commas so only whole ids match. For id 1 and
                    ' sRoleIds "11,12", the search for ",1," in ",11,12," returns 0, so role 1
                    ' counts as not chosen.
                    If (sRoleIds = "") Or ((sRoleIds <> "") And InStr("," & sRoleIds & ",", "," & CType(.Item(lItemNo), ESSa10.ESRole).Id & ",") = 0) Then
                        If (ViewState("rolesCanSel") = "") Or (ViewState("rolesCanSel") <> "" And InStr("," & ViewState("rolesCanSel") & ",", "," & CType(.Item(lItemNo), ESSa10.ESRole).Id & ",") = 0) Then
                            lstRoles.Items.Add(CType(.Item(lItemNo), ESSa10.ESRole).Name)
                            lstRoles.Items(lstRoles.Items.Count - 1).Text = CType(.Item(lItemNo), ESSa10.ESRole).Name
                            lstRoles.Items(lstRoles.Items.Count - 1).Value = CType(.Item(lItemNo), ESSa10.ESRole).Id
                        End If
                    Else
                        ' The same rolesCanSel exclusion as above, applied to the chosen roles.
                        If (ViewState("rolesCanSel") = "") Or (ViewState("rolesCanSel") <> "" And InStr("," & ViewState("rolesCanSel") & ",", "," & CType(.Item(lItemNo), ESSa10.ESRole).Id & ",") = 0) Then
                            lstSelRoles.Items.Add(CType(.Item(lItemNo), ESSa10.ESRole).Name)
                            lstSelRoles.Items(lstSelRoles.Items.Count - 1).Text = CType(.Item(lItemNo), ESSa10.ESRole).Name
                            lstSelRoles.Items(lstSelRoles.Items.Count - 1).Value = CType(.Item(lItemNo), ESSa10.ESRole).Id
                        End If
                    End If
                Next
                ' Preselects the first candidate role.
                lstRoles.SelectedIndex = 0
            End With
        Catch ex As Exception
            ' Rethrows with the full text of the original exception, stack trace included, as the
            ' new message.
            Throw New Exception(ex.ToString)
        Finally
            Roles = Nothing
        End Try
    End Sub

End Class
