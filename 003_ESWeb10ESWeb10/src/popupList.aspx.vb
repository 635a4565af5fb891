Imports System.Web.UI

Partial Public Class popupList
    Inherits ESBasePage

    ''' <summary>
    ''' Book data for this popup, looked up on every request from the session hashtable by the key
    ''' kept in ViewState; thisBook is its thisBook member.
    ''' </summary>
    Dim thisBookData As BookData
    Dim thisBook As BookProp
    ''' <summary>
    ''' Filled from Session("bookDatas") in Page_Init1, before Page_Load indexes it with
    ''' ViewState("thisBookKey").
    ''' </summary>
    Dim mhBookDatas As Hashtable    'Book Data
    Dim moArrv As ArrayList         '分解行集合数据
    ''' <summary>
    ''' Comma-separated list of target field ids, built while MakeArrFill walks the fill pairs and
    ''' sent to the client as the script variable fillFlds.
    ''' </summary>
    Dim msFillFlds As String = ""
    ''' <summary>
    ''' Receives lngTopOrder from ESVbPub.GetHiddenCols in showGrid; it stays 0 when no grid query
    ''' ran.
    ''' </summary>
    Dim mlNum As Long = 0
    ''' <summary>
    ''' Public so the page markup can bind them; both are built by PubWeb.rmFunc from resource
    ''' templates.
    ''' </summary>
    Public msdesc As String = ""
    Public msdesc1 As String = ""

    ''' <summary>
    ''' Value of query parameter "id". It is matched as table field "F" &amp; id in initPara and as
    ''' template attribute i in getParasD.
    ''' </summary>
    Dim msRtfId As String = ""  '富文本Id
    Dim msParas As String = ""  'a,b,c,d 其中a、b为行数和列数参数；c、d为坐标参数

    Dim msTaskName As String = ""
    Dim moTpXml As New Xml.XmlDocument
    Dim moTpRoot As Xml.XmlElement
    ''' <summary>
    ''' Serves only as the owner document for the elements of the "d" record that getParasD builds.
    ''' </summary>
    Dim moRcXml As New Xml.XmlDocument

    ''' <summary>
    ''' Created lazily by GetListObj. Page fields are not kept between requests, so each postback
    ''' loads the list again.
    ''' </summary>
    Dim a_oList As ESCore.ESStdList
    Dim m_sExpSpec As String
    ''' <summary>
    ''' Set from query parameters t, r and c. They stay 0 when a parameter is missing or empty; sh
    ''' is zero-based, while the template XPath uses sh + 1.
    ''' </summary>
    Dim sh As Integer
    Dim r As Integer
    Dim c As Integer
    ''' <summary>
    ''' Parallel lists indexed by search row. setOpDll reads SelectedItem from moSName and binds
    ''' moSOp, and textBox_Changed reads Text from moSValue.
    ''' </summary>
    Dim moSName As New ArrayList
    Dim moSOp As New ArrayList
    Dim moSValue As New ArrayList
    ''' <summary>
    ''' Set by the loop in initPara: t is the first table whose Fields contain "F" &amp; msRtfId,
    ''' and f is that field; MakeArrFill reads both on the same request.
    ''' </summary>
    Dim t As ESCore.ESxlTable
    Dim f As ESCore.ESxlField


    ''' <summary>
    ''' The value 2 matches the literal a_oList.GrpType = 2 test in BuildTree, which switches the
    ''' page to the standard-tree grouping.
    ''' </summary>
    Public Enum CESEnum_ListGrpType
        GrpNone = 0
        GrpSelf = 1
        GrpOther = 2
    End Enum
    ''' <summary>
    ''' Refilled by publicCls.getOrderInfo from the ViewState sort string before each list query.
    ''' </summary>
    Dim sOrdByFld As String = ""
    Dim iOrdBy As Long = 0
    ''' <summary>
    ''' True when no book key arrived. In that mode the page skips the template XML, the session row
    ''' join and the cell-position lookup in MakeArrFill.
    ''' </summary>
    Private m_bCallByTodoBatch As Boolean = False

    ''' <summary>
    ''' Derives the pager from the zero-based ViewState("CurrentPageIndex") and
    ''' ViewState("PageCount"). For example, index 0 of 1 page shows page 1 of 1 and turns all four
    ''' navigation buttons into plain labels.
    ''' </summary>
    Private Sub ShowButton()
        btnGo.Visible = true
        lblCurPage.Text = ViewState("CurrentPageIndex") + 1
        lblPageNum.Text = ViewState("PageCount")

        ' The comparison converts the label text to a number, so "1" matches the first page.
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
        ' Both operands are strings, so the last page is detected by exact text equality.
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
    ''' Toggles the sort kept in ViewState("sort" &amp; grid id) as "field asc" or "field desc",
    ''' then requeries. For example, "Name asc" plus a click on Name gives "Name desc", a click on
    ''' Age gives "Age asc", and an empty value gives "&lt;field&gt; asc".
    ''' </summary>
    Public Sub dataGridSort(sender As Object, e As WebControls.DataGridSortCommandEventArgs)
        Dim sSortString As String = ViewState("sort" & sender.id)
        Dim sOldField As String, sNewDirect As String
        ' A string with no direction, such as the "" set on first load, means no sort is active
        ' yet.
        If (sSortString.ToLower.IndexOf(" desc") = -1) And (sSortString.ToLower.IndexOf(" asc") = -1) Then
            sOldField = ""
            sNewDirect = " asc"
        Else
            ' The stored field name is the text before the first space.
            sOldField = sSortString.Substring(0, sSortString.IndexOf(" "))
            ' Clicking the same column flips its direction: anything not ascending becomes " asc",
            ' and an ascending sort becomes " desc".
            If sOldField = e.SortExpression Then
                'Same field
                If sSortString.ToLower.IndexOf(" asc") = -1 Then
                    sNewDirect = " asc"
                Else
                    sNewDirect = " desc"
                End If
            Else
                'change another field
                sNewDirect = " asc"
            End If
        End If


        ' This must be saved before setdbgrid, because setdbgrid derives the ORDER BY from it and
        ' showGrid marks the sorted header from it.
        ViewState("sort" & sender.id) = e.SortExpression & sNewDirect
        setdbgrid()

        Return

    End Sub
    ''' <summary>
    ''' Clamps the typed page number into 1..PageCount and stores it zero-based. For example, with 4
    ''' pages an entry of 9 becomes 4, giving index 3; non-numeric text becomes 1.
    ''' </summary>
    Private Sub btnGo_Click(sender As Object, e As EventArgs) Handles btnGo.Click
        If Not IsNumeric(txtCurPage.Text) Then
            txtCurPage.Text = 1
        End If
        If txtCurPage.Text > ViewState("PageCount") Then
            txtCurPage.Text = ViewState("PageCount")
        ElseIf txtCurPage.Text < 1 Then
            txtCurPage.Text = 1
        End If
        ViewState("CurrentPageIndex") = txtCurPage.Text - 1
        setdbgrid()
    End Sub
    ''' <summary>
    ''' Moves the 1-based label value for first, pre, next or last. ShowButton hides pre on page 1
    ''' and next on the last page, and showGrid pulls an index beyond PageCount - 1 back to the last
    ''' page.
    ''' </summary>
    Public Sub PageChange(sender As Object, e As WebControls.CommandEventArgs)
        Dim CommandStr As Object = e.CommandArgument
        If CommandStr = "first" Then
            lblCurPage.Text = 1
        ElseIf CommandStr = "pre" Then
            lblCurPage.Text -= 1
        ElseIf CommandStr = "next" Then
            lblCurPage.Text += 1
        ElseIf CommandStr = "last" Then
            lblCurPage.Text = ViewState("PageCount")
        End If
        ViewState("CurrentPageIndex") = lblCurPage.Text - 1
        setdbgrid()
    End Sub

    ''' <summary>
    ''' Runs at Init so the session book table is ready before Page_Load indexes it.
    ''' </summary>
    Protected Sub Page_Init1(sender As Object, e As EventArgs) Handles Me.Init
        mhBookDatas = Session("bookDatas")
    End Sub

    ''' <summary>
    ''' Postbacks reuse what the first load stored in ViewState. First load must call initPara
    ''' first, because it sets t, f, the spec and a_oList, which BuildTree, MakeArrFill and
    ''' setdbgrid all read.
    ''' </summary>
    Private Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load


        If Session("conn") Is Nothing Then
            errWindow.errDebug(Me, 3859, mRm.GetString("S00272"), True)
            If mRm IsNot Nothing Then
                Me.Page.DataBind()
            End If
            Return
        End If

        If Not IsPostBack Then
            ' Only the first request reads query k; postbacks read the key back from ViewState.
            ViewState("thisBookKey") = Request.QueryString("k")
        End If
        thisBookData = mhBookDatas(ViewState("thisBookKey"))
        thisBook = thisBookData.thisBook
        If ViewState("thisBookKey") = "" Then
            '来自“待办理指示”列表
            m_bCallByTodoBatch = True
            thisBook.RtId = Request.QueryString("rtId").ToString
        End If
        If Not m_bCallByTodoBatch Then
            '需要参与全局的数据集
            Try
                ' Errors from the join are reported with code -3001, and the load stops there.
                moArrv = inc.mainfunc.joinClnArrvToSession(Request.QueryString("data"), Me.Page, ViewState("thisBookKey"), True)
            Catch exp As Exception
                errWindow.errDebug(Me, -3001, exp.Message, True)
                Return
            End Try
        End If

        If IsPostBack Then
            ' Literal controls added during data binding are not recreated on postback in ASP.NET,
            ' so each data row's checkbox is added again here; ItemIndex >= 0 skips non-data
            ' items.
            If ViewState("isMultiSel") Then
                Dim dg As System.Web.UI.WebControls.DataGridItem
                For Each dg In dtGrid.Items
                    If dg.ItemIndex >= 0 Then
                        dg.Cells(0).Controls.Add(New LiteralControl("<input type='checkbox' onclick='this.checked=!this.checked'/>"))
                    End If
                Next
            End If

            ' The script text saved by MakeArrFill is registered again on every postback, so the
            ' client variables survive partial updates.
            ScriptManager.RegisterStartupScript(UpdatePanel1, Me.GetType(), "initArrV", _
                  ViewState("arrFill"), True)
            Return
        End If

        If mRm IsNot Nothing Then
            Me.Page.DataBind()
        End If

        ' An empty sort string makes the first header click sort ascending.
        ViewState("sort" & dtGrid.ID) = ""
        txtPageSize.Text = 50
        ' initPara has already reported its error when it returns False.
        If Not initPara() Then
            Return
        End If


        ' Clears the session filter that btnSearch_Click later copies into ViewState.
        Session("filter") = ""
        BuildTree()

        MakeArrFill()
        ' The True flag lets setdbgrid skip the first query for lists that only show data once
        ' filtered.
        setdbgrid(True)

        Call setSearchDll()

        ' mlNum holds lngTopOrder when setdbgrid ran showGrid, and 0 otherwise.
        msdesc = PubWeb.rmFunc(mRm.GetString("S00419"), mlNum.ToString)   '本短名卡共找到'" & mlNum & "'个卡片。"

        msdesc1 = PubWeb.rmFunc(mRm.GetString("S00424"), ViewState("TabNum").ToString)   '本短名卡共找到'" & mlNum & "'个记录。"

        ScriptManager.RegisterStartupScript(UpdatePanel1, Me.GetType(), "initArrV", _
              ViewState("arrFill"), True)
    End Sub

    ''' <summary>
    ''' Parses the cell coordinates and rich-text parameters from the query, finds the template area
    ''' and table field for msRtfId, and computes TabNum and the list spec. It returns False when
    ''' the list or its spec cannot be loaded.
    ''' </summary>
    Private Function initPara() As Boolean
        Dim oStdLists As ESCore.ESxlTables
        Dim rect As Xml.XmlElement
        Dim iDtId As Integer, dtName As String
        Dim iFldId, i, iDtNum As Integer

        ViewState("name") = Request.QueryString("name")


        If (Request.QueryString("t") IsNot Nothing) And (Request.QueryString("t") <> "") Then sh = CInt(Request.QueryString("t")) '启动网页的工作表索引 从0开始
        If (Request.QueryString("r") IsNot Nothing) And (Request.QueryString("r") <> "") Then r = CInt(Request.QueryString("r")) 'row
        If (Request.QueryString("c") IsNot Nothing) And (Request.QueryString("c") <> "") Then c = CInt(Request.QueryString("c")) 'col

        '分解富文本
        msRtfId = Request.QueryString("id")     '富文本Id
        msParas = Request.QueryString("paras")  '参数部分，a,b,c,d   其中a、b为行数和列数参数；c、d为坐标参数

        If Not m_bCallByTodoBatch Then
            ' The template is decrypted with the Tpxml operation. A Nothing XmlResolver stops
            ' LoadXml from fetching external entities.
            Dim sTpXml As String = PubWeb.Decrypt(thisBookData.TpXml, PubWeb.esSec_op.Tpxml)
            moTpXml.XmlResolver = Nothing
            moTpXml.LoadXml(sTpXml)
            moTpRoot = moTpXml.DocumentElement
            ' Finds the first template f element on sheet sh + 1 whose r1..r2 and c1..c2 ranges
            ' contain (r, c). For example, sh=0, r=5, c=3 gives f[@sh=1 and @r1<=5 and @r2>=5 and
            ' @c1<=3 and @c2>=3].
            rect = moTpRoot.SelectSingleNode("ts/t/f[@sh=" & CInt(sh + 1) & " and @r1<=" & r & " and @r2>=" & r & " and @c1<=" & c & " and @c2>=" & c & "]")
        End If

        oStdLists = New ESCore.ESxlTables
        oStdLists.connect(thisConn.m_state, thisConn.localDBKey)
        If Not m_bCallByTodoBatch Then
            oStdLists.GetAll(thisBook.RtId, thisConn.localDBKey, True)
        Else
            oStdLists.GetAll(thisBook.RtId, "", True)
        End If
        ' The loop stops at the first table containing the field, leaving t and f set for later
        ' methods.
        For Each t In oStdLists
            f = t.Fields.Item("F" & msRtfId)
            If Not f Is Nothing Then Exit For
        Next
        If f.stdType = 6 Then
            EsWebCore.SetFldStdInfoOnDynamic(f, ViewState("name"), 5)
        End If

        ' Saved in ViewState because Page_Load and dtGrid_ItemDataBound read it on postbacks, when
        ' initPara does not run.
        ViewState("isMultiSel") = f.multiSelList

        If rect Is Nothing Then
            ViewState("TabNum") = 0
        ElseIf (t.style = 2) Or (t.style = 4 And f.HeadMark = 1) Then '按行
            '就一个sheet,找到有这个字段的第一行
            ViewState("TabNum") = CDbl(rect.GetAttribute("r2")) - r + 1
        ElseIf (t.style = 3) Or (t.style = 4 And f.HeadMark = 2) Then '按列
            '找到有这个字段的第一列
            ViewState("TabNum") = CDbl(rect.GetAttribute("c2")) - c + 1

        Else
            ViewState("TabNum") = 0
        End If
        Dim sExpSpec As String = ""
        If Not GetSpecOfList(oStdLists, sExpSpec) Then
            Return False
        End If
        ViewState("ExpSpec") = sExpSpec

        ViewState("DtId") = iDtId
        ViewState("FldId") = iFldId
        ' Start value for the number of search rows; textBox_Changed increments it.
        ViewState("SearchNum") = 2
        ViewState("filter") = ""
        Return True
    End Function

    ''' <summary>
    ''' Loads the list, then picks the query spec. With no field filter it uses the list's expSpec
    ''' and returns at once, so getParasD runs only for fields that have a filter. Otherwise it uses
    ''' the cached stdFilterSpec or builds one with UpdFilterSpec, reporting errors as errNumber -
    ''' vbObjectError.
    ''' </summary>
    Private Function GetSpecOfList(ByRef oTabs As ESCore.ESxlTables, ByRef spec As String) As Boolean
        Dim agent As ESCore.ESRuleAgent
        Dim oFld As ESCore.ESxlField
        If Not GetListObj() Then
            Return False
        End If

        '3、取得条件
        If Len(f.stdFilter) = 0 Then
            spec = a_oList.expSpec
            Return True
        End If
        spec = f.stdFilterSpec
        If Len(spec) = 0 Then
            oFld = New ESCore.ESxlField
            oFld.connect(thisConn.m_state)
            spec = oFld.UpdFilterSpec(f.Id, f.stdFilter, thisBook.RtId, a_oList, False, Nothing, Nothing)
            If oFld.errNumber <> 0 Then
                errWindow.errDebug(Me, oFld.errNumber - vbObjectError, oFld.errDescription, True)
                Return False
            End If
        End If
        '替换操作完成
        agent = New ESCore.ESRuleAgent
        ' The rule agent is a local, initialized with the book's ids, user and table properties
        ' before parameters are pushed.
        agent.connect(thisConn.m_state, thisConn.localDBKey)
        agent.initForApply(thisBook.RtId, thisConn.m_state.userId, thisBook.RcId, thisBook.kk, thisBook.wftName,
            oTabs.TabsProp, Nothing)
        '处理参数
        If msParas.Length > 0 Then
            getParasD()
        End If

        Return True
    End Function

    ''' <summary>
    ''' Builds a "d" record: one t element per template table named in tpara, holding r rows of f
    ''' values from Rules.getTreeParams, and writes it to the local DB. For example, tpara
    ''' "amount,typeCode" with paras "a,b" takes amount from entry "a" and typeCode from entry "b".
    ''' </summary>
    Private Sub getParasD()
        Dim sParas, pArr, aArr, pName, aArr1
        Dim rtf As Xml.XmlElement, st As Xml.XmlElement, t As Xml.XmlElement, itm As Xml.XmlElement, r As Xml.XmlElement, c As Xml.XmlElement
        Dim fld As Xml.XmlElement
        Dim sV As String, flds As String()
        Dim bTable As Boolean
        Dim tId As String
        Dim I As Integer, lRow As Long
        '参数应该从xmlTp中获取金额字流程角色，因为可能带出的金额字段格式不一样

        Dim rc As Xml.XmlElement = moRcXml.CreateElement("d")
        ' This is the template field of the rich text itself; its tpara attribute lists the
        ' parameter field ids.
        rtf = moTpRoot.SelectSingleNode("ts/t/f[@i='" & msRtfId & "']")
        If rtf.Attributes.GetNamedItem("tpara") IsNot Nothing Then
            sParas = rtf.GetAttribute("tpara")
            If sParas.Trim <> "" Then
                pArr = Split(sParas, ",")   '"amount,typeCode"
                aArr = Split(msParas, ",")   '参数部分，a,b,c,d   其中a、b为行数和列数参数；c、d为坐标参数
                For I = 0 To UBound(pArr)
                    aArr1 = pArr(I)
                    st = moTpRoot.SelectSingleNode("ts/t/f[@i='" & aArr1 & "']")
                    t = st.ParentNode
                    ' Tables with s = 4 also get x and y set on their first row.
                    bTable = t.GetAttribute("s") = 4    '按定义表
                    tId = t.GetAttribute("i")

                    ' Parameters that belong to the same table share one t element, so their
                    ' values line up in the same r rows.
                    itm = rc.SelectSingleNode("t[@i='" & tId & "']")
                    If itm Is Nothing Then
                        itm = moRcXml.CreateElement("t")
                        rc.AppendChild(itm)
                        itm.SetAttribute("i", tId)
                        ' rn, rn1 and rn2 start at 1; rn is raised below when a value spans
                        ' several rows.
                        itm.SetAttribute("rn", 1)
                        itm.SetAttribute("rn1", 1)
                        itm.SetAttribute("rn2", 1)
                        r = moRcXml.CreateElement("r")
                        itm.AppendChild(r)
                        r.SetAttribute("n", 1)  '先支持按行
                        r.SetAttribute("nu", 0)
                        If bTable Then
                            r.SetAttribute("x", 1)
                            r.SetAttribute("y", 1)
                        End If
                    Else
                        r = itm.ChildNodes.Item(0)
                    End If

                    If IsArray(aArr) Then
                        ' Me.r and Me.c pass the page's clicked row and column, because the locals
                        ' r and c here are XmlElements.
                        sV = Rules.getTreeParams(aArr(I), moArrv, Me.r, Me.c)
                    Else
                        sV = ""   '取1行值
                    End If

                    ' A colon at any position after the first splits the value over rows. For
                    ' example, "10:20:30" gives rows n=1, 2 and 3, each with an f for this field;
                    ' a value starting with ":" stays whole.
                    If sV.IndexOf(":") > 0 Then
                        flds = sV.Split(":")
                        For lRow = 0 To CInt(flds.Length - 1)
                            If lRow > 0 Then
                                ' Rows already created for an earlier parameter of the same table
                                ' are reused, so values with the same index meet in one r element.
                                If lRow + 1 > itm.ChildNodes.Count Then
                                    r = moRcXml.CreateElement("r")
                                    itm.AppendChild(r)
                                    r.SetAttribute("n", lRow + 1)
                                Else
                                    r = itm.ChildNodes.Item(lRow)
                                End If
                            End If
                            fld = moRcXml.CreateElement("f")
                            r.AppendChild(fld)
                            With fld
                                .SetAttribute("i", st.GetAttribute("i"))
                                ' An s attribute of -1 is written as 0.
                                .SetAttribute("s", IIf(st.GetAttribute("s") = -1, 0, st.GetAttribute("s")))
                                .SetAttribute("bt", st.GetAttribute("bt"))
                                .SetAttribute("v", flds(lRow))
                            End With
                        Next
                        ' rn keeps the largest row count seen in the table; for the 3-value
                        ' example it becomes max(1, 3) = 3.
                        itm.SetAttribute("rn", Math.Max(CInt(itm.GetAttribute("rn")), UBound(flds) + 1))
                    Else
                        fld = moRcXml.CreateElement("f")
                        r.AppendChild(fld)
                        With fld
                            .SetAttribute("i", st.GetAttribute("i"))
                            .SetAttribute("s", IIf(st.GetAttribute("s") = -1, 0, st.GetAttribute("s")))
                            .SetAttribute("bt", st.GetAttribute("bt"))
                            .SetAttribute("v", sV)
                        End With
                    End If
                Next
            End If
        End If
        ' The record is written even when tpara is absent or blank, in which case "d" is empty.
        localDB.RcXml2LocalDB(rc, thisBook.RtId, thisBook.kk, thisConn.localDba, thisConn.localDBKey, False)


    End Sub

    '1 生成grid;
    Private Function setdbgrid(Optional ByVal bFirst As Boolean = False) As Boolean


        ' Runs the list query for the current page, using the spec, group filter, data filter and
        ' order, and binds the result through showGrid. It returns False after reporting a list
        ' error.
        Dim sOneRtFld As String = Nothing
        Dim rs As ESCommon.IRecordset, rowTotal As Long = -2     'all rows of the condition
        Dim sGrpFilter As String
        Dim TotalCount As Integer = 0

        If Not GetListObj() Then
            Return False
        End If
        Dim sSortStr As String = ViewState("sort" & dtGrid.ID)  '"Name asc,Age desc"/""
        publicCls.getOrderInfo(sSortStr, sOrdByFld, iOrdBy)

        '待修改的栏目
        If Not bFirst Or (bFirst And Not a_oList.showByFilter()) Then
            Dim PageSize As Integer = CInt(txtPageSize.Text)
            Dim SearchData As Integer = 0
            Dim sFilter As String = getDataFilter()
            ' An unset page index counts as 0 under late binding, so Execute gets page 1. For
            ' example, index 2 with page size 50 asks for page 3.
            rs = a_oList.Execute(ViewState("ExpSpec"), PageSize, ViewState("CurrentPageIndex") + 1, ViewState("sGrpFilter"), sFilter, thisBook.RtId, thisBook.kk, thisConn.localDBKey, sOrdByFld, iOrdBy, SearchData, "")
            Using rsWrap As New EsComWrapper(rs)
                If a_oList.errNumber <> 0 Then
                    errWindow.errDebug(Me, a_oList.errNumber, a_oList.errDescription, True)
                    Return False
                End If
                ' When SearchData is still 0 after Execute, the recordset's TotalCount is used as
                ' the record count.
                If SearchData = 0 Then
                    SearchData = rs.TotalCount
                End If
                ' showGrid derives PageCount from this label, so it must be set before the grid is
                ' built.
                lblRecordNum.Text = SearchData

                showGrid(dtGrid, rs)
            End Using

            ViewState("canSearch") = True
        End If



        Return True
    End Function

    ''' <summary>
    ''' Returns the search filter XML from ViewState, the tree filter msStdFilter, or both merged.
    ''' When both exist, the last child of the tree filter's root, the single cond built in
    ''' tv_SelectedNodeChanged, is appended to the search filter's root.
    ''' </summary>
    Private Function getDataFilter() As String
        Dim sFilter As String, xmlF As Xml.XmlDocument, filter As Xml.XmlElement, filter1 As Xml.XmlElement, cp As Xml.XmlNode
        Dim tmpR As ESCore.ESxlTable, tmpField As ESCore.ESxlField, sFilterOp As String, sFilterV As String
        ' msStdFilter is not kept between requests, so it is read back from ViewState here.
        msStdFilter = Convert.ToString(ViewState("msStdFilter"))
        If msStdFilter = "" Then
            sFilter = ViewState("filter")
        Else
            If ViewState("filter") = "" Then
                sFilter = msStdFilter
            Else
                xmlF = New Xml.XmlDocument
                xmlF.XmlResolver = Nothing
                ' Reloading xmlF replaces its document, but the filter element taken from the
                ' first load stays usable and owned by xmlF, so the cond node can be appended to
                ' it.
                xmlF.LoadXml(ViewState("filter"))
                filter = xmlF.DocumentElement
                xmlF.LoadXml(msStdFilter)
                filter1 = xmlF.DocumentElement
                cp = filter1.LastChild
                filter.AppendChild(cp)
                sFilter = filter.OuterXml
                xmlF = Nothing
                filter = Nothing
                filter1 = Nothing
                cp = Nothing
            End If
        End If
        Return sFilter

    End Function
    '2 在前台jscript中显示页数和总条数
    Private Sub showGrid(ByVal g As WebControls.DataGrid, ByRef rs As ESCommon.IRecordset)
        Dim i As Integer, iCol As Integer, lRow As Long
        Dim piSelectFields As String = ""

        Dim dt As DataTable, dr As DataRow
        Dim sColName As String
        Dim oVal As Object
        Dim cols As colIndex
        Dim lngTopOrder As Long

        Try       '定义datatable

            ' Returns a comma list of recordset field indexes to leave out, and sets lngTopOrder,
            ' which later becomes mlNum.
            piSelectFields = ESVbPub.GetHiddenCols(rs, cols, piSelectFields, False, lngTopOrder)


            dt = New DataTable
            ' The reserved first column shifts every data column right by one, which is why iCol
            ' is incremented before each write below.
            dt.Columns.Add("全选")

            For i = 0 To rs.FieldCount - 1
                If Not PubWeb.f_itemExists(i, piSelectFields, ",") Then

                    sColName = rs.FieldName(i)
                    dt.Columns.Add(sColName)
                    dt.Columns(dt.Columns.Count - 1).AllowDBNull = True
                    ' Fields of type 4 get a DateTime column; all other columns keep the default
                    ' type.
                    If rs.FieldType(i) = 4 Then
                        dt.Columns(dt.Columns.Count - 1).DataType = System.Type.GetType("System.DateTime")
                    End If

                End If
            Next


            Dim PageSize As Integer = CInt(txtPageSize.Text)

            '将read到的数据导人到dataTable
            ViewState("PageCount") = Math.Max(1, Math.Ceiling(CDbl(lblRecordNum.Text) / PageSize))
            If ViewState("CurrentPageIndex") + 1 > ViewState("PageCount") Then
                ViewState("CurrentPageIndex") = ViewState("PageCount") - 1
            End If

            i = 0
            
            Do While Not (rs.EOF Or rs.BOF)
                dr = dt.NewRow
                'read column
                iCol = 0
                ' lRow is a field index here. With 4 fields and field 1 hidden, fields 0, 2 and 3
                ' fill columns 1, 2 and 3.
                For lRow = 0 To rs.FieldCount - 1
                    If Not PubWeb.f_itemExists(lRow, piSelectFields, ",") Then
                        iCol = iCol + 1
                        oVal = rs.Fields(lRow)
                        dr(iCol) = oVal
                    End If
                Next
                dt.Rows.Add(dr)
                rs.moveNext()

                i = i + 1
            Loop
            '将datatable绑定到DataGrid

            With g
                .HeaderStyle.BackColor = Drawing.Color.FromName(Application("thBgColor"))

                .DataSource = dt
                .PageSize = PageSize

                Call .DataBind()

                ' Marks the sorted header from the same ViewState string that dataGridSort
                ' maintains.
                If .AllowSorting Then publicCls.setGridHeaderText(g, ViewState("sort" & g.ID))

                .Attributes.Add("style", "border:1px;margin-top: 20px;margin-bottom: 10px;border-top:1px #666 solid;border-right:1px #666 solid;border-left:1px #666 solid;")
            End With

        Catch exp As System.Xml.XmlException
            ' For XML errors, the exception's line number is passed as the error number.
            errWindow.errDebug(Me, exp.LineNumber, exp.Message, True)
            lblRecordNum.Text = 0
            ViewState("PageCount") = 1
            ViewState("CurrentPageIndex") = 0
            ShowButton()
            Return
        Catch exp As Exception
            errWindow.errDebug(Me, -3001, exp.Message, True)
            lblRecordNum.Text = 0
            ViewState("PageCount") = 1
            ViewState("CurrentPageIndex") = 0
            ShowButton()
            Return
        End Try
        ShowButton()
        ' The description is rebuilt here so it shows the count from this query.
        mlNum = lngTopOrder
        msdesc = PubWeb.rmFunc(mRm.GetString("S00419"), mlNum.ToString)   '本短名卡共找到'" & mlNum & "'个卡片。"

        Dim sHidCols As String = ""
        '根据标明隐藏列的字段的屏布尔值来添加隐藏列
        For i = 1 To a_oList.CountListFld()
            If a_oList.ListFld(i).Hidden Then Call PubWeb.f_appItemToList(i, sHidCols, ",", True)
        Next
        If Not String.IsNullOrEmpty(sHidCols) Then
            ESVbPub.setGridHiddenCols(g, sHidCols, 0, True)
        End If
    End Sub

    ''' <summary>
    ''' Builds the startup script saved in ViewState("arrFill"): for each "source-&gt;target" pair
    ''' in f.ListFill, it records the grid column of the source list field and the sheet cell of the
    ''' target field, together with the table style, TabNum and other client values.
    ''' </summary>
    Private Sub MakeArrFill()


        Dim lCol As Integer
        Dim lRow As Integer

        Dim sVName, fldArrs() As String
        Dim hsFldIndex, itm, itms As Hashtable
        Dim pArrs As ArrayList = New ArrayList   'para array
        Dim rtf As Xml.XmlElement

        Dim sKey As String, sStyle As String
        Dim rline As Integer = Request.QueryString("r")         'row
        Dim cline As Integer = Request.QueryString("c") 'col
        Dim lTabStyle As Integer


        '得到list的拼单元格设置串
        Dim sFill As String = f.ListFill
        ' With no ListFill, the first isReturnText list field is mapped to this field, or the
        ' first list field if none is flagged. The result is written back to f.ListFill.
        If Len(sFill) = 0 Then
            For I As Integer = 1 To a_oList.CountListFld()
                If a_oList.ListFld(I).isReturnText Then
                    sFill = a_oList.ListFld(I).FldId & "->" & f.Id
                    Exit For
                End If
            Next
            If Len(sFill) = 0 Then
                sFill = a_oList.ListFld(1).FldId & "->" & f.Id
            End If

            f.ListFill = sFill
        End If

        ' Maps each list field id, as text, to its 1-based list position for fmColInGrid.
        ' Hashtable.Add throws if a FldId appears twice, and BaseType 6 positions are added to
        ' PicCols.
        Dim hsFldNumIndex As New Hashtable
        Dim PicCols As String = ""
        For I As Integer = 1 To a_oList.CountListFld()
            With a_oList.ListFld(I)
                hsFldNumIndex.Add(.FldId.ToString(), I)
                If .BaseType = 6 Then
                    PubWeb.f_appItemToList(I, PicCols, ",", True)
                End If
            End With
        Next
        'PicCols 经过客户端处理，可以去除图片字段以及转行符
        Me.ViewState("PicCols") = PicCols
        '用字段填充单元格
        fldArrs = sFill.Split(",")
        '得到单元格的位置
        For I As Integer = 0 To UBound(fldArrs)
            ' sVName is the source list field id, and sKey is the target template field id.
            sVName = Split(fldArrs(I), "->")(0)
            sKey = Split(fldArrs(I), "->")(1)
            '添加一个
            Call PubWeb.f_appItemToList(sKey, msFillFlds, ",", True)

            '将标签位置返回出来
            If Not m_bCallByTodoBatch Then
                rtf = moTpRoot.SelectSingleNode("ts/t/f[@i=" & sKey & "]")
                ' A target missing from the template adds no entry for this pair.
                If rtf Is Nothing Then
                    Continue For
                End If
                ' The cell starts at the target's r1/c1, then takes the clicked row and/or column
                ' by table style. For example, style 2 with r1=3, c1=7 and clicked row 12 gives
                ' cell (12, 7); style 4 with HeadMark 0 takes both the clicked row and column.
                lRow = rtf.GetAttribute("r1")       '字段所在sheet的位置
                lCol = rtf.GetAttribute("c1")
                Select Case t.style
                    Case 2    '如果返回值放在同行，
                        lRow = rline
                    Case 3
                        lCol = cline
                    Case 4
                        If f.HeadMark = 1 Then
                            lRow = rline
                        ElseIf f.HeadMark = 2 Then
                            lCol = cline
                        Else
                            lRow = rline
                            lCol = cline
                        End If
                End Select
            End If

            itm = New Hashtable
            itm.Add("t", f.SheetId - 1)
            itm.Add("r", lRow)
            itm.Add("c", lCol)
            itm.Add("fmColInGrid", hsFldNumIndex(sVName.ToString()))
            itm.Add("v", "")
            itm.Add("txt", "")
            itm.Add("bt", If(rtf Is Nothing, "", rtf.GetAttribute("bt")))
            itm.Add("src", "")
            itm.Add("picNo", "")
            itm.Add("fld", sKey)
            If Not m_bCallByTodoBatch Then
                '增加单元格对象属性
                itm.Add("val", thisBookData.ArrV(f.SheetId - 1)(lRow)(lCol).item("v"))
            End If
            '应增加对应的回带字段
            itm.Add("rtfid", sKey.ToString())
            pArrs.Add(itm)
        Next

        '得到表Style
        If t.style <> 4 Then
            lTabStyle = t.style - 1
        Else
            If f.HeadMark = 0 Then
                lTabStyle = 1
            Else
                lTabStyle = f.HeadMark
            End If
        End If

        '创建JSON，只传输这两个数据过去
        sVName = "var maFillFld=eval(""" + JsonTools.toJson(pArrs, True) + """);"
        sVName = sVName & "var miTabStyle=" & lTabStyle & ";var miTabNum=" + (ViewState("TabNum")).ToString() + ";"

        sVName = sVName & "var fillFlds=""" + msFillFlds + """;"
        sVName = sVName & "initDtGrid('dtGrid'," & lTabStyle & "," & ViewState("isMultiSel").ToString.ToLower & ");"
        sVName = sVName & "ESWeb.res[""00425""] = '" & mRm.GetString("S00425") & "';"
        ' The list name and book key are JavaScript-string-encoded because they go inside quoted
        ' script literals.
        sVName = sVName & "m_sTName='" & System.Web.HttpUtility.JavaScriptStringEncode(Convert.ToString(ViewState("name"))) & "';"   '传标签名的参数
        sVName = sVName & "m_sKK='" & System.Web.HttpUtility.JavaScriptStringEncode(Convert.ToString(ViewState("thisBookKey"))) & "';"

        ' Page_Load registers this string on every request, including postbacks.
        ViewState("arrFill") = sVName

        itm = Nothing
        pArrs = Nothing
        rtf = Nothing
    End Sub

    '根据需要，增加查询条件的操作
    Private Sub addSearch(ByVal iNum As Integer, Optional ByVal iStart As Integer = 0)
    End Sub

    ''' <summary>
    ''' Builds a hashtable of list field names keyed "s&lt;FldId&gt;_&lt;BaseType&gt;" for BaseType
    ''' 2 and "i&lt;FldId&gt;_&lt;BaseType&gt;" otherwise; for example, FldId 7 with BaseType 2
    ''' gives "s7_2". setOpDll reads the same "s" prefix.
    ''' </summary>
    Private Function setSearchDll() As Boolean
        '获取list的定义列表	

        If Not GetListObj() Then
            Return False
        End If
        Dim it As Hashtable, i As Integer, iNum As Integer

        it = New Hashtable
        For i = 1 To a_oList.CountListFld()
            With a_oList.ListFld(i)
                If .BaseType = 2 Then
                    it.Add("s" & .FldId & "_" & .BaseType, .FldName)
                Else
                    it.Add("i" & .FldId & "_" & .BaseType, .FldName)
                End If

            End With
        Next

        iNum = moSName.Count
        iNum = ViewState("SearchNum")
        it = Nothing
    End Function

    ''' <summary>
    ''' An "s"-prefixed selected value gets the resource text S00073 and "="; any other value gets
    ''' =, &gt;, &gt;=, &lt; and &lt;=.
    ''' </summary>
    Private Sub setOpDll(ByVal iIndex As Integer)
        Dim arr As New ArrayList
        If moSName.Item(iIndex).SelectedItem.Value.StartsWith("s") Then
            arr.Add(mRm.GetString("S00073"))     '包含
            arr.Add("=")
        Else
            arr.Add("=")
            arr.Add(">")
            arr.Add(">=")
            arr.Add("<")
            arr.Add("<=")
        End If

        moSOp.Item(iIndex).DataSource = arr
        moSOp.Item(iIndex).DataBind()
        arr = Nothing
    End Sub

    Private Sub dropDownList_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Mid from the eleventh character takes the numeric suffix of the dropdown ID, which then
        ' becomes the search row index.
        Dim ID As Object = Mid((CType(sender, WebControls.DropDownList)).ID, 11)
        setOpDll(ID)
    End Sub
    ''' <summary>
    ''' Counts empty value boxes and adds one search row when at most 2 are empty; for example, 5
    ''' rows with 2 empty raise SearchNum by 1.
    ''' </summary>
    Private Sub textBox_Changed(ByVal sender As Object, ByVal e As EventArgs)
        Dim I As Integer
        Dim emptyCount As Integer = 0
        For I = 0 To moSName.Count - 1
            If moSValue.Item(I).Text = "" Then emptyCount += 1
        Next
        If emptyCount <= 2 Then ViewState("SearchNum") += 1
    End Sub

    Private Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender

    End Sub

    ''' <summary>
    ''' Single-select hides column 0. Multi-select puts a select-all checkbox in items with index
    ''' -1, which DataGrid uses for non-data items such as the header, and a checkbox in each data
    ''' row. Data cells then get a v attribute when empty, and picture columns get image links.
    ''' </summary>
    Private Sub dtGrid_ItemDataBound(sender As Object, e As WebControls.DataGridItemEventArgs) Handles dtGrid.ItemDataBound
        If Not ViewState("isMultiSel") Then
            e.Item.Cells(0).Attributes("style") = "display:none;"
        Else
            If e.Item.ItemIndex = -1 Then
                e.Item.Cells(0).Controls.Clear()
                e.Item.Cells(0).Controls.Add(New LiteralControl("<input type='checkbox' id='chkAll'/>&nbsp;全选"))
            ElseIf e.Item.ItemIndex >= 0 Then
                e.Item.Cells(0).Controls.Add(New LiteralControl("<input type='checkbox' onclick='this.checked=!this.checked'/>"))
                e.Item.Cells(0).Attributes("style") = " text-align:center; width:50px;"
            End If
        End If
        '需要增加数据
        If e.Item.ItemType = WebControls.ListItemType.Item Or e.Item.ItemType = WebControls.ListItemType.AlternatingItem Or e.Item.ItemType = WebControls.ListItemType.SelectedItem Then

            Dim I As Integer
            Dim pgCol As System.Web.UI.WebControls.TableCell, sVal As String
            Dim lVal As Object, sGrpFlds As String, sPicCols As String
            '老工作表（按定义）返回时需按显示内容返回
            sPicCols = ViewState("PicCols")
            For I = 0 To e.Item.Cells.Count - 1
                pgCol = e.Item.Cells(I)
                '判断内容是否为空格
                sVal = pgCol.Text
                If Len(sVal) > 0 Then
                    ' A cell whose text starts with a space gets white-space:pre.
                    If Left(sVal, 1) = " " Then
                        pgCol.Attributes("style") = "white-space:pre;"
                    End If
                End If

                If IsDBNull(e.Item.DataItem(I)) Then
                    pgCol.Attributes.Add("v", "")
                ElseIf e.Item.DataItem(I).ToString = "" Then
                    pgCol.Attributes.Add("v", "")
                End If
                '设置Grid整个数据值不能填充入，否则在分页的时候，返回主页面会出现审批意见乱码问题
                If Not String.IsNullOrEmpty(sPicCols) Then
                    ' PicCols holds the BaseType 6 list positions from MakeArrFill, compared here
                    ' against the cell index.
                    If PubWeb.f_itemExists(I, sPicCols, ",") Then
                        If Not IsDBNull(e.Item.DataItem(I)) Then
                            If Not e.Item.DataItem(I).ToString = "" Then
                                sVal = e.Item.DataItem(I)
                                ' An unloaded picture cell gets picNo, picLoaded=0 and a link
                                ' calling GetImageAndShow; a cell already marked picLoaded=1 links
                                ' to its src attribute.
                                If pgCol.Attributes("picLoaded") = "1" Then
                                    pgCol.Controls.Add(New LiteralControl("<a href='" & pgCol.Attributes("src") & "'>" & sVal & "</a>"))
                                Else
                                    pgCol.Attributes.Add("v", "")
                                    pgCol.Attributes.Add("picNo", sVal)
                                    pgCol.Attributes.Add("picLoaded", "0")
                                    pgCol.Controls.Add(New LiteralControl("<a href='#' onclick='javascript:GetImageAndShow(event)'>" & sVal & "</a>"))
                                End If
                            End If
                        End If
                    End If
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Loads the list once per request, by type 2 and the list name from ViewState; later calls in
    ''' the same request reuse it. On failure it reports and returns False.
    ''' </summary>
    Private Function GetListObj() As Boolean
        If a_oList Is Nothing Then
            a_oList = New ESCore.ESStdList
            a_oList.conn(thisConn.m_state)
            If Not a_oList.GetOne(2, ViewState("name")) Then
                errWindow.errDebug(Me, a_oList.errNumber - vbObjectError, a_oList.errDescription, True)
                Return False
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' Non-numeric text becomes 2000, and anything below 16 becomes 16. For example, "abc" gives
    ''' 2000 and "5" gives 16; the page then returns to the first page.
    ''' </summary>
    Private Sub txtPageSize_TextChanged(sender As Object, e As EventArgs) Handles txtPageSize.TextChanged
        If Not IsNumeric(txtPageSize.Text) Then
            txtPageSize.Text = 2000 '默认显示的页面个数
        End If
        If txtPageSize.Text < 16 Then txtPageSize.Text = 16
        ViewState("CurrentPageIndex") = 0
        setdbgrid()
    End Sub
    ''' <summary>
    ''' Fills the tree view in one of three ways: from grouped query rows when the list hasGrp; from
    ''' a standard tree when GrpType is 2; otherwise the search and image cells are hidden.
    ''' </summary>
    Private Sub BuildTree()
        Dim rs As ESCommon.IRecordset
        Dim rsNode As New System.Web.UI.WebControls.TreeNode, sParentNode As String
        Dim Hash As New Hashtable, Sign As Boolean, lRow As Long, lCol As Long, sKey As String, sFKey As String, sVal As String
        Dim oFld As ESCore.CESType_ListFld, sKeyFldId As Long, sTreeId As Long
        Dim ret As Boolean
        If a_oList.hasGrp Then
            rs = a_oList.ExecuteGrp(ViewState("ExpSpec"), 0, 0, Nothing, thisBook.RtId, thisBook.kk, thisConn.localDBKey, "")
            If a_oList.errNumber <> 0 Then
                errWindow.errDebug(Me, a_oList.errNumber - vbObjectError, a_oList.errDescription, True)
            End If
            Using rsWrap As New EsComWrapper(rs)
                If a_oList.CountListFld = 0 Or rs.RowCount = 0 Then
                    tv.Nodes.Add(New System.Web.UI.WebControls.TreeNode(mRm.GetString("S00107"), mRm.GetString("S00107")))      '空
                    Return
                End If
                For I As Integer = 1 To a_oList.CountListFld
                    If a_oList.ListFld(I).isGrp Then
                        ' m_sFld collects the 1-based positions of the group fields, and sVal
                        ' collects their display names in the same order.
                        ViewState("m_sFld") = IIf(ViewState("m_sFld") = "", I.ToString, ViewState("m_sFld") & "," & I.ToString)
                        sVal = IIf(sVal = "", a_oList.ListFld(I).dispName, sVal & "," & a_oList.ListFld(I).dispName)
                    End If
                Next

                If sVal = "" Then Return

                ' Each row builds a key path from the S00107 root text, adding "\value" per group
                ' column, or the bare column index when the value is empty. For example, Sales and
                ' East give "<root>\Sales", then "<root>\Sales\East", each linked to the previous
                ' key.
                For lRow = 0 To rs.RowCount - 1
                    sKey = mRm.GetString("S00107")    '空
                    sFKey = mRm.GetString("S00107")    '空
                    '取级别高的字段的值
                    For lCol = 0 To rs.FieldCount - 1
                        ' Wrapping both strings in commas ensures a field name matches only a
                        ' whole display name.
                        If InStr("," & sVal & ",", "," & rs.FieldName(lCol) & ",") > 0 Then
                            If rs.RowFields(lRow, lCol).ToString = "" Then
                                sKey = sKey & lCol
                            Else
                                sKey = sKey & "\" & rs.RowFields(lRow, lCol).ToString
                            End If
                            Call BuildData(Hash, sKey, sFKey, rs.RowFields(lRow, lCol))
                            sFKey = sKey
                        End If
                    Next
                Next
            End Using
            showTree(tv.Nodes, Hash, mRm.GetString("S00107"))

        Else
            If a_oList.GrpType = 2 Then
                ViewState("GrpOther") = True
                tv.Visible = True
                For lCol = 1 To a_oList.CountListFld
                    oFld = a_oList.ListFld(lCol)
                    With oFld
                        ' The first list field with a nonzero TreeId wins. Display becomes True
                        ' when TreeFldId is 0, so getValue then uses node text instead of keys.
                        If .TreeId <> 0 Then
                            mlTreeId = .TreeId
                            ViewState("Display") = (.TreeFldId = 0)
                            ViewState("ListFldId") = .FldId
                            Exit For
                        End If
                    End With
                Next

                BuildStdTreeGrp()
            Else
                tdSearch.Visible = False
                tdImg.Visible = False
                Return
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads the tree definition for mlTreeId, builds its local table "Tree_&lt;Id&gt;", and reads
    ''' its k, v and fk rows into nodes keyed "N" &amp; k. For example, k=5 with an empty fk goes
    ''' under the root, and k=9 with fk=5 goes under "N5". Load failures are raised with Err.Raise.
    ''' </summary>
    Private Sub BuildStdTreeGrp()
        Dim rs As ESCommon.IRecordset
        Dim oDBPub As New ESCommon.DBPub
        Dim ColKeyTab(0) As ESCommon.CESType_dbCol
        '
        Dim Hash As New Hashtable, oTreeDef As ESCore.ESStdTree
        Dim lRow As Long

        oTreeDef = New ESCore.ESStdTree
        oTreeDef.conn(thisConn.m_state)
        If Not oTreeDef.GetOne(1, mlTreeId) Then
            Err.Raise(oTreeDef.errNumber, , oTreeDef.errDescription)
        End If

        If oTreeDef.style = 0 Then
            ViewState("Display") = True
        End If

        Dim oDba As ESCommon.IDBAccessor = thisConn.localDba
        Dim rsLocal As ESCommon.IRecordset
        If Not oTreeDef.CreateLocalData(thisConn.localDBKey, oDba, 0, rsLocal) Then
            Err.Raise(oTreeDef.errNumber, , oTreeDef.errDescription)
        End If
        ' The empty block only disposes the recordset returned by CreateLocalData.
        Using rsLocalWrap As New EsComWrapper(rsLocal)
        End Using

        rs = oDba.SelectTable("Tree_" & oTreeDef.Id, "k,v,fk", ColKeyTab, Nothing, "", "", 0, 0, False)
        Using rsWrap As New EsComWrapper(rs)
            If rs.EOF Then Return   '如果这棵树里面没有一个值,

            Dim sKey As String = "N", sFKey As String = "N", sVal As String

            ' The loop runs RowCount times and reads the current row, with moveNext advancing
            ' after each node.
            For lRow = 0 To rs.RowCount - 1


                sKey = "N" & rs.Fields("k")
                sFKey = rs.Fields("fk")

                If sFKey = "" Then
                    sFKey = mRm.GetString("S00107")    '空
                Else
                    sFKey = "N" & sFKey
                End If
                sVal = rs.Fields("v")

                Call BuildData(Hash, sKey, sFKey, sVal)
                rs.moveNext()
            Next
        End Using

        showTree(tv.Nodes, Hash, mRm.GetString("S00107")) '空

    End Sub

    ''' <summary>
    ''' Links sKey under sFKey, first adding an empty entry for any key not yet in the table. If
    ''' both keys existed and sKey already has a parent, nothing changes, so a group path repeated
    ''' across rows is added once.
    ''' </summary>
    Private Sub BuildData(ByRef oHash As Hashtable, ByVal sKey As String, ByVal sFKey As String, ByVal sText As String)
        Dim myKey As Boolean, myFKey As Boolean, pNodeVal As nodeValue
        Dim nodeVal As nodeValue

        myKey = True : myFKey = True
        If Not oHash.ContainsKey(sKey) Then oHash.Add(sKey, New nodeValue) : myKey = False
        If Not oHash.ContainsKey(sFKey) Then oHash.Add(sFKey, New nodeValue) : myFKey = False
        If myKey And myFKey AndAlso CType(oHash.Item(sKey), nodeValue).parent <> "" Then Return

        nodeVal = CType(oHash.Item(sKey), nodeValue)
        nodeVal.parent = sFKey
        nodeVal.text = sText

        pNodeVal = CType(oHash.Item(sFKey), nodeValue)
        If pNodeVal.children Is Nothing Then
            ' The children array grows by one per link, so children are shown in the order they
            ' were first seen.
            ReDim pNodeVal.children(0)
        Else
            ReDim Preserve pNodeVal.children(UBound(pNodeVal.children) + 1)
        End If
        pNodeVal.children(UBound(pNodeVal.children)) = sKey

        ' Both changed entries are stored back under their keys.
        oHash(sKey) = nodeVal
        oHash(sFKey) = pNodeVal

    End Sub
    ''' <summary>
    ''' Adds the entry for oRootKey and then its children, depth-first. Every node except the S00107
    ''' root starts collapsed, and each Value keeps the hashtable key that tv_SelectedNodeChanged
    ''' and getValue later parse.
    ''' </summary>
    Public Sub showTree(ByVal nodes As System.Web.UI.WebControls.TreeNodeCollection, ByRef oNodes As Hashtable, ByVal oRootKey As String)
        Dim nd As System.Web.UI.WebControls.TreeNode, sCd As String
        If Not oNodes.ContainsKey(oRootKey) Then Return
        nd = New System.Web.UI.WebControls.TreeNode()
        With CType(oNodes.Item(oRootKey), nodeValue)
            If oRootKey <> mRm.GetString("S00107") Then nd.Expanded = False
            nd.Text = .text
            nd.Value = oRootKey

            nodes.Add(nd)

            If .children IsNot Nothing Then
                For Each sCd In .children
                    showTree(nd.ChildNodes, oNodes, sCd) '递归查找叶子节点
                Next
            End If
        End With
    End Sub

    Protected Sub btnSearch_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSearch.Click
        '累加搜索条件
        ViewState("filter") = Session("filter")
        ViewState("CurrentPageIndex") = 0
        setdbgrid()
        Return
    End Sub
    Dim msStdFilter As String

    ''' <summary>
    ''' Set by BuildTree and read by BuildStdTreeGrp within the same request.
    ''' </summary>
    Private mlTreeId As Integer
    ''' <summary>
    ''' In group mode, walks up from the selected node and adds one cond per level, matching the
    ''' group field's RealName to the node text. In standard-tree mode, builds one cond whose v1
    ''' holds the selected node's values and those of its descendants. Either way the grid requeries
    ''' from page 1.
    ''' </summary>
    Protected Sub tv_SelectedNodeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles tv.SelectedNodeChanged
        Dim nd As System.Web.UI.WebControls.TreeNode
        Dim xFilter As New Xml.XmlDocument
        nd = New System.Web.UI.WebControls.TreeNode
        nd = tv.SelectedNode
        If Not ViewState("GrpOther") Then
            If Not GetListObj() Then
                Return
            End If

            Dim conds As Xml.XmlElement, cond As Xml.XmlElement, aFld As String(), bVal As String()
            conds = xFilter.CreateElement("conds")
            aFld = Split(ViewState("m_sFld"), ",")
            bVal = Split(nd.Value, "\")
            ' The level count comes from the backslashes in the key path. For example,
            ' "<root>\Sales\East" splits into 3 parts, so i starts at 1: East matches aFld(1),
            ' then Sales matches aFld(0).
            Dim i As Integer = UBound(bVal) - 1
            If (ViewState("m_sFld") <> "") And (i > -1) Then
                ' The walk also stops when a node's text equals the S00470 resource text.
                Do While nd.Text <> mRm.GetString("S00470")    '所有
                    If i = -1 Then Exit Do
                    cond = xFilter.CreateElement("cond")
                    With cond
                        .SetAttribute("f", a_oList.ListFld(CLng(aFld(i))).RealName)
                        .SetAttribute("op", "=")
                        .SetAttribute("v", nd.Text)
                    End With
                    conds.AppendChild(cond)
                    nd = nd.Parent
                    i = i - 1
                Loop
            End If
            If conds.ChildNodes.Count > 0 Then
                ViewState("sGrpFilter") = conds.OuterXml
            Else
                ViewState("sGrpFilter") = ""
            End If
        Else
            Dim itm As Xml.XmlElement, sFilterTemp As String
            msStdFilter = ""

            ' Selecting the root leaves msStdFilter empty, which removes the tree filter.
            If nd.Value <> mRm.GetString("S00107") Then    '树必须全部展开才可以检索，否则检索的值张类型就不对，因为有的是上一层的，有的是下一层的
                getValue(sFilterTemp, nd)
                Dim filter As Xml.XmlElement
                filter = xFilter.CreateElement("filter")
                filter.SetAttribute("op", "and")

                '一个节点
                itm = xFilter.CreateElement("cond")
                filter.AppendChild(itm)
                With itm
                    .SetAttribute("op", 1)
                    .SetAttribute("op1", "=")
                    .SetAttribute("v1", sFilterTemp)
                    .SetAttribute("rtfId", ViewState("ListFldId"))  '值的字段Id
                    .SetAttribute("v2", "")
                    .SetAttribute("itemData", "")

                End With
                If filter.HasChildNodes Then msStdFilter = filter.OuterXml
            End If
            ViewState("msStdFilter") = msStdFilter
        End If
        ViewState("CurrentPageIndex") = 0
        setdbgrid()
        Return
    End Sub

    ''' <summary>
    ''' Appends values in preorder, space-separated: the node text when Display is True, otherwise
    ''' the key without its leading "N". For example, N5 with children N9 and N12 appends 5, then 9,
    ''' then 12.
    ''' </summary>
    Private Sub getValue(ByRef v As String, ByVal Node As System.Web.UI.WebControls.TreeNode)
        Dim n As System.Web.UI.WebControls.TreeNode, i As Integer, sVal As String

        If ViewState("Display") Then
            sVal = Node.Text
        Else
            sVal = Mid(Node.Value, 2)
        End If
        PubWeb.f_appItemToList(sVal, v, " ", True)

        If Node.ChildNodes.Count = 0 Then Return

        For i = 0 To Node.ChildNodes.Count - 1
            n = Node.ChildNodes.Item(i)
            If n IsNot Nothing Then
                Call getValue(v, n)
            End If
        Next
    End Sub
End Class
