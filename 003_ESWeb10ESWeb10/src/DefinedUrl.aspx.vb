' Admin page that creates or edits one outer link record: its name, URL, description, class, show
' and open flags, one optional parameter and a role/department access list. Page_Load stops
' requests without a connection session, from non-admins or from replacer sessions. On the first
' request it reads sType ("AddRs" or "EditRs"), and for an edit it loads the record given by
' sUrlID into the controls. Access lists move between server and browser through hidden fields:
' ShowAcl hands them to the client function ShowLinkAcl, and SetSave and clearData read hidRoles
' and hidDepts back. SetSave adds a record when hidLinkid is empty and updates that id otherwise.
Imports ESWCom10
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class DefinedUrl
    Inherits ESBasePage

    Private mhBookDatas As Hashtable
    ''' <summary>
    ''' Paras of the loaded record, set only on an edit's first load; when it stays empty, Page_Load
    ''' skips the grid prefill.
    ''' </summary>
    Private mPara As String

    ''' <summary>
    ''' Positions of the three parameter grid columns; only paraVal (index 2) is used, to place the
    ''' default marker text in the third cell.
    ''' </summary>
    Enum colHeaderText
        colChecked
        paraName
        paraVal
    End Enum

#Region " Web Form Designer Generated Code "
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' DataBind runs before leaving so that the page's binding expressions still render beside
        ' the error.
        If Session("conn") Is Nothing Then
            errWindow.errDebug(Me, CStr(3859), mRm.GetString("S00272"), True)
            Page.DataBind()
            Exit Sub
        End If

        If Not (mRm Is Nothing) Then
            Page.DataBind()
        End If

        '非管理员,不可用
        If Session("conn") Is Nothing OrElse Not thisConn.m_login.isAdmin Then
            Response.End()
        End If

        ' A session flagged workByReplacer also gets an empty response.
        If Session("conn") Is Nothing OrElse Session("conn").workByReplacer Then
            Response.End()
        End If

        ' Controls are filled only on the first request; on postback their values come back from
        ' view state.
        If Not Page.IsPostBack Then

            btnSave.Attributes.Add("onclick", "if (!checkUrlData()) return false;")
            ' Both combos get the same two resource strings; SetSave stores 1 for S00491 and 0 for
            ' S00492.
            cboIsView.Items.Add(mRm.GetString("S00491"))
            cboIsView.Items.Add(mRm.GetString("S00492"))
            cboIsOpen.Items.Add(mRm.GetString("S00491"))
            cboIsOpen.Items.Add(mRm.GetString("S00492"))

            'sType 进入页面的类型: 新建 AddRs, 修改 EditRs
            If Not Request.QueryString.Item("sType").Trim = "" Then

                hidsType.Value = Request.QueryString.Item("sType").Trim

                ' A new record starts with blank hidden state; the empty hidLinkid later makes
                ' SetSave call Add rather than Update.
                If hidsType.Value = "AddRs" Then

                    hidLinkid.Value = ""
                    hidDridCurPage.Value = ""
                    hidDridSortExp.Value = ""
                    hidRoleIds.Value = ""
                    hidRoleNames.Value = ""
                    hidTmpClassId.Value = ""

                    ShowAcl()

                ElseIf hidsType.Value = "EditRs" Then

                    ' An edit without sUrlID is rejected with the same error as an unknown sType.
                    If Not Request.QueryString.Item("sUrlID").Trim = "" Then
                        hidLinkid.Value = Request.QueryString.Item("sUrlID").Trim
                    Else
                        errWindow.errDebug(Me, CStr(3859), mRm.GetString("S00062"), True)
                        Page.DataBind()
                        Exit Sub
                    End If

                    ' The list's page and sort expression are URL-decoded and kept in hidden
                    ' fields across postbacks.
                    If Not Request.QueryString.Item("sSendDgridCurPage").Trim = "" Then
                        hidDridCurPage.Value = Server.UrlDecode(Request.QueryString.Item("sSendDgridCurPage").Trim)
                    Else
                        hidDridCurPage.Value = ""
                    End If

                    If Not Request.QueryString.Item("sSendDgridSortExp").Trim = "" Then
                        hidDridSortExp.Value = Server.UrlDecode(Request.QueryString.Item("sSendDgridSortExp").Trim)
                    Else
                        hidDridSortExp.Value = ""
                    End If

                    Dim eolk As ESWCom10.ESOuterLink = New ESWCom10.ESOuterLink
                    eolk.conn(thisConn.m_state)
                    ' CInt throws if sUrlID is not numeric; if GetOne fails, the component's own
                    ' error number and text are shown.
                    If Not eolk.GetOne(1, CInt(hidLinkid.Value)) Then
                        errWindow.errDebug(Me, CStr(eolk.errNumber), eolk.errDescription, True)
                        eolk = Nothing
                        Page.DataBind()
                        Exit Sub
                    End If

                    txtRtClass.Text = eolk.ClassName.Trim
                    hidRtClass.Value = eolk.ClassFullName.Trim
                    ' The class id is kept so that SetSave writes it back unchanged unless the
                    ' client alters the field.
                    hidTmpClassId.Value = eolk.ClassId

                    txtUrlName.Text = eolk.Name.Trim
                    txtUrlPath.Text = eolk.Url.Trim
                    txtUrlDes.Text = eolk.Desc.Trim

                    ' Zero gives S00492 and a nonzero or true flag gives S00491 (e.g. 1 → -1,
                    ' which is not False), matching the 1/0 that SetSave stores.
                    cboIsView.SelectedValue = IIf(-eolk.ifShow = False, mRm.GetString("S00492"), mRm.GetString("S00491"))
                    cboIsOpen.SelectedValue = IIf(-eolk.ifOpen = False, mRm.GetString("S00492"), mRm.GetString("S00491"))

                    mPara = eolk.Paras

                    ' The loaded access list fills hidRoleIds/hidRoleNames and is drawn by the
                    ' client script.
                    ShowAcl(eolk.Acl)

                    eolk = Nothing

                Else
                    errWindow.errDebug(Me, CStr(3859), mRm.GetString("S00062"), True)
                    Page.DataBind()
                    Exit Sub

                End If

            End If

        End If

        Page.DataBind()

        ' showGrd runs on every request, postbacks included, so the cells hold their checkbox and
        ' textbox before btnSave_Click reads them.
        showGrd()

        ' Only the first segment is shown: Paras "abc|1" checks the box and puts "abc" in the
        ' textbox. This must follow showGrd, which creates those controls.
        If mPara <> "" Then
            Dim paras() As String = Split(mPara, "|")
            DirectCast(grd.Items(0).Cells(0).Controls(0), CheckBox).Checked = True
            DirectCast(grd.Items(0).Cells(1).Controls(0), TextBox).Text = paras(0)
        End If

    End Sub

    ''' <summary>
    ''' Builds the one-row parameter grid on the first request and re-adds its input controls each
    ''' time.
    ''' </summary>
    Private Sub showGrd()
        '如已显示,则返回
        If grd.Items.Count > 0 Then
            ' On postback the grid comes back from view state without the controls added below: they are added
            ' again, so that the values posted for them reach SetSave.
            AddParaControls()
            Exit Sub
        End If

        ' The first two cells stay empty for the controls; the third holds S00630, which SetSave
        ' compares to set the default flag.
        Dim dtTemp As New DataTable
        With dtTemp
            .Columns.Add(New DataColumn(mRm.GetString("S00426"), GetType(String)))
            .Columns.Add(New DataColumn(mRm.GetString("S00631"), GetType(String)))
            .Columns.Add(New DataColumn(mRm.GetString("S00632"), GetType(String)))

            Dim drTemp As DataRow = dtTemp.NewRow()
            drTemp(CInt(colHeaderText.paraVal)) = mRm.GetString("S00630")

            dtTemp.Rows.Add(drTemp)
        End With

        '定义视图
        Dim dvTemp As New DataView(dtTemp)

        '绑定DataGrid到DataView
        With grd
            .DataSource = dvTemp
            .CellPadding = 3
            .CellSpacing = 0
            .DataBind()

            ' Widths are set on row 0, the only row.
            .Items(0).Cells(0).Width = Unit.Parse("80")
            .Items(0).Cells(1).Width = Unit.Parse("179")
            .Items(0).Cells(2).Width = Unit.Parse("179")
        End With

        AddParaControls()
    End Sub

    ''' <summary>
    ''' The checkbox becomes Controls(0) of cell 0 and the textbox Controls(0) of cell 1, the
    ''' positions Page_Load and SetSave cast to.
    ''' </summary>
    Private Sub AddParaControls()
        Dim ckbTemp As New CheckBox
        Me.grd.Items(0).Cells(0).Controls.Add(ckbTemp)

        Dim txtTemp As New TextBox
        Me.grd.Items(0).Cells(1).Controls.Add(txtTemp)
    End Sub
