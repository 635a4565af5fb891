' Builds the left-hand navigation tree of the main frameset when the page first loads. Page_Load
' collects every source into one in-memory XML tree of "menu" elements under oMenuRoot: workflow
' to-do and done items (ShowTree_Wi), the Excel download and upload entries for IE, the user's
' templates and views (showTree_tmp), and role-filtered outer links (ShowTree_OuterLink). addMenu
' files the last two into comma-separated folder paths. showTree then converts that XML into
' TreeView nodes, mapping each img code to an icon and turning grpNode marker children into group
' subtrees that are loaded on demand. If any loading step fails, the error is reported and
' Page_Load returns before showTree, so no nodes are rendered.
Option Explicit On 

Public Class main_left_begin
    Inherits ESBasePage

#Region " Web Form 设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm

    Protected WithEvents tvTreeView As Microsoft.Web.UI.WebControls.TreeView

#End Region

    Private Uid As String
    ''' <summary>
    ''' Owner document for every menu element that NewNode creates. oMenuRoot is created from it but
    ''' never appended to it, so the tree lives only under oMenuRoot.
    ''' </summary>
    Private m_oXml As New Xml.XmlDocument
    ''' <summary>
    ''' Root of the whole menu tree. It must exist before any NewNode or addMenu call, and showTree
    ''' reads it last.
    ''' </summary>
    Private oMenuRoot As Xml.XmlElement
    ''' <summary>
    ''' oTodoRoot, oDoneRoot and oDoingRoot are set only when workflow is enabled. ShowTree_Wi hangs
    ''' items under the first two.
    ''' </summary>
    Private oTodoRoot As Xml.XmlElement
    Private oDoneRoot As Xml.XmlElement
    Private oDoingRoot As Xml.XmlElement
    ''' <summary>
    ''' sNewRtId is set by isNewForm. showTree_tmp compares it with each template id and sets
    ''' bExistNewForm and sNewFormFlag when one matches; scriptNewForm then writes them out.
    ''' </summary>
    Private sNewRtId As String
    Private bIsNewForm As Boolean
    Private bExistNewForm As Boolean
    Private sNewFormFlag As String
    ''' <summary>
    ''' True when the browser name contains "IE" or "ie". Without it, the Excel folder and every
    ''' grpNode marker are left out.
    ''' </summary>
    Private bIE As Boolean = True
    ''' <summary>
    ''' Codes stored as a node's img attribute. showTree maps each one to an icon path, and none
    ''' means no icon is set on the node.
    ''' </summary>
    Enum imgType
        none = -1
        folder = 0
        report = 1
        rptReadonly = 2
        rptQueryonly = 3
        view = 4
        wiTodo = 5
        wiHavedone = 6
    End Enum

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' A session flagged as beyond its license gets an empty response.
        If Session("BeyondLicense") = 1 Then
            Response.End()
        End If
        If Session("conn") Is Nothing Then : Exit Sub : End If
        ' IIf evaluates both arms, but IndexOf on an empty name simply returns -1, so an empty
        ' browser name still yields False.
        bIE = IIf(Not Request.Browser.Browser = String.Empty, Request.Browser.Browser.IndexOf("IE") >= 0 Or Request.Browser.Browser.IndexOf("ie") >= 0, False)

        If Not IsPostBack Then
            'Put user code to initialize the page here 
            Uid = thisConn.m_state.userId

            Page.DataBind()
            Session("target") = "main"
            InitTree()

            ' The order of the following sections fixes the order of the top-level nodes: workflow
            ' roots, then the Excel folder, then template folders, then outer-link folders.
            oMenuRoot = m_oXml.CreateElement("menus")

            If thisConn.HasWorkFlow Then
                '待办事宜
                oTodoRoot = NewNode(oMenuRoot, mRm.GetString("S00009"), "../main/todolist.aspx")
                oDoneRoot = NewNode(oMenuRoot, mRm.GetString("S00002"), "../Appfunc/havedone.aspx")
                oDoingRoot = NewNode(oMenuRoot, mRm.GetString("S00185"), "../Appfunc/doing.aspx")

                ' ShowTree_Wi also returns False (the function's default) when GetWiTree itself
                ' fails, so either failure stops the build here.
                If Not ShowTree_Wi() Then
                    Exit Sub
                End If

            End If

            'showtree
            If bIE Then
                If Not thisConn.workByReplacer Then
                    Dim oXNode, oX1Node As Xml.XmlElement
                    oXNode = NewNode(oMenuRoot, mRm.GetString("S00001"))
                    oX1Node = NewNode(oXNode, mRm.GetString("S00278"), "../Appfunc/downloadXl.aspx", imgType.report)
                    oX1Node = NewNode(oXNode, mRm.GetString("S00184"), "../Appfunc/saveByXl.aspx", imgType.report)
                End If
            End If

            ' The new-form check runs only when the page was reached from frameset.aspx. That name
            ' must appear past the first character of the referrer.
            If Request.UrlReferrer IsNot Nothing AndAlso Request.UrlReferrer.ToString.IndexOf("frameset.aspx") > 0 Then
                bIsNewForm = isNewForm()
            End If
            ' This must follow isNewForm, because it compares each template id with the sNewRtId
            ' that isNewForm stored.
            If Not showTree_tmp() Then
                Exit Sub
            End If
            ' This always emits the client variables; with no match, ret is false and both ids are
            ' empty.
            scriptNewForm(bExistNewForm)
            If Not thisConn.workByReplacer Then
                If Not ShowTree_OuterLink() Then
                    Exit Sub
                End If
            End If

            ' Runs only after every source has been added. showTree removes grpNode markers from
            ' the XML as it converts them.
            showTree(tvTreeView.Nodes, oMenuRoot)

            '-------脚本添加开始-------
            Dim strEvent, strscript As String

            Dim TVName As String = "tvTreeView"
            ' The postback reference is embedded in a single-quoted JavaScript string, so its
            ' single quotes are escaped.
            strEvent = Page.ClientScript.GetPostBackEventReference(tvTreeView, String.Empty)
            ' The script defines initTree, which replaces the tree's client-side
            ' onSelectedIndexChange handler. On a real change, it queues the event with the old
            ' and new node indices and triggers the postback through a zero-delay setTimeout.
            strscript = "<script type='text/javascript' language=""javascript""> " & vbCrLf & _
                   "<!-- " & vbCrLf & _
                   " function initTree() { " & vbCrLf & _
                   " " & TVName & ".onSelectedIndexChange = function() { " & vbCrLf & _
                   "if (event.oldTreeNodeIndex != event.newTreeNodeIndex) " & vbCrLf & _
                   "this.queueEvent('onselectedindexchange', event.oldTreeNodeIndex + ',' + event.newTreeNodeIndex); " & vbCrLf & _
                   "window.setTimeout('" & strEvent.Replace("'", "\'") & "', 0, 'JavaScript'); " & vbCrLf & _
                   " } " & vbCrLf & _
                   " } " & vbCrLf & _
                   "// --> " & vbCrLf & _
                   "</script>"

            Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "InitTree", strscript)

            '-------脚本添加结束-------

        End If

    End Sub

    '
    'TreeView初始化
    '
    Private Sub InitTree()
        ' 在此处放置初始化页的用户代码
        With tvTreeView
            ' InitTree sets the look, the "main" frame target and the default folder images. It
            ' also clears existing nodes so the tree is rebuilt from scratch.
            .Style.Add("BACKGROUND-IMAGE", "url(../images/left_bg.gif)")
            .Style.Add("BACKGROUND-REPEAT", "repeat-y")
            .SystemImagesPath = "../Tree/treeimages"
            .Target = "main"
            .ImageUrl = "../images/i03.gif"
            .ExpandedImageUrl = "../images/i03.gif"
            .BorderColor = Drawing.Color.Blue
            .Nodes.Clear()
        End With
    End Sub
    ''' <summary>
    ''' Keeps only the characters that are not blank after Trim. For example, " a b " yields "ab".
    ''' The result is typed Object and stays Nothing for an empty input; the caller's &amp; "" turns
    ''' that into an empty string.
    ''' </summary>
    Private Function ClearSpaceChar(ByVal sChar As String)
        Dim i As Integer
        Dim j As Object
        Dim sTemp As String
        For i = 1 To Len(sChar)
            sTemp = Mid(sChar, i, 1)
            If sTemp.Trim <> "" Then
                j = j & sTemp
            End If
        Next
        Return j
    End Function
    '拼接URL参数
    Private Function GetParas(ByVal sPath As String, ByVal sPara As String) As String
        Dim asTemp() As String
        Dim asPara() As String
        Dim sReturnValue As String
        Dim sResult As String

        If sPara = "" Then
            GetParas = ""
        Else
            asTemp = Split(sPara, "||")
            For i As Integer = 0 To asTemp.Length - 1
                asPara = Split(asTemp(i), "|")
                If asPara(1) = mRm.GetString("S00630") Then
                    asPara(1) = thisConn.UserLoginName
                ElseIf asPara(1) = "1" Then
                    asPara(1) = thisConn.UserLoginName '因为帐套中存的用户登录名
                End If
                sReturnValue = asPara(0) & "=" & asPara(1)
                sResult = IIf(sResult = "", sReturnValue, sResult & "&" & sReturnValue)
            Next
            ' The separator depends on the first "?" in sPath. If there is none, the result starts
            ' with "?". If it is the last character, the pairs are appended directly. Otherwise
            ' they are joined with "&".
            If InStr(1, sPath, "?") > 0 Then
                If sPath.IndexOf("?") = Len(sPath) - 1 Then
                    sResult = IIf(sResult = "", "", sResult)
                Else
                    sResult = IIf(sResult = "", "", "&" & sResult)
                End If
            Else
                sResult = IIf(sResult = "", "", "?" & sResult)
            End If
            GetParas = sResult
        End If
    End Function
    ''' <summary>
    ''' 增加菜单
    ''' </summary>
    ''' <param name="sFullDirectory"></param>
    ''' <param name="menuName"></param>
    ''' <param name="img"></param>
    ''' <param name="url"></param>
    ''' <param name="rtId"></param>
    ''' <remarks></remarks>
    Public Sub addMenu(ByVal sFullDirectory As String, ByVal menuName As String, _
                       ByVal img As imgType, ByVal url As String, _
                       Optional ByVal rtId As String = "", Optional ByVal isView As Boolean = False)
        ' An empty folder path falls back to the default folder named by resource S00003.
        If sFullDirectory = "" Then
            sFullDirectory = mRm.GetString("S00003")
        End If
        Dim node As Xml.XmlElement
        Dim pNode As Xml.XmlElement

        ' A whole path that already exists is found at any depth. Leaf nodes are created with an
        ' empty path, so this lookup only ever lands on a folder.
        pNode = oMenuRoot.SelectSingleNode("descendant::menu[@path=" & XPathLiteral(sFullDirectory) & "]")
        If pNode Is Nothing Then
            ' A single-level path becomes one folder directly under the root. Its text and path
            ' are the same string.
            If sFullDirectory.IndexOf(",") < 0 Then
                node = NewNode(oMenuRoot, sFullDirectory, , , sFullDirectory)
                pNode = node
            Else
                Dim s, oFdName() As String
                ' Each level is looked up among the current folder's direct children by its
                ' cumulative path, and created only if missing. For example, "A,B" yields folder
                ' "A" (path "A") containing folder "B" (path "A,B"), and the next call for "A,B"
                ' reuses both.
                oFdName = sFullDirectory.Split(",")
                Dim fdCounter, intCounter As Integer
                intCounter = UBound(oFdName)
                For fdCounter = 0 To intCounter
                    s = oFdName(fdCounter)
                    If fdCounter = 0 Then
                        pNode = oMenuRoot
                    End If
                    Dim sDirs() As String
                    ReDim sDirs(fdCounter)
                    Array.Copy(oFdName, 0, sDirs, 0, fdCounter + 1)
                    sFullDirectory = Join(sDirs, ",")
                    node = pNode.SelectSingleNode("menu[@path=" & XPathLiteral(sFullDirectory) & "]")
                    If node Is Nothing Then
                        node = NewNode(pNode, s, , , sFullDirectory)
                    End If
                    pNode = node

                Next
            End If
        End If
        ' The menu entry itself goes under the deepest folder.
        node = NewNode(pNode, menuName, url, img)
        If bIE Then
            ' The marker carries rtId in its url attribute. showTree reads it back and passes it
            ' to GetTreeGrp.
            If rtId <> "" Then
                NewNode(node, IIf(isView = False, "grpNode", "grpNode3"), rtId)
            End If
        End If

    End Sub

    ''' <summary>
    '''  Show the Tree
    ''' </summary>
    Public Sub showTree(ByVal nodes As Microsoft.Web.UI.WebControls.TreeNodeCollection, ByVal oMenuRoot As Xml.XmlElement)
        Dim oMenu As Xml.XmlElement
        Dim oNode As Microsoft.Web.UI.WebControls.TreeNode
        Dim iImg As imgType
        Dim sImg As String
        Dim sUrl As String = ""

        ' This also ends the recursion for leaves, although the caller checks the child count
        ' before recursing.
        If oMenuRoot.ChildNodes.Count = 0 Then
            Exit Sub
        End If
        Dim enumed As IEnumerator
        iImg = imgType.folder
        ' Loop through the object collection.
        enumed = oMenuRoot.ChildNodes.GetEnumerator()
        While enumed.MoveNext()
            oMenu = CType(enumed.Current, Xml.XmlElement)
            oNode = New Microsoft.Web.UI.WebControls.TreeNode()
            oNode.Text = oMenu.GetAttribute("text")
            oNode.ID = oMenu.GetAttribute("id")
            If Not oMenu.Attributes.GetNamedItem("url") Is Nothing Then
                sUrl = oMenu.GetAttribute("url")
            Else
                sUrl = ""
            End If

            If sUrl <> "" Then
                ' Links are encoded as "EsOuterLink,1,url" by ShowTree_OuterLink. Flag 1 opens the
                ' link in a new window, and all that follows the second comma is the URL.
                If sUrl.IndexOf(",") >= 0 Then
                    ' The split is limited to three parts, so commas inside the URL itself stay in
                    ' the third part.
                    If (sUrl.Split(",")(0) = "EsOuterLink") And (sUrl.Split(",").Length >= 3) Then
                        If sUrl.Split(",")(1) = "1" Then
                            oNode.Target = "_blank"
                            sUrl = sUrl.Split(New Char() {","c}, 3)(2)
                        End If
                    End If
                End If
                oNode.NavigateUrl = sUrl
            End If


            If Not oMenu.Attributes.GetNamedItem("img") Is Nothing Then
                ' NewNode always writes img as the enum's number, so nodes built here parse back
                ' to an imgType value. A missing attribute is treated as none.
                iImg = CInt(oMenu.GetAttribute("img"))
            Else
                iImg = imgType.none
            End If
            Select Case iImg
                Case imgType.none
                    sImg = ""
                Case imgType.folder
                    sImg = "../images/i03.gif"
                Case imgType.report
                    sImg = "../images/template.ico"
                Case imgType.rptQueryonly
                    sImg = "../images/query_template.ico"
                Case imgType.rptReadonly
                    sImg = "../images/readonly_template.ico"
                Case imgType.view
                    sImg = "../images/workbench_query.ico"
                Case imgType.wiHavedone
                    sImg = "../images/done.ico"
                Case imgType.wiTodo
                    sImg = "../images/to-do.ico"
            End Select
            If sImg <> "" Then
                oNode.ImageUrl = sImg
                oNode.ExpandedImageUrl = sImg
            End If
            nodes.Add(oNode)
            ' A group marker (grpNode: a template, grpNode3: a view, grpNode1/grpNode2: a task's to-do/done list; its url
            ' the template id or "<template>_<task>") becomes its node's source of children: the group tree that
            ' GetTreeGrp answers, each group opening the node's list filtered by its values.
            Dim oGrp As Xml.XmlElement = oMenu.SelectSingleNode("menu[starts-with(@text,'grpNode')]")
            If Not oGrp Is Nothing Then
                ' "grpNode" is seven characters, so Mid from position 8 yields the suffix. Val
                ' turns "" into flag 0 for templates, and "1", "2" or "3" into those flags. The
                ' url sent is the node's own link after outer-link decoding.
                oNode.TreeNodeSrc = "../Appfunc/GetTreeGrp.aspx?flag=" & Val(Mid(oGrp.GetAttribute("text"), 8)) & _
                    "&rtId=" & Server.UrlEncode(oGrp.GetAttribute("url")) & "&url=" & Server.UrlEncode(sUrl)
                ' The marker is removed before recursing, so it never becomes a visible child
                ' node.
                oMenu.RemoveChild(oGrp)
            End If
            ' recurse.
            If oMenu.ChildNodes.Count > 0 Then
                showTree(oNode.Nodes, oMenu)
            End If
        End While

    End Sub
    ''' <summary>
    ''' 添加子节点
    ''' </summary>
    ''' <param name="PNode"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function NewNode(ByRef PNode As Xml.XmlElement, ByVal text As String, Optional ByVal url As String = "", Optional ByVal img As imgType = imgType.none, Optional ByVal path As String = "", Optional ByVal tId As Long = -1) As Xml.XmlElement
        Dim node As Xml.XmlElement

        ' Nodes are only appended, so siblings appear in call order. The id attribute defaults to
        ' -1 when no tId is given.
        node = m_oXml.CreateElement("menu")
        PNode.AppendChild(node)
        node.SetAttribute("text", text)
        node.SetAttribute("path", path)
        ' A missing url is stored as an empty attribute. showTree treats that as "no link".
        If url Is Nothing OrElse url.Length = 0 Then : url = "" : End If
        node.SetAttribute("url", url)
        node.SetAttribute("img", img)
        node.SetAttribute("id", tId)
        Return node
    End Function

    Private Function ShowTree_Wi() As Boolean
        Dim hasGrp As Boolean
        Dim sUserFilter As String
        sUserFilter = publicCls.getComFilter(thisConn, Me)
        ' The filter value "all" means no restriction, so an empty filter is passed on.
        If sUserFilter = String.Format("all") Then
            sUserFilter = String.Empty
        End If
        Dim Menu As New ESCore.ESMenu
        Menu.conn(thisConn.m_state)
        ' Loads every workflow item (wfall) for the user and agent. Failure reports the error and
        ' falls through, so the function returns its default False.
        If Not Menu.GetWiTree(thisConn.m_state.userId, ESCore.CESEnum_wiState.wfall, Nothing, thisConn.m_login.agentId, 0, sUserFilter, "") Then
            errWindow.errDebug(Me, Menu.errNumber, Menu.errDescription, True)
            PubWeb.ReleaseComObject(Menu)
        Else
            If Menu.errNumber Then
                errWindow.errDebug(Me, Menu.errNumber, Menu.errDescription, True)
                PubWeb.ReleaseComObject(Menu)
                Return False
            End If

            Dim hMenu As ESCore.CESType_ESMenuItem
            Dim repId As String
            Dim iId As Integer
            Dim sizeMenu As Integer
            Dim sPath As String
            Dim sMenuPath As String
            Dim sTypePath As String
            Dim sNodeName As String
            Dim sToolTip As String
            Dim sUrl As String
            Dim hImgType As Integer
            Dim oParentNode As Xml.XmlElement = Nothing

            Dim nodeType As ESCore.CESEnum_wiState
            Dim temdrpId As String = ""
            Dim sTmpMenuPath As String = ""
            Dim sTmpPath As String = ""
            Dim oSelfNode As Xml.XmlElement = Nothing
            Dim oGroupNode As Xml.XmlElement = Nothing
            sizeMenu = Menu.Count
            ' Menu items are indexed from 1.
            For i As Integer = 1 To sizeMenu
                hMenu = Menu.Item(i)
                nodeType = CInt(hMenu.menu)
                ' Each item Id begins with "template/task" before any "-". For example, "12/34-x"
                ' gives repId "12" and iId 34.
                sTypePath = Split(hMenu.Id, "-")(0)
                repId = Split(sTypePath, "/")(0)
                iId = Split(sTypePath, "/")(1)
                sNodeName = hMenu.Name
                sPath = hMenu.path
                sMenuPath = hMenu.menu
                hasGrp = IIf(hMenu.hasGrp = 0, False, True)
                sToolTip = sNodeName & " (" & hMenu.menuPath & ")"
                If nodeType = ESCore.CESEnum_wiState.wftodo Then
                    oParentNode = oTodoRoot
                    sUrl = "../main/todolist.aspx?tid1=" & iId & "&repref=" & repId
                    ' This link is used by the per-path group nodes. It lists the template's to-do
                    ' items with tid1=0 instead of a single task.
                    temdrpId = "../main/todolist.aspx?tid1=0" & "&repref=" & repId
                    hImgType = imgType.wiTodo
                Else
                    oParentNode = oDoneRoot
                    sUrl = "../Appfunc/havedone.aspx?tid=" & iId & "&repref=" & repId
                    hImgType = imgType.wiHavedone
                End If
                If nodeType = ESCore.CESEnum_wiState.wftodo Then
                    ' For to-do items, consecutive items with the same menu value and path share
                    ' one group node. A change in either opens a new group, so the grouping relies
                    ' on the items arriving in that order.
                    If sTmpMenuPath = sMenuPath Then
                        If sPath <> sTmpPath Then
                            oSelfNode = NewNode(oParentNode, sPath, temdrpId, hImgType, , 0)
                            oGroupNode = oSelfNode
                        Else
                            oSelfNode = oGroupNode
                        End If
                    Else
                        oSelfNode = NewNode(oParentNode, sPath, temdrpId, hImgType, , 0)
                        oGroupNode = oSelfNode
                    End If
                    ' The to-do item sits under its group, with text "name (menuPath)" and its
                    ' path and task id.
                    oSelfNode = NewNode(oSelfNode, sToolTip, sUrl, hImgType, sPath, iId)
                Else
                    ' Every other state is listed flat under the done root, with the path prefixed
                    ' to the text.
                    oSelfNode = NewNode(oParentNode, sPath & "_" & sToolTip, sUrl, hImgType, , iId)
                End If
                If bIE Then
                    If hasGrp Then
                        ' The marker's url is "<template>_<task>", which becomes the rtId sent to
                        ' GetTreeGrp with flag 1 or 2.
                        NewNode(oSelfNode, IIf(nodeType = ESCore.CESEnum_wiState.wftodo, "grpNode1", "grpNode2"), repId & "_" & iId, , , iId)
                    End If
                End If

                ' Remembered for the next item's grouping decision.
                sTmpPath = sPath
                sTmpMenuPath = sMenuPath
            Next
            PubWeb.ReleaseComObject(Menu)
            Return True
        End If
    End Function
    Private Function showTree_tmp() As Boolean
        Dim cReps As New ESCore.ESMenu
        cReps.conn(thisConn.m_state)
        ' Loads the templates and views available to the user, taking replacerId into account. A
        ' failure reports the error and stops the build.
        If Not cReps.GetAll(thisConn.m_state.userId, thisConn.replacerId, False, Nothing) Then
            errWindow.errDebug(Me, cReps.errNumber, cReps.errDescription, True)
            PubWeb.ReleaseComObject(cReps)
            Return False
        Else
            Dim iRow As Integer
            Dim nodeType As imgType
            Dim hMenu As ESCore.CESType_ESMenuItem
            Dim menuPath As String
            Dim repId As String
            Dim itmType As String
            Dim url As String
            Dim hasGrp As Boolean
            Dim sizeMenu As Integer
            Dim sNodeName As String
            Dim sGrpId As String
            sizeMenu = cReps.Count
            sGrpId = ""
            For iRow = 1 To sizeMenu
                ' Reset for each row so that only rows flagged hasGrp get a group marker.
                sGrpId = ""
                hMenu = cReps.Item(iRow)
                menuPath = hMenu.menuPath
                itmType = hMenu.itmType
                sNodeName = hMenu.Name
                repId = hMenu.Id
                hasGrp = IIf(hMenu.hasGrp = 0, False, True)
                If hasGrp Then
                    sGrpId = repId
                End If
                ' The item type picks both the icon and the target page. V is a view, Q is
                ' query-only, TRW, TW and TRWC are editable reports, and TR is read-only.
                Select Case itmType
                    Case "V"
                        nodeType = imgType.view
                        url = "../Appfunc/view.aspx?repref=" & repId & "&name=" & Server.UrlEncode(sNodeName)
                    Case "Q"
                        nodeType = imgType.rptQueryonly
                        url = "../Appfunc/main.aspx?repref=" & repId & "&aepUrl=rcFrame.aspx&flag=" & itmType & _
                            "&isReadOnly=0"
                    Case "TRW", "TW", "TRWC"
                        nodeType = imgType.report
                        url = "../Appfunc/rcFrame.aspx?repref=" & repId & "&flag=" & itmType
                    Case "TR"
                        nodeType = imgType.rptReadonly
                        url = "../Appfunc/rcFrame.aspx?repref=" & repId & "&flag=" & itmType
                End Select
                ' Views get the grpNode3 marker and all other types get grpNode, via the isView
                ' argument.
                addMenu(menuPath, sNodeName, nodeType, url, sGrpId, itmType = "V")
                If bIsNewForm Then
                    ' Records that the user's default new-form template is present and which type
                    ' it has, for scriptNewForm.
                    If repId = sNewRtId Then
                        bExistNewForm = True
                        sNewFormFlag = itmType
                    End If
                End If
            Next
            PubWeb.ReleaseComObject(cReps)
            Return True
        End If
    End Function
    Private Function ShowTree_OuterLink() As Boolean

        Dim ls As New ESWCom10.ESOuterLinks
        Dim lnk As ESWCom10.ESOuterLink
        Dim i As Integer
        Dim sUrl As String
        Dim sUserAcl As String = ""
        Dim sHttp As String = "http://"
        Dim acls As New ESSa10.ESUserRoles
        Dim j As Integer
        Dim bOK As Boolean
        Try
            ls.conn(thisConn.m_state)
            If Not ls.GetAll Then
                errWindow.errDebug(Me, ls.errNumber, ls.errDescription, True)
                PubWeb.ReleaseComObject(ls)
                Return False
            End If
            ' With no links, the user's roles are not loaded. Finally still releases ls.
            If ls.Count = 0 Then Return True
            acls.Connect(thisConn.m_state)
            If Not acls.getUserRoles(ESSa10.CESEnum_RoleType.esRole, thisConn.m_state.userId, 1, Nothing) Then
                errWindow.errDebug(Me, acls.errNumber, acls.errDescription, True)
                PubWeb.ReleaseComObject(acls)
                Return False
            End If
            For j = 1 To acls.Count
                ' Builds a comma-delimited list with commas on both sides, for example ",3,15,".
                ' Matching ",id," then cannot match inside a longer id: role 5 does not match
                ' ",15,".
                sUserAcl &= IIf(sUserAcl = "", ",", "") & acls.item(j).roleId & ","
            Next
            PubWeb.ReleaseComObject(acls)
            For i = 1 To ls.Count
                lnk = ls.Item(i)
                If lnk.ifShow Then
                    bOK = False
                    ' A link is shown only if at least one of its roles is held by the user. A
                    ' link with an empty role list is never shown.
                    For j = 1 To ls.Item(i).Acl.Count()
                        If sUserAcl.Contains("," & ls.Item(i).Acl.Item(j).roleId & ",") Then
                            bOK = True
                            Exit For
                        End If
                    Next
                    If bOK Then
                        sUrl = ClearSpaceChar(lnk.url) & ""
                        If InStr(sUrl.ToLower(), sHttp) = 0 AndAlso InStr(sUrl.ToLower(), "https://") = 0 Then
                            sUrl = sHttp & sUrl
                        End If
                        sUrl &= GetParas(sUrl, lnk.Paras)
                        If lnk.ifOpen Then
                            ' Links that open in a new window are encoded as "EsOuterLink,1,url".
                            ' showTree decodes this into a "_blank" target.
                            sUrl = "EsOuterLink" & "," & "1" & "," & sUrl
                        End If
                        ' The link's class full name serves as the comma-separated folder path.
                        addMenu(lnk.ClassFullName, lnk.name, imgType.report, sUrl)

                    End If
                End If
                lnk = Nothing
            Next
            ShowTree_OuterLink = True
        Catch ex As Exception
            ' Any failure is rethrown as a plain Exception whose message is the original's full
            ' text.
            Throw New Exception(ex.ToString)
        Finally
            PubWeb.ReleaseComObject(ls)
        End Try
    End Function
    Function isNewForm() As Boolean
        Dim objUser As New ESSa10.ESUser
        Dim objOpt As ESSa10.CESType_UserOption
        objOpt = New ESSa10.CESType_UserOption

        objUser.conn(thisConn.m_state)
        ' Loads the current user so that option 0 can be read.
        objUser.GetOne(1, thisConn.m_state.userId, Nothing, False, False, False, False)

        objOpt = objUser.GetOption(0)
        isNewForm = False

        ' Only when DftWin is 4 is the option's DftRtId kept for matching against the template
        ' list.
        If objOpt.DftWin = 4 Then
            sNewRtId = objOpt.DftRtId
            isNewForm = True
        End If
        PubWeb.ReleaseComObject(objUser)
    End Function
    Private Sub scriptNewForm(ByVal b As Boolean)
        Dim script As String
        If b Then
            ' Exposes the match result to client script as the variables ret, rtId and
            ' newFormFlag.
            script = "var ret;ret=true;var rtId;rtId='" & sNewRtId & "';var newFormFlag;newFormFlag='" & sNewFormFlag & "'"
        Else
            script = "var ret;ret=false;var rtId;rtId='';var newFormFlag;newFormFlag=''"
        End If
        Call errWindow.innerScript(Me, script, "JavaScript", "showMsgClientScript", False, 1)
    End Sub


    Private Sub tvTreeView_Expand(ByVal sender As Object, ByVal e As Microsoft.Web.UI.WebControls.TreeViewClickEventArgs) Handles tvTreeView.Expand
        Dim i As String
        i = "ss"
    End Sub

    Private Sub tvTreeView_SelectedIndexChange(ByVal sender As Object, ByVal e As Microsoft.Web.UI.WebControls.TreeViewSelectEventArgs) Handles tvTreeView.SelectedIndexChange
        Dim i As String
        i = "ss"
    End Sub
End Class
