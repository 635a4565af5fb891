' Shows a pop-up tree picker for a report cell. On the first request it reads the book key, tree
' name, current value, row, column and parameters from the query string, has an EsPopTree load the
' tree, and builds tvTreeView from its rows; on postbacks it only restores the selection flags
' from view state. showTree turns the flat key, text and father-key rows into NodeV entries, and
' AddTreeNode builds each node after its father, storing built nodes so each key is added once.
' Nodes whose text is in the incoming comma-separated value start selected, and checked in
' multi-select mode, with their ancestors expanded.
Imports System.Web.UI.WebControls

Public Class popupTree
	Inherits ESBasePage

    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents TextBox1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents tvTreeView As System.Web.UI.WebControls.TreeView
    Protected WithEvents btnOK As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents txtOldValue As System.Web.UI.HtmlControls.HtmlInputHidden

    Private thisBookData As BookData
    Private thisBook As BookProp

    Private mhBookDatas As Hashtable    '传入本页面的bookData集合

    Private moArrv As ArrayList         '传入本页面的Arrv
    Private msValue As String           '传入的值
    Private msRtfId As String = ""       '传入的rftid
    Private msParas As String = ""      '传入的参数
    Private msTaskName As String = ""

    ''' <summary>
    ''' Selection rules taken from the loaded tree; they are kept in ViewState because the tree is
    ''' only loaded on the first request.
    ''' </summary>
    Private m_bIsMultiSel As Boolean = False
    Private m_bIsLeafOnly As Boolean = True
    Const kIsMultiSel As String = "IsMultiSel"
    Const kIsLeafOnly As String = "IsLeafOnly"

    Private r As Long, c As Long

    ''' <summary>
    ''' Set to False when the query string has no book key k; then no session book data or case data
    ''' is used.
    ''' </summary>
    Private isAddReport As Boolean = True

    ''' <summary>
    ''' One tree row: k is its key, v the display text, fk the father key, which is empty for a
    ''' root.
    ''' </summary>
    Structure NodeV
        Public k, v, fk As String
    End Structure

    Protected Sub Page_Init1(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        mhBookDatas = Session("bookDatas")
        btnOK.Value = mRm.GetString("S00098")
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '在此处放置用户代码以初始化页面

        If Not mRm Is Nothing Then Page.DataBind()

        ' Without a session connection the tree cannot be loaded, so OK is disabled and the page
        ' stops here.
        If Session("conn") Is Nothing Then
            btnOK.Disabled = True
            errWindow.errDebug(Me, 3859, mRm.GetString("S00272"), True)
            Exit Sub
        End If

        Try
            If Me.IsPostBack = True Then
                m_bIsMultiSel = CBool(Me.ViewState(kIsMultiSel))
                m_bIsLeafOnly = CBool(Me.ViewState(kIsLeafOnly))
            Else
                Me.ViewState("thisBookKey") = Request.QueryString("k")
                If ViewState("thisBookKey") = "" Then
                    isAddReport = False
                    thisBook.RtId = Request.QueryString("rtId")
                Else
                    ' The book data found under this key supplies thisBook and, later, the
                    ' template XML for EsPopTree.
                    thisBookData = mhBookDatas.Item(ViewState("thisBookKey"))
                    thisBook = thisBookData.thisBook
                End If
                If isAddReport Then
                    Try
                        ' An exception here is reported by the handler below, which cancels the popup.
                        moArrv = inc.mainfunc.joinClnArrvToSession(Request.QueryString("data"), Page, ViewState("thisBookKey"), True)
                    Catch ex As Exception
                        Throw
                    End Try

                End If

                Dim strTreeName As String = Request.QueryString("treeName")
                msValue = Request.QueryString("value")
                msParas = Request.QueryString("paras")
                TextBox1.Text = msValue
                txtOldValue.Value = msValue
                msRtfId = Request.QueryString("id")

                ' Text in r or c that is not a number raises an exception, which the Catch blocks
                ' below report before cancelling the popup.
                r = CLng(Request.QueryString("r"))
                c = CLng(Request.QueryString("c"))

                ' Case data and template XML are only passed in add-report mode; Init must succeed
                ' before any node data is read.
                Dim thisPopTree As EsPopTree = New EsPopTree(thisConn, isAddReport, thisBook)
                If isAddReport Then
                    thisPopTree.SetTpXml(thisBookData.TpXml)
                    thisPopTree.InitForCase(moArrv, r, c, msParas)
                End If

                If Not thisPopTree.Init(strTreeName, msRtfId) Then
                    errWindow.errDebug(Me, thisPopTree.m_err.errNumber, thisPopTree.m_err.errDescription, True)
                    doCancel()
                    Exit Sub
                End If

                Dim tree As ESCore.ESStdTree = thisPopTree.tree()
                ' il is 1 when tree.mia is set, and only then can the user type into TextBox1.
                Dim il As Integer = IIf(tree.mia, 1, 0)
                m_bIsMultiSel = tree.multiSelect
                m_bIsLeafOnly = tree.leafOnly
                ViewState(kIsMultiSel) = m_bIsMultiSel
                ViewState(kIsLeafOnly) = m_bIsLeafOnly

                TextBox1.ReadOnly = (il = 0)

                ' The call passes leafOnly and multiSelect as lower-case JavaScript literals, then
                ' fill style, separate-fill setting, maximum selection count and the encoded id as
                ' a quoted string.
                Dim strScript As String = ""
                strScript = "<script type='text/javascript' language='javascript'>"
                strScript += " initTree(" & m_bIsLeafOnly.ToString.ToLower() & "," & m_bIsMultiSel.ToString.ToLower()
                strScript += "," & thisPopTree.FillStyle.ToString
                strScript += "," & thisPopTree.IsSeparateFill
                strScript += "," & thisPopTree.MaxSelNum.ToString
                strScript += ",'" & System.Web.HttpUtility.JavaScriptStringEncode(msRtfId.ToString()) & "'"
                strScript += ");"
                strScript += "</script>"
                Page.ClientScript.RegisterStartupScript(Me.GetType(), "initScript", strScript)

                ' An empty tree leaves nothing to choose, and exiting here also skips attaching
                ' the click handlers below.
                If thisPopTree.NodeCount = 0 Then
                    TextBox1.Text = ""
                    btnOK.Disabled = True
                    Exit Sub
                End If
                showTree(thisPopTree)

            End If

            tvTreeView.Attributes.Add("onclick", "javascript:nodeClicked(event);")
            tvTreeView.Attributes.Add("ondblclick", "javascript:nodeDblClicked(event);")
        Catch COMErr As System.Runtime.InteropServices.COMException
            errWindow.errDebug(Me, COMErr.ErrorCode, COMErr.TargetSite.DeclaringType.FullName & "." & _
                COMErr.TargetSite.Name & ": " & COMErr.Message, True)
            doCancel()
        Catch err As Exception
            errWindow.errDebug(Me, -172, err.Message, True)
            doCancel()
        End Try
    End Sub

    ''' <summary>
    ''' GetLocalData fills a two-dimensional array whose first index picks key (0), text (1) and
    ''' father key (2), and returns the last row index; a negative result leaves the tree empty.
    ''' </summary>
    Private Sub showTree(ByVal popTree As EsPopTree)

        Dim avarOutRows As Object
        Dim lLastIndex As Integer
        lLastIndex = popTree.GetLocalData(avarOutRows)
        If lLastIndex < 0 Then Exit Sub
        Dim hNodes As New Hashtable
        Dim strKey As String
        Dim strValue As String
        Dim strFatherKey As String

        Dim i As Integer

        '<向 hNodes 中，添加所有的节点，以方便处理
        For i = 0 To lLastIndex
            strKey = Convert.ToString(avarOutRows(0, i))
            strValue = Convert.ToString(avarOutRows(1, i))
            strFatherKey = Convert.ToString(avarOutRows(2, i))

            If strKey Is Nothing OrElse IsDBNull(strKey) Then strKey = ""
            If strValue Is Nothing OrElse IsDBNull(strValue) Then strValue = ""
            If strFatherKey Is Nothing OrElse IsDBNull(strFatherKey) Then strFatherKey = ""

            ' A row that is its own father would make AddTreeNode wait on itself; for duplicate
            ' keys the first row wins.
            If strKey <> strFatherKey Then
                '原记录中，分类编码和父编码不一样，才做增加节点的处理
                If Not hNodes.ContainsKey(strKey) Then
                    Dim oNodeV As NodeV
                    With oNodeV
                        .k = strKey.ToString()
                        .v = strValue.ToString()
                        .fk = strFatherKey.ToString()
                    End With
                    hNodes.Add(oNodeV.k, oNodeV)
                End If
            End If
        Next

        ' The second pass goes in row order; hTreeNodes maps keys to built nodes, so a key already
        ' built as some node's father is not added again.
        Dim hTreeNodes As New Hashtable
        '从根节点开始创建Node
        For i = 0 To lLastIndex
            strKey = avarOutRows(0, i)
            If strKey Is Nothing OrElse IsDBNull(strKey) Then strKey = ""
            strKey = strKey.ToString()
            If hNodes.ContainsKey(strKey) Then
                AddTreeNode(CType(hNodes(strKey), NodeV), hNodes, hTreeNodes)
            End If
        Next

    End Sub

    ''' <summary>
    ''' For rows A (father B) then B (no father), the call for A builds B as a root, then A under
    ''' it, and the later call for B returns the stored node. A father key with no row of its own
    ''' gets a root entry whose text is the key. Father keys must not loop through two or more
    ''' nodes, since a node is stored only after its father is built.
    ''' </summary>
    Private Function AddTreeNode(ByRef oNodeV As NodeV, ByRef hNodes As Hashtable, ByRef hTreeNodes As Hashtable) As TreeNode

        If hTreeNodes.ContainsKey(oNodeV.k) Then
            Return hTreeNodes(oNodeV.k)
        End If

        Dim strFatherKey As String = oNodeV.fk

        Dim nodes As TreeNodeCollection
        If strFatherKey.Length = 0 Then
            nodes = tvTreeView.Nodes
        Else
            Dim NodeFather As TreeNode
            If hTreeNodes.ContainsKey(oNodeV.fk) Then
                NodeFather = hTreeNodes(oNodeV.fk)
            Else
                If Not hNodes.ContainsKey(strFatherKey) Then
                    Dim oNodeFatherNodeV As NodeV
                    With oNodeFatherNodeV
                        .k = strFatherKey.ToString()
                        .v = strFatherKey.ToString()
                        .fk = ""
                    End With
                    hNodes.Add(oNodeFatherNodeV.k, oNodeFatherNodeV)
                End If
                NodeFather = AddTreeNode(hNodes(oNodeV.fk), hNodes, hTreeNodes)
            End If

            ' Target marks leaf or nonleaf, and a node turns nonleaf at its first child. In
            ' leaf-only mode a father can only expand, and in multi-select its checkbox is hidden
            ' so only leaves can be ticked.
            If NodeFather.Target = "leaf" Then
                NodeFather.Target = "nonleaf"
                NodeFather.SelectAction = _
                    IIf(m_bIsLeafOnly, TreeNodeSelectAction.Expand, TreeNodeSelectAction.SelectExpand)
                If m_bIsMultiSel AndAlso m_bIsLeafOnly Then
                    NodeFather.ShowCheckBox = False
                End If
            End If

            nodes = NodeFather.ChildNodes

        End If

        ' The cleaned display text, not the key, is what f_itemExists matches against the incoming
        ' value.
        Dim strvalue As String = oNodeV.v.Trim().Replace(vbCr, "").Replace(vbLf, "")

        Dim currentNode As New TreeNode()
        Dim bExists As Boolean = PubWeb.f_itemExists(strvalue, msValue, ",")

        With currentNode
            .Text = strvalue
            .Value = oNodeV.k
            If m_bIsMultiSel Then
                .ShowCheckBox = True
                If bExists Then
                    .Checked = True
                End If
            End If
            .Expanded = False
            ' A node is built after all its ancestors, so the whole chain above it can be expanded
            ' to make it visible.
            If bExists = True Then
                .Selected = True
                ExpandParentAll(oNodeV.fk, hNodes, hTreeNodes)
            End If
            .SelectAction = TreeNodeSelectAction.Select
            .Target = "leaf"
        End With

        nodes.Add(currentNode)
        Dim key As String = oNodeV.k.ToString()
        hTreeNodes.Add(key, currentNode)

        Return currentNode

    End Function

    ''' <summary>
    ''' The walk stops at an empty key or at one not in hTreeNodes, such as a synthetic root's empty
    ''' father.
    ''' </summary>
    Public Sub ExpandParentAll(ByVal fk As String, ByRef hNodes As Hashtable, ByRef hTreeNodes As Hashtable)

        Dim ptr As String = fk
        While Not String.IsNullOrEmpty(ptr)
            If Not hTreeNodes.ContainsKey(ptr) Then
                Exit While
            End If
            hTreeNodes.Item(ptr).Expanded = True
            ptr = hNodes.Item(ptr).fk
        End While

    End Sub

    ''' <summary>
    ''' Queues the client-side doCancel() call through errWindow.innerScript after an error has been
    ''' reported.
    ''' </summary>
    Public Sub doCancel()
        errWindow.innerScript(Me, "doCancel();", "JavaScript", "doCancel", False, 1)
    End Sub

    Private Sub tvTreeView_TreeNodePopulate(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.TreeNodeEventArgs) Handles tvTreeView.TreeNodePopulate

    End Sub
End Class
