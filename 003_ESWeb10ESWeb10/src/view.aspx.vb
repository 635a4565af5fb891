' Shows the results of a stored query in a paged, sortable DataGrid. Page_Load reads display
' settings, and on the first request takes the query id into Session("viewId") and resets the
' paging and sort state; every request then calls setdbgrid. setdbgrid loads the query and one
' page of rows through ESQry, and showGrid copies them into a DataTable, binds, sizes and colours
' the grid, then ShowButton updates the pager. Paging and sort state live in ViewState, while the
' query id and filters live in Session, so navigation handlers only change ViewState and call
' setdbgrid again. Option Strict Off lets label text and ViewState values be compared and
' incremented as numbers.
Option Strict Off
Option Explicit On

#Region "Imports"
Imports ESCore
Imports ESWeb10.ESWeb10.inc
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web
Imports System.Web.UI
Imports System.Xml
Imports System.Resources
Imports System.Configuration
Imports System.Drawing.Color

#End Region

Partial Class Appfunc_view
    Inherits ESBasePage

#Region "变量定义"
    ''' <summary>
    ''' Filled from the "name" query value on the first request, then replaced by the query's own
    ''' name whenever setdbgrid loads it.
    ''' </summary>
    Public a_sRptName As String = ""
    ''' <summary>
    ''' True only when the HeaderStyleWrap setting is 0; while False, header and footer cells get
    ''' nowrap in grid_itemDataBound.
    ''' </summary>
    Private mbStyleWrap As Boolean = False
    ''' <summary>
    ''' Sort field and direction passed to GetData; both go to getOrderInfo with the stored sort
    ''' string just before the query runs.
    ''' </summary>
    Private msOrdByFld As String = ""
    Private miOrdBy As Long = 0
    ''' <summary>
    ''' Cell text longer than this is cut in grid_itemDataBound; zero or less turns the cut off.
    ''' </summary>
    Private mIMaxLen As Integer = 50
    ''' <summary>
    ''' First cell checked for date and length formatting, and the offset between a cell index and
    ''' its data-row column index.
    ''' </summary>
    Private miFixCol As Integer = 0
    ''' <summary>
    ''' Set on every load so btnGotoCond_Click can pass it on as the aepUrl query value.
    ''' </summary>
    Dim aepUrl As String
    Dim varrayList As New ArrayList
    ''' <summary>
    ''' Read from Session on every load; supplies the page size, fonts and colours used below.
    ''' </summary>
    Private thisstyle As styleInfo
    Private m_oQry As New ESCore.ESQry
#End Region

    ''' <summary>
    ''' Turns the zero-based page index into a 1-based label and swaps link buttons for plain labels
    ''' at the ends. Example: PageCount 3 and index 2 give label 3, so next and last become labels.
    ''' With one page, all four are labels.
    ''' </summary>
    Public Sub ShowButton()
        btnGo.Visible = True
        lblCurPage.Text = ViewState("CurrentPageIndex") + 1
        lblPageNum.Text = ViewState("PageCount")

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
        ' Both sides are label text, so this compares numbers written as strings.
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


    ''' <summary>
    ''' The ViewState key is "sort" plus the grid id, holding "field asc" or "field desc". Clicking
    ''' the same field flips the direction, and a new field or an empty value starts at asc.
    ''' Example: "Name asc" plus a click on Name gives "Name desc"; a click on Age gives "Age asc".
    ''' The page index isn't reset.
    ''' </summary>
    Public Sub dataGridSort(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs)
        Dim oldSort As String, oldSortFld As String, newSort As String
        oldSort = ViewState("sort" & sender.id)

        If (oldSort.ToLower.IndexOf(" desc") = -1) And (oldSort.ToLower.IndexOf(" asc") = -1) Then
            newSort = " asc"
        Else
            ' The stored field is the text before the first space.
            oldSortFld = oldSort.Substring(0, oldSort.IndexOf(" "))
            If oldSortFld = e.SortExpression Then
                If oldSort.ToLower.IndexOf(" asc") = -1 Then
                    newSort = " asc"
                Else
                    newSort = " desc"
                End If
            Else
                newSort = " asc"
            End If
        End If

        ViewState("sort" & sender.id) = e.SortExpression & newSort
        setdbgrid(Session("viewId"))

    End Sub

    ''' <summary>
    ''' Non-numeric input becomes 1, then the number is clamped to 1..PageCount and stored
    ''' zero-based. Example: PageCount 5 and input 9 give 5, so the index is 4.
    ''' </summary>
    Private Sub btnGo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGo.Click
        If Not IsNumeric(txtCurPage.Text) Then
            txtCurPage.Text = 1
        End If
        If txtCurPage.Text > ViewState("PageCount") Then
            txtCurPage.Text = ViewState("PageCount")
        ElseIf txtCurPage.Text < 1 Then
            txtCurPage.Text = 1
        End If
        ViewState("CurrentPageIndex") = txtCurPage.Text - 1
        setdbgrid(Session("viewId"))
    End Sub

    ''' <summary>
    ''' Moves the 1-based number in lblCurPage, then stores it zero-based. ShowButton hides first
    ''' and previous on page 1 and next and last on the last page, so these steps only come from
    ''' buttons that are showing.
    ''' </summary>
    Public Sub PageChange(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.CommandEventArgs)
        Dim ctx As Object
        ctx = e.CommandArgument
        If ctx = "first" Then
            lblCurPage.Text = 1
        ElseIf ctx = "pre" Then
            ' The label text is converted to a number and the result is written back as text.
            lblCurPage.Text -= 1
        ElseIf ctx = "next" Then
            lblCurPage.Text += 1
        ElseIf ctx = "last" Then
            lblCurPage.Text = ViewState("PageCount")
        End If
        ViewState("CurrentPageIndex") = lblCurPage.Text - 1
        setdbgrid(Session("viewId"))
    End Sub

    ''' <summary>
    ''' Without a connection, the page shows an error and stops before any query runs.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If Session("conn") Is Nothing Then
            errWindow.errDebug(Me, 44, mRm.GetString("S00272"), True)
            Me.DataBind()
            Exit Sub
        End If

        ' Resolves the page's binding expressions when a resource manager is present.
        If Not (mRm Is Nothing) Then
            Me.Page.DataBind()
        End If
        aepUrl = "../Appfunc/view.aspx"

        ' dataMaxLen replaces the default of 50 only when it is numeric.
        If Not ConfigurationManager.AppSettings("dataMaxLen") Is Nothing Then
            If IsNumeric(ConfigurationManager.AppSettings("dataMaxLen")) Then
                mIMaxLen = ConfigurationManager.AppSettings("dataMaxLen")
            End If
        End If
        If Not ConfigurationManager.AppSettings("HeaderStyleWrap") Is Nothing Then
            If IsNumeric(ConfigurationManager.AppSettings("HeaderStyleWrap")) Then
                If ConfigurationManager.AppSettings("HeaderStyleWrap") = 0 Then
                    mbStyleWrap = True
                Else
                    mbStyleWrap = False
                End If
            End If
        End If

        thisstyle = Session("GridStyleStructure")
        ' First request only: the page index starts at 0 and the query id comes from the query
        ' string.
        If IsPostBack = False Then
            ViewState("CurrentPageIndex") = 0
            If Not Request.QueryString("ifHasCond") Is Nothing Then
                ViewState("ifHasCond") = Request.QueryString("ifHasCond")
            Else
                ViewState("ifHasCond") = ""
            End If

            ' When returning with a condition (ifHasCond set), the name and repref values are
            ' skipped and the Session("viewId") from the earlier request is reused. A missing
            ' repref gives id 0.
            If ViewState("ifHasCond") = "" Then
                If Not Request.QueryString("name") Is Nothing Then
                    a_sRptName = Server.UrlDecode(Request.QueryString("name"))
                End If

                If Not Request.QueryString("repref") Is Nothing Then
                    Session("viewId") = Request.QueryString("repref")
                Else
                    Session("viewId") = 0
                End If
            End If

            ' Matches the key that dataGridSort builds for a grid whose id is dbGrid1.
            ViewState("sortdbGrid1") = ""
            ' Drops any condition left from an earlier visit unless this request came back with
            ' one.
            If ViewState("ifHasCond") <> "1" Then Session("DataCond") = ""
            SaveGrpFilterToSession(Me, Request)
            setdbgrid(Session("viewId"))
        Else
            ' Postbacks rebuild the grid as well; a navigation handler later in the same postback
            ' rebuilds it again with the updated ViewState.
            setdbgrid(Session("viewId"))
        End If
    End Sub

    ''' <summary>
    ''' Only a non-empty first page leaves through the early exit; a load error, a query error, a
    ''' null or an empty recordset all fall through to the empty state at the end.
    ''' </summary>
    Public Sub setdbgrid(ByVal viewId As Integer)
        Dim rs As ESCommon.IRecordset
        Dim sFilter, sFld As String
        Dim sGrpFilter, sViewFrom As String
        Dim lRecordNum As Long
        Dim iPageSize As Integer
        m_oQry.conn(thisConn.m_state)
        If Not m_oQry.GetOne(1, viewId, thisConn.m_state.userId, False) Then
            errWindow.errDebug(Me, m_oQry.errNumber - vbObjectError, m_oQry.errDescription, True)
        Else
            ' The export control shows only when the query allows export.
            If m_oQry.bExport = True Then
                export.Visible = True
            Else
                export.Visible = False
            End If
            a_sRptName = m_oQry.Name
            sFilter = ""
            getOrderInfo(ViewState("sortdbGrid1"), msOrdByFld, miOrdBy)
            sFld = ""
            lRecordNum = 0
            sGrpFilter = ""
            ' The stored condition is applied only when the page was opened with ifHasCond=1.
            If ViewState("ifHasCond") = "1" Then
                sFilter = Session("DataCond")
            End If

            iPageSize = thisstyle.pageSize
            sGrpFilter = Session("grpFilter")
            ' A missing group filter becomes an empty string.
            If sGrpFilter Is Nothing Then sGrpFilter = ""
            sViewFrom = "" '取得默认值

            ' GetData takes a 1-based page number. It receives lRecordNum and sViewFrom, which are
            ' used after the call; sViewFrom goes to showGrid as the hidden-column source.
            rs = m_oQry.GetData(viewId, iPageSize, ViewState("CurrentPageIndex") + 1, sFilter, sGrpFilter, False, sViewFrom, msOrdByFld, miOrdBy, lRecordNum, "", 0)
            If m_oQry.errNumber <> 0 Then
                errWindow.errDebug(Me, m_oQry.errNumber - vbObjectError, m_oQry.errDescription, True)
            ElseIf Not rs Is Nothing Then
                If Not rs.EOF Then
                    ' A count of 0 from GetData falls back to the recordset's TotalCount.
                    If lRecordNum = 0 Then lRecordNum = rs.TotalCount
                    dbGrid1.Visible = True
                    showGrid(dbGrid1, rs, sViewFrom, lRecordNum)
                    ' Stores the arguments of this page as "key|value" pairs split by ";", with
                    ' the page number 1-based as in GetData.
                    Session("exportPara") = "viewId|" & viewId & ";iPageSize|" & iPageSize & ";CurrentPageIndex|" & ViewState("CurrentPageIndex") + 1 & ";sFilter|" & sFilter & ";sGrpFilter|" & sGrpFilter & ";OrdByFld|" & msOrdByFld & ";OrdBy|" & miOrdBy
                    Exit Sub
                End If
            End If
        End If


        ' Empty state: grid hidden, zero records, one page at index 0.
        dbGrid1.Visible = False
        lblRecordNum.Text = 0
        ViewState("PageCount") = 1
        ViewState("CurrentPageIndex") = 0
        ShowButton()
        ' The condition button stays visible only while a condition is in use.
        If ViewState("ifHasCond") <> "1" Then
            btnGotoCond.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Builds a DataTable with one column per field and copies the rows until EOF or BOF. It
    ''' derives the page count, binds and sizes the grid, then applies row colours and hidden
    ''' columns. Any exception resets the pager to one empty page.
    ''' </summary>
    Private Sub showGrid(ByVal g As DataGrid, ByRef rs As ESCommon.IRecordset, ByVal hiddenCols As String, ByVal lRecordNum As Long)
        Dim i, j As Integer, sLK, s As String, f As colIndex
        s = ""
        If rs.EOF Then Exit Sub
        Try

            ' The returned text lists the columns to hide; it is applied after binding.
            s = GetHiddenCols(rs, f, hiddenCols, False, lRecordNum)

            Dim namelist As New System.Data.DataTable

            For i = 0 To rs.FieldCount - 1
                sLK = rs.FieldName(i)
                namelist.Columns.Add(sLK)
                namelist.Columns(namelist.Columns.Count - 1).AllowDBNull = True
                ' Fields with type code 4 become DateTime columns so grid_itemDataBound can
                ' recognise them; other columns keep the default string type.
                If rs.FieldType(i) = 4 Then
                    namelist.Columns(namelist.Columns.Count - 1).DataType = System.Type.GetType("System.DateTime")
                End If
            Next

            Dim iCursorSize As Integer = thisstyle.pageSize
            Dim nrow As System.Data.DataRow
            lblRecordNum.Text = lRecordNum
            ' Example: 45 records with page size 20 give Ceiling(2.25) = 3 pages; 0 records still
            ' give 1.
            ViewState("PageCount") = Math.Max(1, Math.Ceiling(lblRecordNum.Text / iCursorSize))
            ' Pulls the stored index back to the last page when it points past it.
            If ViewState("CurrentPageIndex") + 1 > ViewState("PageCount") Then
                ViewState("CurrentPageIndex") = ViewState("PageCount") - 1
            End If


            i = 0
            Do While Not (rs.EOF Or rs.BOF)
                nrow = namelist.NewRow

                For j = 0 To rs.FieldCount - 1
                    nrow.Item(j) = rs.Fields(j)
                Next

                namelist.Rows.Add(nrow)
                rs.moveNext()
                i = i + 1
            Loop

            Dim sourceView As New System.Data.DataView(namelist)
            With g
                DataStyleSet(g, thisstyle)
                .DataSource = sourceView
                .PageSize = iCursorSize
                AddHandler .ItemDataBound, AddressOf Me.grid_itemDataBound

                .DataBind()
                ' When setHWeight is "1" the grid takes 96% width. Otherwise the width is the
                ' largest varrayList value times the font size minus one, using the larger of the
                ' item and header results. Example: 10 with sizes 12 and 14 gives 110 and 130, so
                ' 130.
                If thisstyle.setHWeight = "1" Then
                    .Width = System.Web.UI.WebControls.Unit.Parse("96%")
                Else

                    Dim maxwidth As Integer = 0

                    For i = 0 To varrayList.Count - 1
                        If Val(varrayList.Item(i)) > maxwidth Then
                            maxwidth = Val(varrayList.Item(i))
                        End If
                    Next

                    Dim Headerwidth, Itemwidth As Integer

                    Itemwidth = maxwidth * (Val(thisstyle.thbgFontSize) - 1)
                    Headerwidth = maxwidth * (Val(thisstyle.HbgFontSize) - 1)
                    If Itemwidth > Headerwidth Then
                        .Width = System.Web.UI.WebControls.Unit.Parse(Itemwidth.ToString)
                    Else
                        .Width = System.Web.UI.WebControls.Unit.Parse(Headerwidth.ToString)
                    End If
                End If
                ' The current sort string goes to the header text only when sorting is enabled.
                If .AllowSorting = True Then
                    publicCls.setGridHeaderText(g, ViewState("sortdbGrid1"))
                End If
                Dim strStyle As String = "border:1px;margin-top: 20px;margin-left: 20px;margin-bottom: 10px;border-top:1px #666 solid;border-right:1px #666 solid;border-left:1px #666 solid;"
                .Attributes.Add("style", strStyle)
            End With

        Catch Xml As XmlException
            errWindow.errDebug(Me, Xml.LineNumber, Xml.Message, True)
            lblRecordNum.Text = 0
            ViewState("PageCount") = 1
            ViewState("CurrentPageIndex") = 0
            ShowButton()
            Return
        Catch ex As Exception
            errWindow.errDebug(Me, -3001, ex.Message, True)
            lblRecordNum.Text = 0
            ViewState("PageCount") = 1
            ViewState("CurrentPageIndex") = 0
            ShowButton()
            Return
        End Try

        ' Even rows take turnColor1 and odd rows turnColor2, with both resolved as colour names.
        If thisstyle.turnflag = "1" Then
            Dim l As Long
            l = g.Items.Count
            For i = 0 To (l - 1)
                If i Mod 2 = 0 Then
                    g.Items(i).BackColor = FromName(thisstyle.turnColor1)
                Else
                    g.Items(i).BackColor = FromName(thisstyle.turnColor2)
                End If
            Next
        End If
        ShowButton()
        If s.Length > 0 Then
            setGridHiddenCols(g, s, 0, False)
        End If
    End Sub

    ''' <summary>
    ''' Every cell first gets the HbgFont style, including a link or hyperlink in it. Items without
    ''' data (header, footer) then get the thbgFont style instead and optional nowrap. Data rows get
    ''' mouseover colours and value formatting.
    ''' </summary>
    Private Sub grid_itemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs)
        Dim i As Long
        Dim Num As Long = e.Item.Cells.Count
        Dim s As String
        For i = 0 To (Num - 1)

            With e.Item.Cells(i)

                .Style.Add("font-size", thisstyle.HbgFontSize.ToString)
                .Style.Add("color", thisstyle.HbgFontColor)

                If .Controls.Count > 0 Then
                    If String.Compare(.Controls(0).GetType().Name, "linkbutton", True) = 0 Or _
                        String.Compare(.Controls(0).GetType().Name, "datagridlinkbutton", True) = 0 Then
                        CType(.Controls(0), LinkButton).Style.Add("font-size", thisstyle.HbgFontSize.ToString)
                        CType(.Controls(0), LinkButton).Style.Add("color", thisstyle.HbgFontColor)
                    ElseIf String.Compare(.Controls(0).GetType().Name, "HyperLink", True) = 0 Then
                        CType(.Controls(0), HyperLink).Style.Add("font-size", thisstyle.HbgFontSize.ToString)
                        CType(.Controls(0), HyperLink).Style.Add("color", thisstyle.HbgFontColor)
                    End If
                End If
            End With
        Next
        If e.Item.DataItem Is Nothing Then
            Num = e.Item.Cells.Count
            For i = 0 To (Num - 1)
                With e.Item.Cells(i)
                    .Style.Add("font-size", thisstyle.thbgFontSize.ToString)
                    .Style.Add("color", thisstyle.thbgFontColor)
                    If .Controls.Count > 0 Then

                        If String.Compare(.Controls(0).GetType().Name, "linkbutton", True) = 0 Or _
                                String.Compare(.Controls(0).GetType().Name, "datagridlinkbutton", True) = 0 Then
                            CType(.Controls(0), LinkButton).Style.Add("font-size", thisstyle.thbgFontSize.ToString)
                            CType(.Controls(0), LinkButton).Style.Add("color", thisstyle.thbgFontColor)
                        ElseIf String.Compare(.Controls(0).GetType().Name, "HyperLink", True) = 0 Then
                            CType(.Controls(0), HyperLink).Style.Add("font-size", thisstyle.thbgFontSize.ToString)
                            CType(.Controls(0), HyperLink).Style.Add("color", thisstyle.thbgFontColor)
                        End If

                    End If
                End With
            Next

            If mbStyleWrap = False Then
                Num = e.Item.Cells.Count
                For i = 0 To (Num - 1)
                    With e.Item.Cells(i)
                        .Attributes.Remove("nowrap")
                        ' Removing first keeps a single nowrap attribute.
                        .Attributes.Add("nowrap", "nowrap")
                    End With
                Next
            End If
        Else
            SetGridBgColorOnMouseover(e.Item, thisstyle.thselBgColor, thisstyle.thoverColor, thisstyle.thoutColor)

            Num = e.Item.Cells.Count
            For i = miFixCol To (Num - 1)

                If e.Item.Cells(i).Visible = True Then
                    s = e.Item.Cells(i).Text.Trim
                    If s <> "" Then
                        ' The cell is checked against data column i - miFixCol, so a date is
                        ' reformatted only when that column is DateTime. A value at midnight shows
                        ' as its short date only.
                        If IsDate(s) And e.Item.DataItem(CInt(i - miFixCol)).GetType().ToString().ToLower() = "system.datetime" Then
                            If Hour(s) = 0 And Minute(s) = 0 And Second(s) = 0 Then
                                e.Item.Cells(i).Text = CDate(s).ToShortDateString
                            End If
                        ElseIf Len(s) > mIMaxLen And mIMaxLen > 0 Then
                            e.Item.Cells(i).Text = Left(s, mIMaxLen) & " ..."
                        End If
                    End If
                End If
            Next
        End If
    End Sub

    Private Sub btnGotoCond_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGotoCond.Click
        ' isView=1 and aepUrl are passed as query values to the condition page.
        Response.Redirect("dataCond.aspx?isView=1&aepUrl=" & aepUrl)
    End Sub
End Class
