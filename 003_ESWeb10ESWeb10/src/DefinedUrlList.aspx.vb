' Lists the administrator-defined outer links in a paged, sortable DataGrid, opens an edit popup
' for a row and deletes checked rows. ShowDGrid does the work: it loads every link through
' ESOuterLinks, turns them into a "links" XML element, reads that into a DataSet and binds a
' DataView of it. The first load, delete, sort, Go-to-page and page-button handlers all finish by
' calling it. The current page index, sort expression and page count are kept in ViewState between
' postbacks. The edit popup URL carries page and sort along so the list can be restored on return.
' ShowButton reads PageCount and CurrentPageIndex, so it runs only after ShowDGrid has set them.
Imports System.Drawing
Imports System.IO
Imports System.Web.UI.WebControls
Imports ESWCom10

Partial Public Class DefinedUrlList
    Inherits ESBasePage


    ''' <summary>
    ''' Grid column indexes; values 0 and 1 here name the same columns as values 0 and 1 of
    ''' colHeaderText below.
    ''' </summary>
    Enum colEdit
        chkbox = 0
        EditRs = 1
        RsID = 2
    End Enum
    Enum colHeaderText
        allChecked = 0
        linkEditRs = 1
        linkRtClass = 2
        linkName = 3
        linkPath = 4
        linkDesc = 5
        linkIfshow = 6
        linkIfopen = 7
    End Enum

    Private sOrdByFld As String = ""
    Private iOrdBy As Long = 0
    Private aepUrl As String
    Private miNoCopy As Int32 = 0
    Private mIMaxLen As Int32 = 50
    Private mbStyleWrap As Boolean = False
    Private miMultiUpd As Int32 = -1
    Private miFixCol As Int32 = 9
    Private mbCanDownLoad As Boolean = False
    Private oXml As System.Xml.XmlDocument = New System.Xml.XmlDocument
    ''' <summary>
    ''' Rebuilt from oXml on every ShowDGrid call; only its OuterXml is read, to fill the DataSet.
    ''' </summary>
    Private oMenuRoot As System.Xml.XmlElement

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        If (Session("conn") Is Nothing) Then
            ' Without a session connection the error is reported and the rest of the load is
            ' skipped.
            errWindow.errDebug(Me, 3859, mRm.GetString("S00272"), True)
            Exit Sub
        End If
        ' Sessions that are not administrators get an ended response.
        If Session("conn") Is Nothing OrElse Not thisConn.m_login.isAdmin Then
            Response.End()
        End If
        ' The response also ends when the session connection works by replacer.
        If Session("conn") Is Nothing OrElse Session("conn").workByReplacer Then
            Response.End()
        End If

        If Not IsPostBack Then
            btnDel.Attributes.Add("onclick", "javascript:if(!IsSeledItem('dbGridDefinedUrl')) return false;")

            ' Page and sort can come back in the request, as appended by the edit link in
            ' ItemDataBound; the literal text "undefined" counts as absent.
            If Request("sSendDgridCurPage") <> "" And Request("sSendDgridCurPage") <> "undefined" Then
                Me.ViewState("CurrentPageIndex") = Request("sSendDgridCurPage").Trim
            Else
                Me.ViewState("CurrentPageIndex") = 0
            End If

            If Request("sSendDgridSortExp") <> "" And Request("sSendDgridSortExp") <> "undefined" Then
                Me.ViewState("sDgridSortExp") = Request("sSendDgridSortExp").Trim
            Else
                Me.ViewState("sDgridSortExp") = ""

            End If

            ShowDGrid(dbGridDefinedUrl, Me.ViewState("CurrentPageIndex"), Me.ViewState("sDgridSortExp"))
            ' The delete button is shown only when the bound page has rows.
            btnDel.Visible = (dbGridDefinedUrl.Items.Count > 0)

            ' Resolves binding expressions in the markup; skipped when no resource manager is
            ' present.
            If Not mRm Is Nothing Then Me.Page.DataBind()
        End If

    End Sub

    Private Sub dbGridDefinedUrl_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles dbGridDefinedUrl.ItemDataBound
        ' Only data rows get the popup script; header, footer and pager rows are left alone.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.SelectedItem Then
            ' Cell 1 holds the edit ButtonColumn's LinkButton.
            If e.Item.Cells(1).Controls.Count > 0 Then
                Dim lbLinkId As Label = New Label
                lbLinkId = e.Item.FindControl("lbLinkId")
                Dim sLinkId As String = lbLinkId.Text.Trim
                ' For id 12, page 0 and sort "name  desc" this gives
                ' "12&sSendDgridCurPage=0&sSendDgridSortExp=name  desc".
                Dim sUrl As String = sLinkId & "&sSendDgridCurPage=" & Me.ViewState("CurrentPageIndex") & "&sSendDgridSortExp=" & Me.ViewState("sDgridSortExp")
                ' Encoding keeps quotes in the URL from ending the single-quoted script argument,
                ' and "return false" stops the LinkButton postback.
                DirectCast(e.Item.Cells(1).Controls(0), LinkButton).Attributes.Add("onclick", "javascript:PopShowDUrl('EditRs','" & System.Web.HttpUtility.JavaScriptStringEncode(sUrl) & "');return false;")
            End If
        End If
    End Sub

    Private Sub btnDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDel.Click
        ' The hidden field holds the checked ids, filled on the client; an empty value means
        ' nothing was selected.
        If (hidDelOuterLinkIds.Value = "") Then
            errWindow.errDebug(Me, 3859, mRm.GetString("S00062"), True)
            Return
        End If

        Dim oOuterLink As ESOuterLink = New ESOuterLinkClass

        oOuterLink.conn(thisConn.m_state)

        Dim arrDelIds() As String
        Dim sDelOuterLinkIds As String = hidDelOuterLinkIds.Value.Trim
        ' Drops the last character because the list ends with a comma: "3,7," becomes "3,7" and
        ' splits into "3" and "7".
        sDelOuterLinkIds = Mid(sDelOuterLinkIds, 1, sDelOuterLinkIds.Length - 1)
        arrDelIds = Split(sDelOuterLinkIds, ",")

        Dim iCount As Integer
        ' Ids are deleted one at a time; the first failure reports its error and exits, earlier
        ' deletions stay done and the grid is not rebound.
        For iCount = 0 To arrDelIds.Length - 1 Step 1
            If Not oOuterLink.Delete(arrDelIds(iCount)) Then
                errWindow.errDebug(Me, oOuterLink.errNumber, oOuterLink.errDescription, True)
                oOuterLink = Nothing
                Exit Sub
            End If
        Next
        Response.Write("<script type='text/javascript' language='javascript'>alert('" & mRm.GetString("S00401") & "');</script>")

        oOuterLink = Nothing

        ' Rebinds on the same page; ShowDGrid pulls the index back if deletions reduced the page
        ' count.
        ShowDGrid(dbGridDefinedUrl, Me.ViewState("CurrentPageIndex"), Me.ViewState("sDgridSortExp"))
        btnDel.Visible = (dbGridDefinedUrl.Items.Count > 0)
    End Sub

    ''' <summary>
    ''' Clicking the sorted column again flips desc and asc; a new column starts at desc, e.g.
    ''' "name" gives "name  desc", then "name  asc".
    ''' </summary>
    Public Sub Sort_Grid(ByVal sender As Object, ByVal e As DataGridSortCommandEventArgs)
        '创建列标题事件
        If (Me.ViewState("sSortExpType") <> "") And (Me.ViewState("sSortExp") = e.SortExpression) Then
            If (Me.ViewState("sSortExpType") = "desc") Then
                Me.ViewState("sSortExpType") = "asc"
            ElseIf (Me.ViewState("sSortExpType") = "asc") Then
                Me.ViewState("sSortExpType") = "desc"
            End If
        Else
            Me.ViewState("sSortExpType") = "desc"
        End If
        Me.ViewState("sSortExp") = e.SortExpression
        Dim sSort1 As String = e.SortExpression & "  " & Me.ViewState("sSortExpType")
        Me.ViewState("sDgridSortExp") = sSort1
        ' The current page index is kept across a sort change.
        ShowDGrid(dbGridDefinedUrl, Me.ViewState("CurrentPageIndex"), Me.ViewState("sDgridSortExp"))
    End Sub
    ''' <summary>
    ''' sCurPage is the page actually bound; the ViewState index is clamped separately so ShowButton
    ''' shows the same page.
    ''' </summary>
    Sub ShowDGrid(ByVal dbGrid As DataGrid, ByVal sCurPage As String, ByVal sSorExp As String)
        Dim iLF As Int32, iCount As Int32
        Dim oNewRoot As System.Xml.XmlElement
        Dim dbData As Data.DataSet
        Dim dbTable As Data.DataTable
        Dim dvCheckDate As DataView
        Dim sr As StringReader

        Dim oOuterLinks As ESOuterLinks = New ESOuterLinksClass
        Try
            oOuterLinks.conn(thisConn.m_state)
            If Not oOuterLinks.GetAll Then
                errWindow.errDebug(Me, oOuterLinks.errNumber, oOuterLinks.errDescription, True)
                oOuterLinks = Nothing
                Exit Sub
            End If
            iCount = oOuterLinks.Count()
            ' With no links the grid is bound without a new data source and the method returns
            ' before the page labels and page count are updated.
            If iCount = 0 Then
                oOuterLinks = Nothing
                dbGrid.DataBind()
                Exit Sub
            End If
            oMenuRoot = oXml.CreateElement("links")
            ' The link collection is indexed from 1 to Count.
            For iLF = 1 To oOuterLinks.Count()
                oNewRoot = oXml.CreateElement("link")
                oMenuRoot.AppendChild(oNewRoot)
                With oOuterLinks.Item(iLF)
                    oNewRoot.SetAttribute("id", .Id)
                    oNewRoot.SetAttribute("name", .name)
                    oNewRoot.SetAttribute("class", .ClassName)
                    oNewRoot.SetAttribute("fullClass", .ClassFullName)
                    oNewRoot.SetAttribute("path", .url)
                    oNewRoot.SetAttribute("LinkDesc", .Desc)
                    ' Boolean flags are shown as the Chinese words for yes and no.
                    oNewRoot.SetAttribute("ifshow", IIf(.ifShow, "是", "否"))
                    oNewRoot.SetAttribute("ifOpen", IIf(.ifOpen, "是", "否"))
                    oNewRoot.SetAttribute("Parameters", .Paras)
                End With
            Next
            dbData = New Data.DataSet
            dbTable = New Data.DataTable
            sr = New StringReader(oMenuRoot.OuterXml)
            ' Auto mode infers one table with a column per attribute of the "link" elements;
            ' Tables(0) is that table.
            dbData.ReadXml(sr, Data.XmlReadMode.Auto)
            dvCheckDate = New DataView(dbData.Tables(0))
            Dim iPageSize As Integer = Application("pageSize")
            lblRecordNum.Text = iCount
            ' E.g. 23 links with page size 10 gives Ceiling(2.3) = 3 pages; at least 1 page is
            ' always stored.
            Me.ViewState("PageCount") = Math.Max(1, Math.Ceiling(CDbl(lblRecordNum.Text) / iPageSize))
            ' After deletions, a stored index of 2 with only 10 links left becomes 0.
            If Me.ViewState("CurrentPageIndex") >= Me.ViewState("PageCount") Then
                Me.ViewState("CurrentPageIndex") = Me.ViewState("PageCount") - 1
            End If

            If sCurPage >= Me.ViewState("PageCount") Then
                sCurPage = Me.ViewState("PageCount") - 1
            End If
            With dbGrid
                .Columns(colEdit.chkbox).HeaderText = mRm.GetString("S00129")
                DirectCast(.Columns(colEdit.EditRs), ButtonColumn).Text = mRm.GetString("S00216")
                .Columns(colHeaderText.linkRtClass).HeaderText = mRm.GetString("S00493")
                .Columns(colHeaderText.linkName).HeaderText = mRm.GetString("S00494")
                .Columns(colHeaderText.linkPath).HeaderText = mRm.GetString("S00495")
                .Columns(colHeaderText.linkDesc).HeaderText = mRm.GetString("S00496")
                .Columns(colHeaderText.linkIfshow).HeaderText = mRm.GetString("S00497")
                .Columns(colHeaderText.linkIfopen).HeaderText = mRm.GetString("S00498")

                .HeaderStyle.BackColor = Color.FromName(Application("thBgColor"))
                .PageSize = iPageSize
                .CurrentPageIndex = sCurPage
                .DataSource = dvCheckDate
                ' The sort is applied to the view before DataBind and only when the grid allows
                ' sorting.
                If .AllowSorting = True Then
                    dvCheckDate.Sort = sSorExp
                End If
                .DataBind()
                .Attributes.Add("style", "border:1px;margin-top: 20px;margin-left: 20px;margin-bottom: 10px;border-top:1px #666 solid;border-right:1px #666 solid;border-left:1px #666 solid;width:96%;")
            End With

            ShowButton()
            ' Selects the first row when nothing is selected or the selection is beyond the rows
            ' on this page.
            If dbGrid.SelectedIndex = -1 And dbGrid.Items.Count > 0 Then
                dbGrid.SelectedIndex = 0
            End If
            If dbGrid.SelectedIndex > dbGrid.Items.Count - 1 Then
                dbGrid.SelectedIndex = 0
            End If
        Catch xmlEx As System.Xml.XmlException
            errWindow.errDebug(Me, xmlEx.LineNumber, xmlEx.Message, True)
            lblRecordNum.Text = 0
            Me.ViewState("PageCount") = 1
            Me.ViewState("CurrentPageIndex") = 0
            ShowButton()
            Exit Sub
        Catch ex As Exception
            errWindow.errDebug(Me, -3001, ex.Message, True)
            lblRecordNum.Text = 0
            Me.ViewState("PageCount") = 1
            Me.ViewState("CurrentPageIndex") = 0
            ShowButton()
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Turns "name|value||name|value" into a query string for sPath, and a value equal to the
    ''' S00630 resource string becomes the user's login name. Each pair must contain "|", otherwise
    ''' index 1 is out of range.
    ''' </summary>
    Private Function GetParas(ByVal sPath As String, ByVal sPara As String) As String
        If sPara = "" Then
            Return ""
        End If

        Dim arrParas() As String
        Dim arrPara() As String
        Dim iCount As Int32
        Dim sTempParas As String
        Dim sTempPara As String
        arrParas = Split(sPara, "||")

        For iCount = 0 To arrParas.Length - 1
            arrPara = Split(arrParas(iCount), "|")
            If arrPara(1) = mRm.GetString("S00630") Then
                arrPara(1) = thisConn.UserLoginName
            End If

            sTempPara = arrPara(0) & "=" & arrPara(1)
            sTempParas = IIf(sTempParas = "", sTempPara, sTempParas & "&" & sTempPara)
        Next

        ' With "x|1||y|2": "a.aspx" gives "?x=1&y=2", "a.aspx?" gives "x=1&y=2" and "a.aspx?a=b"
        ' gives "&x=1&y=2".
        If InStr(1, sPath, "?") > 0 Then
            If sPath.IndexOf("?") = Len(sPath) - 1 Then
                sTempParas = IIf(sTempParas = "", "", sTempParas)
            Else
                sTempParas = IIf(sTempParas = "", "", "&" & sTempParas)
            End If
        Else
            sTempParas = IIf(sTempParas = "", "", "?" & sTempParas)
        End If

        Return sTempParas
    End Function


    ''' <summary>
    ''' Shows the page number counting from 1. On the first page plain labels replace the First and
    ''' Previous buttons, and on the last page they replace Next and Last; a single page shows all
    ''' four labels.
    ''' </summary>
    Sub ShowButton()
        btnGo.Visible = True
        lblCurPage.Text = Me.ViewState("CurrentPageIndex") + 1
        lblPageNum.Text = Me.ViewState("PageCount")
        If lblCurPage.Text = 1 Then
            lblFirst.Visible = True
            lblPre.Visible = True
            btnFirst.Visible = False
            btnPre.Visible = False
        Else
            lblFirst.Visible = False
            lblPre.Visible = False
            btnFirst.Visible = True
            btnPre.Visible = True
        End If
        If lblCurPage.Text = lblPageNum.Text Then
            btnNext.Visible = False
            btnLast.Visible = False
            lblNext.Visible = True
            lblLast.Visible = True
        Else
            btnNext.Visible = True
            btnLast.Visible = True
            lblNext.Visible = False
            lblLast.Visible = False
        End If
    End Sub

    '页码可以输入的页面
    Private Sub btnGo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGo.Click
        ' A missing page count means no list has been bound yet, so the typed page is cleared.
        If Me.ViewState("PageCount") Is Nothing Then
            txtCurPage.Text = ""
            Exit Sub
        End If
        ' Non-numeric input becomes page 1; the value is then clamped, e.g. 9 with 3 pages becomes
        ' 3, which is index 2.
        If IsNumeric(txtCurPage.Text) = False Then
            txtCurPage.Text = 1
        End If
        If CInt(txtCurPage.Text) > Me.ViewState("PageCount") Then
            txtCurPage.Text = Me.ViewState("PageCount")
        ElseIf txtCurPage.Text < 1 Then
            txtCurPage.Text = 1
        End If
        Me.ViewState("CurrentPageIndex") = txtCurPage.Text - 1
        ShowDGrid(dbGridDefinedUrl, Me.ViewState("CurrentPageIndex"), Me.ViewState("sDgridSortExp"))
    End Sub

    '按照上一页，下一页翻页
    Public Sub PageChange(ByVal sender As Object, ByVal e As CommandEventArgs)
        ' The argument is first, pre, next or last; pre and next step from the displayed page, and
        ' ShowButton hides those buttons at the ends.
        Dim sCommandName As Object
        sCommandName = e.CommandArgument
        If sCommandName = "first" Then
            lblCurPage.Text = 1
        ElseIf sCommandName = "pre" Then
            lblCurPage.Text = lblCurPage.Text - 1
        ElseIf sCommandName = "next" Then
            lblCurPage.Text = lblCurPage.Text + 1
        ElseIf sCommandName = "last" Then
            lblCurPage.Text = Me.ViewState("PageCount")
        End If
        ' Changes the 1-based label value to the 0-based index that ShowDGrid binds.
        Me.ViewState("CurrentPageIndex") = lblCurPage.Text - 1
        ShowDGrid(dbGridDefinedUrl, Me.ViewState("CurrentPageIndex"), Me.ViewState("sDgridSortExp"))
    End Sub
End Class
