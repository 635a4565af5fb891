Imports System.Web.UI.WebControls
Imports Xml = System.Xml

Public Class Scratch
    Inherits ESBasePage

    ''' <summary>
    ''' The book entry looked up in the session table under the view-state key. It stays Nothing
    ''' when the page is opened without a key, and then thisBook is built from the rtId query value
    ''' alone.
    ''' </summary>
    Private thisBookData As BookData
    Private thisBook As BookProp

    ''' <summary>
    ''' The session's "bookDatas" table, loaded in Page_Init1 and indexed in Page_Load by the book
    ''' key kept in ViewState.
    ''' </summary>
    Private mhBookDatas As Hashtable
    ''' <summary>
    ''' Row data joined to the session by inc.mainfunc.joinClnArrvToSession; getParasD passes it to
    ''' Rules.getTreeParams to evaluate parameter expressions.
    ''' </summary>
    Private moArrv As ArrayList

    ''' <summary>
    ''' One row of the Tree_&lt;id&gt; work table: k is the node key, v is the display text and fk
    ''' is the parent's key (empty for a root). showTree and AddTreeNode use it to build the visible
    ''' tree.
    ''' </summary>
    Public Structure NodeV
        Dim k As String
        Dim v As String
        Dim fk As String
    End Structure
    Private msValue As String, msTreeName As String

    Private msRtfId As String = ""
    Private msParas As String = ""
    Private msTaskName As String = ""

    Private bIsMultiSel As Boolean = False
    Private bIsLeafOnly As Boolean = True

    ''' <summary>
    ''' Count set by whichever fill routine ran. If it stays zero, Page_Load clears the text box and
    ''' disables OK instead of drawing the tree.
    ''' </summary>
    Private m_lNodeCount As Long

    ''' <summary>
    ''' The decrypted template XML of the book, loaded only when a book key is present. moTpRoot
    ''' stays Nothing otherwise, and getSpecAttForPopupTree then returns without changing anything.
    ''' </summary>
    Dim moTpXml As New Xml.XmlDocument
    Dim moTpRoot As Xml.XmlElement
    ''' <summary>
    ''' Used only as the owner document when getParasD creates the d/t/r/f elements it sends to the
    ''' local database.
    ''' </summary>
    Dim moRcXml As New Xml.XmlDocument
    ''' <summary>
    ''' Row and column of the cell being edited, taken from the query string. They give the start
    ''' row and column for maxSelNum and the x/y of the first parameter row.
    ''' </summary>
    Dim r, c As Long

    ''' <summary>
    ''' True while a book key is present. It decides whether session row data and the template XML
    ''' are loaded.
    ''' </summary>
    Dim isAddReport As Boolean = True

    Protected Sub Page_Init1(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        mhBookDatas = Session.Item("bookDatas")
        btnOK.Text = mRm.GetString("S00098")
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim oRtfTab As ESCore.ESxlTable
        Dim oRtfFld As ESCore.ESxlField
        Dim oRtfTabs As ESCore.ESxlTables
        Dim sSql As String
        Dim bIsTard As ESCore.ESStdTree

        If Not (mRm Is Nothing) Then
            Me.Page.DataBind()
        End If
        If (Session("conn") Is Nothing) Then
            errWindow.errDebug(Me, _
                    3859, mRm.GetString("S00272"), True)
            Exit Sub
        End If
        Try
            If Not IsPostBack() Then
                ' The key is read from the query string only on the first request. Postbacks reuse
                ' the value saved in ViewState, so the same book entry is found again.
                ViewState("thisBookKey") = Request.QueryString("k")
            End If
            If ViewState("thisBookKey") = "" Then
                isAddReport = False
                thisBook = New BookProp With {.RtId = Request.QueryString("rtId")}
            Else
                thisBookData = mhBookDatas.Item(ViewState("thisBookKey"))
                thisBook = thisBookData.thisBook
            End If
            If isAddReport Then
                Try
                    moArrv = inc.mainfunc.joinClnArrvToSession(Request.QueryString("data"), _
                        Me.Page, ViewState("thisBookKey"), True)
                Catch ex As Exception
                    Throw
                End Try
            End If
            msTreeName = Request.QueryString("treeName")
            msValue = Request.QueryString("value")
            msParas = Request.QueryString("paras") '2010-9-4 增加参数

            TextBox1.Text = msValue
            txtOldValue.Value = msValue

            msRtfId = Request.QueryString("id")
            r = Request.QueryString("r")
            c = Request.QueryString("c")
            bIsTard = New ESCore.ESStdTree
            bIsTard.conn(thisConn.m_state)
            ' Looks the tree definition up by name (selector 2). On failure the error is shown,
            ' the client-side cancel runs, and no table work is done.
            If Not bIsTard.GetOne(2, msTreeName) Then
                errWindow.errDebug(Me, _
                        bIsTard.errNumber - &H80040200, bIsTard.errDescription, True)
                bIsTard = Nothing
                doCancel()
                Exit Sub
            End If

            ' Each tree definition has its own work table, Tree_<id>. It is created on first use
            ' and emptied on every request, so it only ever holds the rows of the current load.
            sSql = "create table if not exists Tree_" & bIsTard.Id & " ("
            sSql = sSql & "id int not null,"
            sSql = sSql & "k nvarchar(50) not null,"
            sSql = sSql & "v nvarchar(50) not null,"
            sSql = sSql & "fk nvarchar(50) null,"
            sSql = sSql & "flag int DEFAULT 0 not null,"
            sSql = sSql & "primary key(id)"
            sSql = sSql & ");"
            thisConn.conn.Execute(sSql)

            ' This delete runs before TreeData2Local opens its transaction, so a later rollback
            ' leaves the table empty rather than restoring old rows.
            sSql = "delete from Tree_" & bIsTard.Id
            thisConn.conn.Execute(sSql)

            oRtfTabs = New ESCore.ESxlTables
            oRtfTabs.connect(thisConn.m_state, thisConn.conn)
            If ViewState("thisBookKey") = "" Then
                oRtfTabs.GetAll(thisBook.RtId)
            Else
                oRtfTabs.GetAll(thisBook.RtId, thisConn.localDBKey)
            End If
            Dim dtree_type As Integer = 0
            ' Searches every table of the book for the field "F"+id and stops at the first table
            ' that has it. oRtfTab is left pointing at that table and is passed on to
            ' TreeData2Local.
            For Each oRtfTab In oRtfTabs
                oRtfFld = oRtfTab.Fields.Item("F" & msRtfId)
                If Not oRtfFld Is Nothing Then
                    Exit For
                End If
            Next
            ' A field set up as an embedded tree is switched to the pop-up tree type before its
            ' data is fetched.
            If Not oRtfFld Is Nothing AndAlso oRtfFld.stdType = ESCore.CESEnum_StdType.ESS_TREEWEB_CTRL_TREE_ Then
                EsWebCore.SetFldStdInfoOnDynamic(oRtfFld, msTreeName, ESCore.CESEnum_StdType.ESS_TREEWEB_CTRL_POPTREE_)
            End If
            If Not oRtfFld Is Nothing Then
                ' treeSeparateFill selects the tree mode that initTree receives as dtree_type.
                ' Only mode 1 reads fill style and selection limits from the template.
                If oRtfFld.treeSeparateFill Then
                    dtree_type = 1
                Else
                    dtree_type = 0
                End If
            End If
            If isAddReport Then
                Dim sTpXml As String
                sTpXml = PubWeb.Decrypt(thisBookData.TpXml, PubWeb.esSec_op.Tpxml)
                moTpXml.LoadXml(sTpXml)
                moTpRoot = moTpXml.DocumentElement
            End If
            '获取树的根节点
            If Not TreeData2Local(bIsTard, oRtfTab, oRtfFld, oRtfTabs) Then
                bIsTard = Nothing
                doCancel()
                Exit Sub
            End If
            Dim isModi As Long
            ' mia decides whether the user may type into the text box. When it is false, the value
            ' can only come from the tree.
            isModi = IIf(bIsTard.mia, 1, 0)    '用于获取该树是否可被修改
            bIsMultiSel = bIsTard.multiSelect  '树是否多选
            bIsLeafOnly = bIsTard.leafOnly   '  树是否只返回叶子节点
            TextBox1.ReadOnly = isModi = 0 '如果不可被修改，则文本框为不可修改状态
            '获取查询参数
            Dim fillStyle As Integer = 0
            Dim maxSelNum As Long = 0
            If dtree_type = 1 Then
                getSpecAttForPopupTree(bIsTard, fillStyle, maxSelNum)
            End If
            Dim szJs As String = ""
            szJs = "<script type='text/javascript' language='javascript'>"
            ' Builds a call such as initTree(true,false,0,0,0,'12'): leaf-only, multi-select, fill
            ' style, tree mode, selection limit and the JavaScript-encoded field id, in that
            ' order.
            szJs = szJs & " initTree(" + bIsLeafOnly.ToString.ToLower + "," + bIsMultiSel.ToString.ToLower
            szJs = szJs + "," + fillStyle.ToString
            szJs = szJs & "," & dtree_type
            szJs = szJs + "," + maxSelNum.ToString
            szJs = szJs + ",'" + System.Web.HttpUtility.JavaScriptStringEncode(msRtfId.ToString) + "'"
            szJs = szJs + ");"
            szJs = szJs + "</script>"
            Page.ClientScript.RegisterStartupScript(Me.GetType(), "initScript", szJs)
            ' The startup script is registered before this check, so the client tree is still
            ' initialised when there are no nodes. Only the text box and the OK button are
            ' changed.
            If m_lNodeCount = 0 Then
                TextBox1.Text = ""
                btnOK.Enabled = False
                Exit Sub
            End If
            showTree(bIsTard)
        Catch err As System.Runtime.InteropServices.COMException
            errWindow.errDebug(Me, _
                        err.ErrorCode, _
                        err.TargetSite.DeclaringType.FullName & "." & err.TargetSite.Name & ": " & err.Message, _
                        True)
            doCancel()
        Catch ex As Exception
            errWindow.errDebug(Me, -172, ex.Message, True)
            doCancel()
        End Try
    End Sub

    ''' <summary>
    ''' Fills Tree_&lt;id&gt; for the tree. Fixed value sets are copied directly; data-source trees
    ''' are queried and then converted by the style-specific creLocalRs_* routine. All inserts share
    ''' one transaction.
    ''' </summary>
    Private Function TreeData2Local(ByRef oTree As ESCore.ESStdTree, _
                ByRef t As ESCore.ESxlTable, ByRef f As ESCore.ESxlField, ByRef oTabs As ESCore.ESxlTables) As Boolean
        Dim oRs As ESCommon.IRecordset
        Try
            Dim oValSet As ESCore.CESType_StdDs
            thisConn.conn.BeginTrans()
            '加入合法性验证
            oValSet = oTree.ds
            ' dsType 1 means the nodes come from a query. Any other value means they come from the
            ' tree's own value set.
            If oValSet.dsType <> 1 Then
                TreeData2Local_valSet(oTree)
            Else
                If GetRsOfTree(oTree, t, f, oTabs, oRs) = False Then
                    Return False
                End If
                Select Case oTree.style
                    Case ESCore.CESEnum_TreeStyle.ESS_TREEWEB_CTRL_LOGIC_TREE_
                        '去掉根节点
                        creLocalRs_0(oTree, oRs)
                    Case ESCore.CESEnum_TreeStyle.ESS_TREEWEB_CTRL_LEVEL_TREE_
                        creLocalRs_1(oTree, oRs)
                    Case ESCore.CESEnum_TreeStyle.ESS_TREEWEB_CTRL_GROUP_TREE_
                        creLocalRs_2(oTree, oRs)
                    Case Else
                        ' An unknown tree style returns False without committing, so the Finally
                        ' block rolls back any inserts.
                        Return False
                End Select
            End If
            thisConn.conn.CommitTrans()
            Return True
        Catch err As System.Runtime.InteropServices.COMException
            errWindow.errDebug(Me, _
                        err.ErrorCode, _
                        err.TargetSite.DeclaringType.FullName & "." & err.TargetSite.Name & ": " & err.Message, _
                        True)
            Return False
        Catch ex As Exception
            errWindow.errDebug(Me, _
                    -250, _
                    ex.Message, True)
            Return False
        Finally
            ' After a successful CommitTrans the counter is zero and nothing is undone. Every
            ' early Return or exception leaves the transaction open, so it is rolled back here.
            If thisConn.conn.TransactionStackCounter > 0 Then
                thisConn.conn.RollbackTrans()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Logic tree: each row is a path, with columns running from top level to bottom level. A
    ''' non-empty cell becomes a node keyed by the concatenation of the non-empty cells up to it.
    ''' Row ("A","B") inserts (k "A", v "A", fk "") and (k "AB", v "B", fk "A").
    ''' </summary>
    Private Sub creLocalRs_0(ByRef oTree As ESCore.ESStdTree, ByRef oRs As ESCommon.IRecordset)
        Dim y As Long
        Dim m As Integer, i As Integer
        Dim j As Integer
        Dim sIns As String
        Dim st As String
        Dim nodevalue As String
        Dim pks As String
        Dim flag As Boolean = False

        y = 0

        While Not oRs.EOF
            '先保存前一级的fk
            st = ""
            pks = ""

            For m = 0 To oRs.FieldCount - 1
                If Not IsDBNull(oRs.RowFields(y, m)) Then
                    If oRs.RowFields(y, m).ToString <> "" Then
                        ' The cell is inserted only when its value differs from the key built so
                        ' far. In row ("A","A") the second cell is skipped, but its text is still
                        ' appended to st.
                        If InStr("," & st & ",", "," & oRs.RowFields(y, m) & ",") <= 0 Then flag = True Else flag = False

                        st = st & oRs.RowFields(y, m)

                        nodevalue = oRs.RowFields(y, m)
                        If m = 0 Then
                            pks = ""
                        Else
                            ' Walks back from the previous column to the first non-empty cell in
                            ' the same row. That cell's own text, not its concatenated key,
                            ' becomes the parent key.
                            For i = 1 To m
                                If (IIf(oRs.RowFields(y, m - i) Is Nothing, String.Empty, oRs.RowFields(y, m - i).ToString)) <> "" Then
                                    pks = pks & oRs.RowFields(y, m - i)
                                    Exit For
                                End If
                            Next i
                        End If
                        ' j counts every non-empty cell, skipped ones included, so ids start at 2
                        ' and never repeat. The same k can still be inserted from several rows;
                        ' showTree keeps only the first of each.
                        j = j + 1
                        sIns = "insert into Tree_" & oTree.Id & " (id,k,v,fk) values (" & j + 1 & ",'" & Replace(st, "'", "''") & "','" & Replace(nodevalue, "'", "''") & "','" & Replace(pks, "'", "''") & "')"
                        If flag Then thisConn.conn.Execute(sIns)
                    End If
                End If
            Next m
            y = y + 1
            oRs.moveNext()
        End While
        ' The node count records rows read, not rows inserted.
        m_lNodeCount = y

    End Sub
    ''' <summary>
    ''' Level tree: the parent is found from the code's length. codeLen lists segment lengths, for
    ''' example "2,2,3". The first column is the code and the optional second column is the display
    ''' text.
    ''' </summary>
    Private Sub creLocalRs_1(ByRef oTree As ESCore.ESStdTree, ByRef oRs As ESCommon.IRecordset)
        Dim aStr As Object = Split(oTree.codeLen, ",")
        Dim j As Integer, i As Integer, m As Integer
        Dim bb As Integer = oRs.FieldCount
        Dim v As String, k As String, fk As String
        Dim aa As Integer
        Dim sIns As String

        While Not oRs.EOF
            v = oRs.Fields(0)
            aa = Len(v)
            ' With a single column the code is shown as its own text.
            If bb = 1 Then
                k = v
            Else
                k = oRs.Fields(1)
            End If

            m = 0
            ' Adds segment lengths until the running total equals the code's length. Then the
            ' parent is the code minus its last segment. With "2,2,3", code "0102" stops at total
            ' 4, giving parent "01". A two-character code is a root.
            For j = 0 To UBound(aStr)
                m = m + aStr(j)
                If aa = aStr(0) Then
                    fk = ""
                    Exit For
                End If
                If aa = m Then
                    fk = Mid(v, 1, m - aStr(j))
                    Exit For
                End If
            Next j
            i = i + 1
            ' The code is written to column k and the display text to column v, even though the
            ' local names are the other way round.
            sIns = "insert into Tree_" & oTree.Id & " (id,k,v,fk) values (" & i & ",'" & Replace(v, "'", "''") & "','" & Replace(k, "'", "''") & "','" & Replace(fk, "'", "''") & "')"
            thisConn.conn.Execute(sIns)
            oRs.moveNext()
        End While
        m_lNodeCount = oRs.RowCount
    End Sub
    ''' <summary>
    ''' Group tree: every row is copied as-is. Result columns 0, 1 and 2 go to fk, k and v in that
    ''' order. Row ("", "01", "East") becomes values (1,'','01','East').
    ''' </summary>
    Private Sub creLocalRs_2(ByRef oTree As ESCore.ESStdTree, ByRef oRs As ESCommon.IRecordset)
        Dim pk As String
        Dim j As Integer, i As Integer
        Dim sIns As String
        For j = 0 To oRs.RowCount - 1
            pk = j + 1
            For i = 0 To oRs.FieldCount - 1
                ' Appending "" turns null fields into empty text. Quotes are doubled so the value
                ' fits inside the SQL literal.
                pk = pk & ",'" & Replace(oRs.RowFields(j, i) & "", "'", "''") & "'"
            Next i
            sIns = "insert into Tree_" & oTree.Id & " (id,fk,k,v) values (" & pk & ")"
            thisConn.conn.Execute(sIns)
            oRs.moveNext()
        Next j
        ' After the For loop, j equals RowCount, so this is the number of rows inserted.
        m_lNodeCount = j
    End Sub
    ''' <summary>
    ''' Copies the tree's fixed value set into Tree_&lt;id&gt;, using the item position (from 1) as
    ''' the id. An empty set inserts nothing and leaves the node count at zero.
    ''' </summary>
    Private Sub TreeData2Local_valSet(ByRef oTree As ESCore.ESStdTree)
        Dim upTo As Integer, x As Integer
        Dim oValSet As ESCore.ESStdValSet
        Dim oValSetItm As ESCore.CESType_StdValItem
        Dim sIns As String

        oValSet = New ESCore.ESStdValSet
        oValSet = oTree.valSet

        If oValSet.Count = 0 Then
            oValSet = Nothing
            Exit Sub
        End If

        upTo = oValSet.Count()
        For x = 1 To upTo
            oValSetItm = oValSet.Item(x)
            sIns = "insert into Tree_" & oTree.Id _
                    & " (id,k,v,fk) values (" _
                    & x & ",'" & Replace(oValSetItm.key, "'", "''") _
                    & "','" & Replace(oValSetItm.val, "'", "''") _
                    & "','" & Replace(oValSetItm.fkey, "'", "''") _
                    & "')"
            thisConn.conn.Execute(sIns)
        Next
        m_lNodeCount = oValSet.Count

        oValSet = Nothing
    End Sub

    ''' <summary>
    ''' Gets the recordset for a query-based tree. Without a field filter the tree runs its own
    ''' query for the book. With a filter, the compiled filter spec is applied through a rule agent
    ''' set up for this book.
    ''' </summary>
    Private Function GetRsOfTree(ByRef oTree As ESCore.ESStdTree, _
                ByRef t As ESCore.ESxlTable, ByRef f As ESCore.ESxlField, _
                ByRef oTabs As ESCore.ESxlTables, ByRef oRs As ESCommon.IRecordset) As Boolean
        Dim oRtParser As ESCore.ESRuleAgent
        Dim sFilterSpec As String
        Dim oRtfFld As ESCore.ESxlField

        ' Value-set trees need no recordset, so success is returned with oRs unset.
        If oTree.ds.dsType <> 1 Then
            Return True
        End If

        If Len(f.stdFilter) = 0 Then
            oRs = oTree.Execute(thisBook.RtId, thisBook.kk)
            If oTree.errNumber <> 0 Then
                errWindow.errDebug(Me, _
                            oTree.errNumber - &H80040200, oTree.errDescription, True)
                Return False
            End If
        Else
            sFilterSpec = f.stdFilterSpec
            ' Uses the field's stored compiled spec when there is one. Otherwise the spec is
            ' compiled from the raw filter text for this field and tree.
            If Len(sFilterSpec) = 0 Then
                oRtfFld = New ESCore.ESxlField
                oRtfFld.connect(thisConn.m_state)
                sFilterSpec = oRtfFld.UpdFilterSpec(f.Id, f.stdFilter, thisBook.RtId, oTree, True, Nothing, Nothing)
                If oRtfFld.errNumber <> 0 Then
                    errWindow.errDebug(Me, _
                                oRtfFld.errNumber - &H80040200, oRtfFld.errDescription, True)
                    Return False
                End If
            End If
            oRtParser = New ESCore.ESRuleAgent
            oRtParser.connect(thisConn.m_state, thisConn.localDBKey)
            oRtParser.initForApply(thisBook.RtId, thisConn.m_state.userId, _
                        thisBook.RcId, thisBook.kk, thisBook.wftName, _
                        oTabs.TabsProp, _
                        Nothing)
            ' The parameter values must be in the local database before ApplySimple runs, so that
            ' the filter can read them.
            If msParas.Length > 0 Then
                getParasD()
            End If
            oRs = oRtParser.ApplySimple(sFilterSpec, Nothing, Nothing, _
                        0, 1, "", "", "", _
                        0)
            If oRtParser.errNumber <> 0 Then
                errWindow.errDebug(Me, _
                            oRtParser.errNumber - &H80040200, oRtParser.errDescription, True)
                Return False
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' For multi-select trees, reads the field's table fill style from the template and turns it
    ''' into the number of cells a selection may fill. The results are passed back by reference for
    ''' initTree.
    ''' </summary>
    Private Sub getSpecAttForPopupTree(ByVal oTree As ESCore.ESStdTree, _
                ByRef fillStyle As ESCore.CESEnum_TabStyle, _
                ByRef maxSelNum As Long)
        Dim oXmlElmt As Xml.XmlElement
        If Not oTree.multiSelect Then Exit Sub
        If moTpRoot Is Nothing Then Exit Sub
        ' Finds the template field whose i attribute matches the field id. Its parent t element's
        ' s attribute holds the table's fill style.
        oXmlElmt = moTpRoot.SelectSingleNode("ts/t/f[@i='" & msRtfId & "']")
        If oXmlElmt Is Nothing Then Exit Sub
        fillStyle = oXmlElmt.ParentNode.Attributes.GetNamedItem("s").Value  '这个表可能也是有填充方式
        ' A decrease table is mapped by the field's hm attribute: 0 gives fixed, 1 gives row
        ' growth, and any other value gives column growth.
        If fillStyle = ESCore.CESEnum_TabStyle.ESS_TAB_DECREASE_TABLE_ Then
            If CDbl(oXmlElmt.GetAttribute("hm")) = 0 Then
                fillStyle = ESCore.CESEnum_TabStyle.ESS_TAB_FIXED_TABLE_
            Else
                fillStyle = IIf(oXmlElmt.GetAttribute("hm") = 1, ESCore.CESEnum_TabStyle.ESS_TAB_INCREASE_ROW_, ESCore.CESEnum_TabStyle.ESS_TAB_INCREASE_COL_)
            End If
        End If
        '目前只支持向下填充   2010-9-6
        Select Case fillStyle
            Case ESCore.CESEnum_TabStyle.ESS_TAB_INCREASE_ROW_ '若该列向下填充，那么就取得截止行
                ' Counts the cells from the current row to the end row r2, inclusive. With r2=20
                ' and r=5, up to 16 values may be chosen.
                maxSelNum = CDbl(oXmlElmt.GetAttribute("r2")) - r + 1
            Case ESCore.CESEnum_TabStyle.ESS_TAB_INCREASE_COL_ '若该行向下填充，那么就取得截止列
                maxSelNum = CDbl(oXmlElmt.GetAttribute("c2")) - c + 1
            Case Else '不填充时，则行列是一个的组合，行列组合只能选中一行或一列
                maxSelNum = 0
        End Select
        ' The value sent to the client is one less than the enum member's value.
        fillStyle = fillStyle - 1
    End Sub
    ''' <summary>
    ''' Builds a record fragment that holds the values of the fields listed in the current field's
    ''' tpara attribute, then stores it in the local database so the tree's filter can use them.
    ''' </summary>
    Private Sub getParasD()
        Dim nv As Object
        Dim lv As Object
        Dim oXmlElmtB, oXmlElmtF, oXmlElmtR, oXmlElmtD, oXmlElmtT As Xml.XmlElement
        Dim j As Integer, i As Long
        Dim tId As String, fId As String

        Dim oXmlElmtTP As Xml.XmlElement

        oXmlElmtD = moRcXml.CreateElement("d")
        oXmlElmtF = moTpRoot.SelectSingleNode("ts/t/f[@i='" & msRtfId & "']")
        If Not oXmlElmtF.Attributes.GetNamedItem("tpara") Is Nothing Then
            Dim tParas As String
            tParas = oXmlElmtF.GetAttribute("tpara")
            If tParas.Trim <> "" Then
                ' tpara lists parameter field ids and msParas lists the matching expressions,
                ' paired by position.
                nv = Split(tParas, ",")
                lv = Split(msParas, ",")
                For j = 0 To UBound(nv)
                    fId = nv(j)
                    oXmlElmtF = moTpRoot.SelectSingleNode("ts/t/f[@i='" & fId & "']")
                    oXmlElmtB = oXmlElmtF.ParentNode
                    tId = oXmlElmtB.GetAttribute("i")
                    oXmlElmtT = oXmlElmtD.SelectSingleNode("t[@i='" & tId & "']")
                    ' One t element is created per table, with a first row r at the current cell.
                    ' Later parameters from the same table reuse that table's first row.
                    If oXmlElmtT Is Nothing Then
                        oXmlElmtT = moRcXml.CreateElement("t")
                        oXmlElmtD.appendChild(oXmlElmtT)
                        With oXmlElmtT
                            .SetAttribute("i", tId)
                            .SetAttribute("rn", 1)
                            .SetAttribute("rn1", 1)
                            .SetAttribute("rn2", 1)
                        End With
                        oXmlElmtR = moRcXml.CreateElement("r")
                        oXmlElmtT.appendChild(oXmlElmtR)
                        With oXmlElmtR
                            .SetAttribute("n", 1)
                            .SetAttribute("x", r)
                            .SetAttribute("y", c)
                            .SetAttribute("nu", 0)
                        End With
                    Else
                        oXmlElmtR = oXmlElmtT.ChildNodes.Item(0)
                    End If
                    Dim sTemValue As String
                    Dim pValues() As String
                    If IsArray(lv) Then
                        '2011-4-22 加参数运算
                        sTemValue = Rules.getTreeParams(lv(j), moArrv, r, c)
                    Else
                        sTemValue = ""
                    End If
                    ' A result with a colon after its first character holds several values.
                    ' "A:B:C" puts A, B and C into rows 1, 2 and 3, creating rows when needed, and
                    ' raises rn to 3.
                    If sTemValue.IndexOf(":") > 0 Then
                        pValues = sTemValue.Split(":")

                        For i = 0 To pValues.Length - 1
                            If i > 0 Then
                                If i + 1 > oXmlElmtT.ChildNodes.Count Then
                                    oXmlElmtR = moRcXml.CreateElement("r")
                                    oXmlElmtT.appendChild(oXmlElmtR)
                                    With oXmlElmtR
                                        .SetAttribute("n", i + 1)
                                    End With
                                Else
                                    oXmlElmtR = oXmlElmtT.ChildNodes.Item(i)
                                End If
                            End If
                            oXmlElmtTP = moRcXml.CreateElement("f")
                            oXmlElmtR.appendChild(oXmlElmtTP)
                            With oXmlElmtTP
                                .SetAttribute("i", oXmlElmtF.GetAttribute("i"))
                                ' oXmlElmtF now refers to the parameter field, so its id, s and bt
                                ' are copied. An s of -1 is written as 0.
                                .SetAttribute("s", IIf(CDbl(oXmlElmtF.GetAttribute("s")) = -1, 0, oXmlElmtF.GetAttribute("s")))
                                .SetAttribute("bt", oXmlElmtF.GetAttribute("bt"))
                                .SetAttribute("v", pValues(i))
                            End With

                        Next
                        oXmlElmtT.SetAttribute("rn", Math.Max(CInt(oXmlElmtT.GetAttribute("rn")), pValues.Length))
                    Else
                        oXmlElmtTP = moRcXml.CreateElement("f")
                        oXmlElmtR.appendChild(oXmlElmtTP)
                        With oXmlElmtTP
                            .SetAttribute("i", oXmlElmtF.GetAttribute("i"))
                            .SetAttribute("s", IIf(CDbl(oXmlElmtF.GetAttribute("s")) = -1, 0, oXmlElmtF.GetAttribute("s")))
                            .SetAttribute("bt", oXmlElmtF.GetAttribute("bt"))
                            .SetAttribute("v", sTemValue)
                        End With
                    End If
                Next
            End If
        End If
        localDB.RcXml2LocalDB(oXmlElmtD, thisBook.RtId, thisBook.kk, thisConn.localDba, thisConn.localDBKey, False)
    End Sub

    ''' <summary>
    ''' Reads Tree_&lt;id&gt; and builds the TreeView. A first pass maps each key to its row data; a
    ''' second pass adds every row through AddTreeNode, so a child may come before its parent in the
    ''' table.
    ''' </summary>
    Private Sub showTree(ByRef oTree As ESCore.ESStdTree)
        Dim i As Long
        Dim v As String, k As String, fk As String
        Dim fkNodes As Hashtable
        Dim rsTreeNodes As Hashtable
        Dim total As Long
        Dim oNodeV As NodeV
        Dim rsTree As dhRichClient3.cRecordset
        Dim sSql As String
        Dim rowValues As Object
        sSql = "select k,v,fk from Tree_" & oTree.Id
        rsTree = thisConn.conn.OpenRecordset(sSql)
        If rsTree.RecordCount = 0 Then Exit Sub

        '把所有数据填入fkNodes中，然后划成树

        fkNodes = New Hashtable()
        ' GetRows returns a column-by-row array, so index 0, 1 and 2 are k, v and fk of row i.
        rowValues = rsTree.GetRows()
        total = rsTree.RecordCount - 1
        For i = 0 To total
            k = rowValues(0, i)
            v = rowValues(1, i)
            fk = rowValues(2, i)
            If k Is Nothing OrElse IsDBNull(k) Then
                k = ""
            End If
            If v Is Nothing OrElse IsDBNull(v) Then
                v = ""
            End If
            If fk Is Nothing OrElse IsDBNull(fk) Then
                fk = ""
            End If
            ' When a key appears more than once, the first row wins.
            If Not fkNodes.ContainsKey(k) Then
                oNodeV = New NodeV()
                oNodeV.k = k.ToString
                oNodeV.v = v.ToString
                oNodeV.fk = fk.ToString
                fkNodes.Add(oNodeV.k, oNodeV)
            End If
        Next
        rsTreeNodes = New Hashtable()
        For i = 0 To total
            k = rowValues(0, i)
            If k Is Nothing OrElse IsDBNull(k) Then
                k = ""
            End If
            k = k.ToString
            AddTreeNode(CType(fkNodes.Item(k), NodeV), fkNodes, rsTreeNodes)
        Next

    End Sub

    ''' <summary>
    ''' Returns the TreeView node for a row, creating its parent chain first. hTreeNodes stores
    ''' nodes already made, so each key produces one node however often it is reached.
    ''' </summary>
    Private Function AddTreeNode(ByRef oNodeV As NodeV, ByRef hNodes As Hashtable, ByRef hTreeNodes As Hashtable) As Microsoft.Web.UI.WebControls.TreeNode
        Dim node As Microsoft.Web.UI.WebControls.TreeNode, newNodeV As NodeV
        Dim rootNodes As Microsoft.Web.UI.WebControls.TreeNodeCollection
        Dim key As String
        Dim parentNode As Microsoft.Web.UI.WebControls.TreeNode
        Dim fk As String

        If hTreeNodes.ContainsKey(oNodeV.k) Then
            Return hTreeNodes.Item(oNodeV.k)
        End If
        fk = oNodeV.fk

        If fk.Length = 0 Then
            rootNodes = Me.tvTreeView.Nodes
        Else
            If hTreeNodes.ContainsKey(oNodeV.fk) Then
                parentNode = hTreeNodes.Item(oNodeV.fk)
            Else
                ' A parent key with no row of its own gets a made-up root node whose text is the
                ' key itself.
                If Not hNodes.ContainsKey(fk) Then
                    '有父节点值，但没有父值对应的节点
                    newNodeV = New NodeV()
                    newNodeV.k = fk.ToString
                    newNodeV.v = fk.ToString
                    newNodeV.fk = ""
                    hNodes.Add(newNodeV.k, newNodeV)
                End If
                parentNode = AddTreeNode(hNodes.Item(oNodeV.fk), hNodes, hTreeNodes)

            End If
            '到这里父节点一定存在了
            parentNode.Type = "nonleaf"
            '叶子节点只能选，新加的如果是叶节点去掉可复选框,且其checkbox状态修改为unchecked=0
            If bIsMultiSel And bIsLeafOnly And parentNode.CheckBox Then
                parentNode.CheckBox = False
            End If
            rootNodes = parentNode.Nodes
        End If
        node = New Microsoft.Web.UI.WebControls.TreeNode()
        With node
            .Text = oNodeV.v
            ' Spaces in the text are replaced with "&nbsp" so that they are kept when the node is
            ' shown.
            .Text = IIf(oNodeV.v Is Nothing, oNodeV.v, oNodeV.v.Replace(" ", "&nbsp"))   '20090505
            .ID = oNodeV.k
            If bIsMultiSel Then
                .CheckBox = True
            End If
            .Type = "leaf"
        End With
        rootNodes.Add(node)
        key = oNodeV.k.ToString
        hTreeNodes.Add(key, node)
        Return node
    End Function
    ''' <summary>
    ''' Runs the client-side doCancel function through errWindow.innerScript. Page_Load calls it
    ''' after errors to abandon the selection.
    ''' </summary>
    Public Sub doCancel()
        errWindow.innerScript(Me, "doCancel();", "JavaScript", "doCancel", False, 1)
    End Sub

End Class