#End Region

    ''' <summary>
    ''' Joins role ids and names with "," and each role's department ids and names with "|". For
    ''' example, roles 3 and 5 with departments "1,2" and "4" give "3,5" and "1,2|4". It stores the
    ''' role strings and registers the ShowLinkAcl call with all four strings JavaScript-encoded.
    ''' </summary>
    Private Sub ShowAcl(Optional ByVal linkAcl As ESWCom10.ESOuterLinkAcl = Nothing)

        Dim sJob As String

        Dim paraDeptIds, paraDeptNames As String
        Dim paraRoleIds, paraRoleNames As String
        If Not linkAcl Is Nothing AndAlso linkAcl.Count > 0 Then
            Dim i As Integer
            For i = 1 To linkAcl.Count
                Dim crta As ESWCom10.CESType_OuterLinkAci = linkAcl.Item(i)
                If i = 1 Then
                    paraRoleIds = CStr(crta.roleId)
                    paraRoleNames = crta.roleName
                    paraDeptIds = crta.deptIds
                    paraDeptNames = crta.deptNames
                Else
                    paraRoleIds = paraRoleIds & "," & CStr(crta.roleId)
                    paraRoleNames = paraRoleNames & "," & crta.roleName
                    paraDeptIds = paraDeptIds & "|" & crta.deptIds
                    paraDeptNames = paraDeptNames & "|" & crta.deptNames
                End If
            Next
        End If
        hidRoleIds.Value = paraRoleIds
        hidRoleNames.Value = paraRoleNames

        sJob = ""

        sJob = "<script type='text/javascript' language='javascript'>"
        sJob += "ShowLinkAcl('" & System.Web.HttpUtility.JavaScriptStringEncode(paraRoleIds) & "','" & System.Web.HttpUtility.JavaScriptStringEncode(paraRoleNames) & "','" & System.Web.HttpUtility.JavaScriptStringEncode(paraDeptIds) & "','" & System.Web.HttpUtility.JavaScriptStringEncode(paraDeptNames) & "');"
        sJob += "</script>"

        ' Only the first registration under this type and key is emitted in a request.
        Me.ClientScript.RegisterStartupScript(Me.GetType(), "sJobScript", sJob)

    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Call SetSave()
    End Sub

    ''' <summary>
    ''' Validates the form, builds the parameter string and access list, then adds or updates the
    ''' record and registers the follow-up client script.
    ''' </summary>
    Private Sub SetSave()

        Dim tmpClassId As Integer

        Dim eolk As ESWCom10.ESOuterLink

        Dim strUrlName, strUrlPath, strUrlDes, txtClassId As String
        txtClassId = hidRtClass.Value
        strUrlName = txtUrlName.Text.Trim
        strUrlPath = txtUrlPath.Text.Trim
        strUrlDes = txtUrlDes.Text.Trim

        Dim strIsView, strIsOpen As String
        strIsView = cboIsView.SelectedValue.Trim
        strIsOpen = cboIsOpen.SelectedValue.Trim

        Dim paraExt As String = ""

        ' An empty class id is saved as 0.
        If hidTmpClassId.Value = "" Then
            tmpClassId = 0
        Else
            tmpClassId = CInt(hidTmpClassId.Value.Trim())
        End If

        ' A comma list keeps only its last entry as ClassName, e.g. "Root,Sub,Leaf" → "Leaf",
        ' while ClassFullName keeps the whole value.
        If txtClassId <> "" AndAlso txtClassId.IndexOf(",") >= 0 Then
            Dim javaString As String() = txtClassId.Split(",")
            Dim strlazy As Array
            strlazy = javaString
            Dim strId As Integer = UBound(strlazy)
            txtClassId = strlazy(strId)
        End If

        ' Each failed check calls clearData first, so the access list chosen in the browser is
        ' redrawn along with the error.
        If strUrlName.Equals("") Then
            clearData()
            errWindow.errDebug(Me, CStr(3859), mRm.GetString("S00469"), True)
            Exit Sub
        End If
        If strIsView.Equals("") Then
            clearData()
            errWindow.errDebug(Me, CStr(3859), mRm.GetString("S00471"), True)
            Exit Sub
        End If
        If hidRoleIds.Value.Equals("") Then
            clearData()
            errWindow.errDebug(Me, CStr(3859), mRm.GetString("S00472"), True)
            Exit Sub
        End If

        If Me.grd.Items.Count > 0 Then
            For i As Integer = 0 To Me.grd.Items.Count - 1

                ' A checked row must have text; unchecked rows add nothing to Paras.
                If CType(Me.grd.Items(i).Cells(0).Controls(0), CheckBox).Checked Then
                    If CType(Me.grd.Items(i).Cells(1).Controls(0), TextBox).Text = "" Then
                        clearData()
                        errWindow.errDebug(Me, CStr(3859), mRm.GetString("S00638"), True)
                        Exit Sub
                    End If

                    Dim iTempIsDef As Integer
                    ' The row holding the S00630 marker is flagged 1 as the default; other rows
                    ' get 0.
                    If Me.grd.Items(i).Cells(2).Text.Trim = mRm.GetString("S00630") Then
                        iTempIsDef = 1
                    End If

                    Dim tempParaExt As String
                    tempParaExt = CType(Me.grd.Items(i).Cells(1).Controls(0), TextBox).Text & "|" & CStr(iTempIsDef)

                    ' Rows become "text|flag" joined by "||", e.g. "a|1||b|0".
                    paraExt = IIf(paraExt = "", tempParaExt, paraExt & "||" & tempParaExt)

                End If

            Next

        End If

        eolk = New ESWCom10.ESOuterLink
        eolk.conn(thisConn.m_state)

        With eolk
            .Name = strUrlName
            .Url = strUrlPath
            .Desc = strUrlDes

            .ClassId = tmpClassId
            .ClassName = txtClassId

            .ClassFullName = hidRtClass.Value

            .ifShow = IIf(strIsView = mRm.GetString("S00491"), 1, 0)
            .ifOpen = IIf(strIsOpen = mRm.GetString("S00491"), 1, 0)

            .CreUid = thisConn.m_state.userId
            .CreUName = thisConn.m_state.userName
            .CreTime = Now()
            .Paras = paraExt

        End With

        Dim iStrsRoleIds, iStrsDeptIds As String

        iStrsRoleIds = hidRoles.Value.Trim
        iStrsDeptIds = hidDepts.Value.Trim

        ' Acl is set only when hidRoles has entries.
        If iStrsRoleIds <> "" Then

            Dim aclItem As CESType_OuterLinkAci
            Dim aclNew As ESOuterLinkAcl = New ESWCom10.ESOuterLinkAcl

            Dim strsRoleId(), strsDeptId() As String
            Dim strsRole(), strsDept() As String

            ' Roles and departments are paired by index: hidRoles "3|A:5|B" with hidDepts
            ' "1,2|X,Y:4|Z" gives two items, role 3 with departments "1,2".
            strsRole = Split(iStrsRoleIds, ":")
            strsDept = Split(iStrsDeptIds, ":")

            Dim i As Integer
            For i = 0 To strsRole.Length() - 1


                strsRoleId = Split(strsRole(i), "|")
                strsDeptId = Split(strsDept(i), "|")

                ' An empty role id is stored as 0.
                aclItem.roleId = If(strsRoleId(0).Trim = "", 0, CInt(strsRoleId(0).Trim))
                aclItem.roleName = strsRoleId(1).Trim
                aclItem.deptIds = strsDeptId(0).Trim
                aclItem.deptNames = strsDeptId(1).Trim
                aclNew.Add(aclItem)

            Next

            eolk.Acl = aclNew

        End If

        ' An empty hidLinkid means a new record; otherwise it is the id passed to Update.
        If hidLinkid.Value = "" Then
            If Not eolk.Add() Then
                clearData()
                errWindow.errDebug(Me, CStr(eolk.errNumber), eolk.errDescription, True)
                eolk = Nothing
                Exit Sub
            End If
        Else
            If Not eolk.Update(CInt(hidLinkid.Value)) Then
                clearData()
                errWindow.errDebug(Me, CStr(eolk.errNumber), eolk.errDescription, True)
                eolk = Nothing
                Exit Sub
            End If
        End If

        ' The success alert is written straight into the response, ahead of the page markup.
        Response.Write("<script type='text/javascript' language='javascript'>alert('" + mRm.GetString("S00146") + "');</script>")

        ' After a save, AddRs offers the next record and EditRs returns to the list through client
        ' functions.
        If hidsType.Value = "AddRs" Then
            Dim sScript As String = ""
            sScript = "<script type='text/javascript' language='javascript'>"
            sScript += " IsAddNextRecord();"
            sScript += "</script>"
            Me.ClientScript.RegisterStartupScript(Me.GetType(), "sScript", sScript)
        ElseIf hidsType.Value = "EditRs" Then
            Dim sScript As String = ""
            sScript = "<script type='text/javascript' language='javascript'>"
            sScript += "GoDefinedUrlList();"
            sScript += "</script>"
            Me.ClientScript.RegisterStartupScript(Me.GetType(), "sScript", sScript)
        Else
            ' An unknown sType shows an error even though the record was already saved.
            eolk = Nothing
            errWindow.errDebug(Me, CStr(3859), mRm.GetString("S00062"), True)
            Exit Sub
        End If

        eolk = Nothing
    End Sub

    ''' <summary>
    ''' Rebuilds the access list from the posted hidRoles/hidDepts and passes it to ShowAcl, so the
    ''' user's selection survives a failed save.
    ''' </summary>
    Private Sub clearData()

        Dim iStrsRoleIds, iStrsDeptIds As String
        iStrsRoleIds = hidRoles.Value
        iStrsDeptIds = hidDepts.Value

        ' With no roles posted, all access hidden fields are cleared and an empty list is shown.
        If iStrsRoleIds = "" Then
            hidRoleIds.Value = ""
            hidRoleNames.Value = ""
            hidDeptIds.Value = ""
            hidDeptNames.Value = ""
            hidRoles.Value = ""
            hidDepts.Value = ""
            ShowAcl()
            Exit Sub
        End If

        Dim aclNew As ESOuterLinkAcl = New ESOuterLinkAcl
        Dim aclItem As CESType_OuterLinkAci
        Dim arrRoleId, arrDeptId As Object
        Dim arrRole, arrDept As Object
        Dim i As Integer

        arrRoleId = iStrsRoleIds.Split(":")
        arrDeptId = iStrsDeptIds.Split(":")

        ' Uses the same ":" and "|" layout as SetSave, with the values read late-bound as Object.
        For i = 0 To UBound(arrRoleId)

            arrRole = Split(arrRoleId(i), "|")
            arrDept = Split(arrDeptId(i), "|")

            aclItem.roleId = If(CStr(arrRole(0)).Trim = "", 0, arrRole(0))
            aclItem.roleName = arrRole(1)

            aclItem.deptIds = arrDept(0)
            aclItem.deptNames = arrDept(1)

            aclNew.Add(aclItem)

        Next

        Call ShowAcl(aclNew)

    End Sub
End Class
