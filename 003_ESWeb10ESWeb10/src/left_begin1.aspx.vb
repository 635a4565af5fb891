' Builds the page's left navigation TreeView from the user's workflow items, forms, views and
' external links. On the first load, Page_Load calls several builders in a fixed order; each one
' appends menu elements under oMenuRoot, an XML element owned by m_oXml. showTree then converts
' that XML recursively into TreeView nodes. A menu element that carries an "expand" attribute
' becomes a PopulateOnDemand node. Expanding such a node raises TreeNodePopulate, which decodes
' the node value and builds grouping child nodes from a recordset through addGrpMenu and
' setGrpMenu. User options are loaded once per page instance and cached in m_bUoGot and
' m_oUserOption.
Imports System.Web
Imports System.Xml
Imports System.Web.UI
Imports System.Web.UI.WebControls
Partial Public Class left_begin1
    Inherits ESWeb10.ESBasePage

    Dim Uid As String
    ''' <summary>
    ''' Owner document for every menu element. oMenuRoot is created from it but never appended to
    ''' it, so all XPath lookups in addMenu start at oMenuRoot itself.
    ''' </summary>
    Dim m_oXml As New XmlDocument
    Dim oMenuRoot As XmlElement
    ''' <summary>
    ''' Workflow branch roots, created only when thisConn.HasWorkFlow is set. ShowTree_Wi hangs
    ''' items under oTodoRoot and oDoneRoot; oDoingRoot receives no children in this page.
    ''' </summary>
    Dim oTodoRoot, oDoneRoot, oDoingRoot As XmlElement
    '新建单据相关
    Dim m_sNewRtId As String '新建单据的表单id
    ''' <summary>
    ''' Set by showTree_tmp when a listed form id equals m_sNewRtId. Page_Load reads it to emit the
    ''' new-form script, and showTree reads it to suppress the default selection.
    ''' </summary>
    Dim m_bExistNewForm As Boolean '登录后是否直接进入新建单据页面
    Dim m_sNewFormFlag As String '新单据的flag
    ''' <summary>
    ''' Assigned by GetViewRs and read later by setGrpMenu to map view field names, so on the view
    ''' path GetViewRs must run first.
    ''' </summary>
    Dim moQry As ESCore.ESQry
    Dim moRoot As XmlElement '用户组
    ''' <summary>
    ''' Child collection of the node being expanded, set in TreeNodePopulate. setGrpMenu attaches
    ''' top-level grouping nodes here.
    ''' </summary>
    Dim m_oGrpRootNodes As TreeNodeCollection '某个表单的分组根节点下所有子节点
    '用户设置
    Private m_bUoGot As Boolean = False
    ''' <summary>
    ''' Cache filled by GetUserOption, guarded by m_bUoGot. It is also handed to
    ''' publicCls.getComFilter together with that flag.
    ''' </summary>
    Private m_oUserOption As ESSa10.CESType_UserOption

    Private bIE As Boolean = True 'mark是否为IE浏览器，目前只有IE才能正常用

    ''' <summary>
    ''' The numeric value of each member is stored as the "img" attribute by NewNode and mapped back
    ''' to an icon path in showTree. none and folder share one icon.
    ''' </summary>
    Public Enum imgType
        none = -1
        folder = 0
        report = 1   '普通新建
        rptReadonly = 2  '新建只读（只查询）
        rptQueryonly = 3  '只能用于查询
        view = 4
        wiTodo = 5
        wiHavedone = 6
        waitLoading = 7
    End Enum
    ''' <summary>
    ''' The tree is built only on the first request; postbacks, including on-demand population,
    ''' rebuild nothing here.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles Me.Load

        ' A session flag equal to 1 ends the response at once, before any tree is built.
        If Session("BeyondLicense") = 1 Then
            Response.End()
        End If

        ' Without a connection object in session the page is left empty, because every builder
        ' depends on thisConn.
        If Session("conn") Is Nothing Then
            Exit Sub
        End If
        If IsPostBack = False Then

            Uid = thisConn.m_state.userId
            Me.Page.DataBind()

            Session("target") = "main"

            ' Clearing Nodes first matters: showTree's default-selection test relies on the root
            ' collection being empty when the first top-level node is built.
            Call InitTree()


            '创建Xml
            oMenuRoot = m_oXml.CreateElement("menus") '树的根节点

            '若用了流程
            If thisConn.HasWorkFlow Then

                ' These three branches are created before ShowTree_Wi, which appends under
                ' oTodoRoot and oDoneRoot. Their position in the XML also fixes their display
                ' order at the top of the tree.
                oTodoRoot = newNode(oMenuRoot, mRm.GetString("S00009"), "../main/todolist.aspx", imgType.none)
                oDoneRoot = newNode(oMenuRoot, mRm.GetString("S00002"), "../Appfunc/havedone.aspx", imgType.none)
                oDoingRoot = newNode(oMenuRoot, mRm.GetString("S00185"), "../Appfunc/doing.aspx", imgType.none)

                ' A failed workflow load abandons the whole tree, so nothing is rendered.
                If Not ShowTree_Wi() Then
                    Exit Sub
                End If
            End If

            'out soft 
            If bIE AndAlso Not thisConn.workByReplacer Then
                Dim excel As XmlElement

                ' Folder node with an empty url, so showTree makes it expand-only; its two
                ' children are fixed tool links.
                excel = newNode(oMenuRoot, mRm.GetString("S00001"), "", imgType.none)
                newNode(excel, mRm.GetString("S00278"), "../Appfunc/downloadXl.aspx", imgType.report)
                newNode(excel, mRm.GetString("S00184"), "../Appfunc/saveByXl.aspx", imgType.report)
            End If

            '所有其他单据,仅当添加了表单才进行操作，否则就只显示到ESRPT为止的节点
            '单据增加到用户组、单据分类下
            '如果单据为只读，则增加到“只读单据”栏目下
            If Not showTree_tmp() Then Exit Sub

            ' m_bExistNewForm is only set inside showTree_tmp, so this check must follow that
            ' call.
            If m_bExistNewForm Then
                scriptNewForm()
            End If

            '所有外部连接
            If Not thisConn.workByReplacer AndAlso Not ShowTree_OuterLink() Then
                Exit Sub
            End If

            '打印树
            showTree(Me.tvTreeView.Nodes, oMenuRoot)
        End If
    End Sub

    ''' <summary>
    ''' Targets every node link to the "main" frame and empties the tree before it is rebuilt.
    ''' </summary>
    Private Sub InitTree()
        With tvTreeView
            .Target = "main"
            .Nodes.Clear()
        End With

    End Sub
    '在添加或者修改工作名称的时候创建一个录入单据，使表名与人员编号相关，
    '在录入过程中可以输入一些特殊的符号，最后保存的时候将这些符号转换为表名包含的符号，
    '以产生不同的表名。向这里的表名中也可能输入一些特殊的符号，为防止错误，在传入表名的时候可以从这里通过，
    '将表名中所有的空格去除，得到没有空格的表名。
    Private Function ClearSpaceChar(ByVal sChar As String)

        ' The result is built by appending each 1-based character whose Trim is not empty, so " a
        ' b\t" yields "ab". With an empty or all-blank input nothing is appended and the result
        ' stays Nothing; the caller appends "" to turn that into an empty string.
        Dim i As Integer
        Dim str As String
        '将传入字符串除空格之外的所有字符联接起来返回
        '去掉所有空格和tab
        For i = 1 To Len(sChar)
            str = Mid(sChar, i, 1)
            If (str.Trim = "") Then
            Else
                ClearSpaceChar = ClearSpaceChar & str
            End If
        Next
    End Function


    Private Function GetParas(ByVal sPath As String, ByVal sPara As String) As String
        Dim sParas(), sPair(), t As String
        If sPara = "" Then
            GetParas = ""
        Else
            ' Each "||"-separated entry must contain a "|" so that sPair(1) exists.
            sParas = Split(sPara, "||")

            For i As Integer = 0 To sParas.Length - 1
                sPair = Split(sParas(i), "|")
                If sPair(1) = mRm.GetString("S00630") Then
                    sPair(1) = thisConn.UserLoginName
                ElseIf sPair(1) = "1" Then
                    sPair(1) = thisConn.UserLoginName
                End If
                t = sPair(0) & "=" & sPair(1)
                GetParas = IIf(GetParas = "", t, GetParas & "&" & t)
            Next

            ' The separator depends on sPath. If it ends with "?", the pairs are appended bare. If
            ' it has "?" elsewhere, they are prefixed with "&". Otherwise they are prefixed with
            ' "?". An empty pair list gives "" in every case.
            If InStr(1, sPath, "?") > 0 Then
                If sPath.IndexOf("?") = Len(sPath) - 1 Then
                    GetParas = IIf(GetParas = "", "", GetParas)
                Else
                    GetParas = IIf(GetParas = "", "", "&" & GetParas)
                End If
            Else
                GetParas = IIf(GetParas = "", "", "?" & GetParas)
            End If
        End If
    End Function

    ''' <summary>
    ''' 添加外部连接目录
    ''' </summary>
    ''' <param name="sFullDirectory">外部连接目录，可以是个1级目录：“目录1”,或者2级目录"目录1,子目录1,子目录2",也可以是""（代表放在esdoc下）</param>
    ''' <param name="menuName"></param>
    ''' <param name="img"></param>
    ''' <param name="url"></param>
    ''' <remarks></remarks>
    Public Sub addMenu(ByVal sFullDirectory As String, ByVal menuName As String, ByVal img As imgType, ByVal url As String, Optional ByVal rtId As String = "", Optional ByVal isView As Boolean = False)
        ' Finds or creates the folder chain named by sFullDirectory, then appends a leaf menu node
        ' for the item under the deepest folder.
        Dim xmlNode As XmlElement '父节点
        Dim sDR() As String


        ' An empty directory maps to the folder named by resource S00003, so the item is never
        ' attached directly to the root.
        If sFullDirectory = "" Then sFullDirectory = mRm.GetString("S00003") 'esdoc

        ' Folder elements store their comma-joined path in the "path" attribute, so a single
        ' descendant search finds an existing folder at any depth. Leaf nodes have an empty path
        ' and never match.
        xmlNode = CType(oMenuRoot.SelectSingleNode("descendant::menu[@path=" & XPathLiteral(sFullDirectory) & "]"), XmlElement)
        If xmlNode Is Nothing Then '找不到

            ' A single-level name is created directly under the root, with its own name as its
            ' path.
            If sFullDirectory.IndexOf(",") < 0 Then '1级
                '新建一个目录节点
                Dim e As XmlElement
                e = NewNode(oMenuRoot, sFullDirectory, "", imgType.none, sFullDirectory)
                xmlNode = e
            Else
                '2级目录，判断每个节点是否存在，不存在则添加
                Dim aDir As String
                Dim sTmp() As String
                Dim i, iCount As Integer
                Dim e1 As XmlElement


                ' For "A,B,C" the loop builds the prefixes "A", "A,B" and "A,B,C". Each prefix is
                ' searched only among the children of the current node and is created there if
                ' missing, carrying the prefix as its path so that later searches find it.
                sDR = sFullDirectory.Split(",")
                iCount = UBound(sDR)
                For i = 0 To iCount
                    aDir = sDR(i)
                    If i = 0 Then
                        xmlNode = oMenuRoot
                    End If
                    ' The temporary array is resized to i+1 elements on each pass, so that Join
                    ' sees only the current prefix.
                    ReDim sTmp(i) '必须重新指定
                    Array.Copy(sDR, 0, sTmp, 0, i + 1)
                    sFullDirectory = Join(sTmp, ",")
                    e1 = CType(xmlNode.SelectSingleNode("menu[@path=" & XPathLiteral(sFullDirectory) & "]"), XmlElement)
                    If e1 Is Nothing Then
                        e1 = NewNode(xmlNode, aDir, "", imgType.none, sFullDirectory)
                    End If
                    xmlNode = e1
                Next
            End If
        End If
        Dim newXmlNode As XmlElement
        ' The leaf keeps the default empty path and id -1.
        newXmlNode = NewNode(xmlNode, menuName, url, img)
        If bIE Then '非IE暂不支持有分组属性的表单
            If rtId <> "" Then
                ' Grouped forms get "grpNode0_<rtId>", and grouped views get "grpNode3_<rtId>".
                ' TreeNodePopulate parses this later through the node value.
                newXmlNode.SetAttribute("expand", IIf(isView = False, "grpNode0", "grpNode3") & "_" & rtId)
            End If
        End If
    End Sub

    ''' <summary>
    ''' 递归拼树
    ''' </summary>
    ''' <param name="nodes">asp:TreeView控件的Nodes属性，每一次递归会添加传入的TreeNodeCollection下</param>
    ''' <param name="oMenuRoot">为树节点的根节点，一开始为“树控件中最高一级节点的父节点”，下面的子节点多为Dom树的节点</param>
    ''' <remarks></remarks>
    Sub showTree(ByVal nodes As TreeNodeCollection, ByVal oMenuRoot As XmlElement)
        ' Depth-first conversion: each child element becomes a TreeNode added to nodes, and its
        ' own children are converted into that node's ChildNodes.
        If oMenuRoot.ChildNodes.Count = 0 Then Exit Sub
        Dim flag As Integer = -1
        Dim img As imgType = imgType.folder
        Dim value As String
        Dim node As TreeNode
        Dim e As XmlElement
        Dim path As String = "" '树路径
        Dim imgPath As String = ""
        For Each e In oMenuRoot.ChildNodes
            node = New TreeNode

            node.Text = e.GetAttribute("text")
            ' The check reads the root collection rather than nodes. After the first top-level
            ' node is added, the count is no longer zero, so only that node can be pre-selected,
            ' and only when no new-form page is pending.
            If Not (Me.m_bExistNewForm) AndAlso Me.tvTreeView.Nodes.Count = 0 Then
                node.Selected = True
                '如果没有次级目录，且是一级目录的第一个单据，默认选择其为选中项
            End If

            ' The value comes from the "id" attribute: -1 for plain menu nodes, 0 for workflow
            ' folder nodes, and the workflow node id for workflow items.
            node.Value = e.GetAttribute("id") '树节点值

            node.Expanded = False

            ' NewNode always writes "url", so an empty url is what marks a node without a link.
            If (e.Attributes.GetNamedItem("url") IsNot Nothing) Then
                path = e.GetAttribute("url") '树路径
            Else
                path = ""
            End If
            '点击表单节点，应该直接打开表的新建表单面面
            If (path <> "") Then
                ' A node with a url and children or an expand marker gets SelectExpand; with a url
                ' only it gets Select. Without a url, children or an expand marker give Expand,
                ' and otherwise None.
                node.SelectAction = CType(IIf(e.ChildNodes.Count > 0 OrElse e.HasAttribute("expand"), TreeNodeSelectAction.SelectExpand, TreeNodeSelectAction.Select), TreeNodeSelectAction) '如果有url路径，那么就链接到指定链接，并且在此节点是展开的，否则是不能够展开的
            Else
                node.SelectAction = CType(IIf(e.ChildNodes.Count > 0 OrElse e.HasAttribute("expand"), TreeNodeSelectAction.Expand, TreeNodeSelectAction.None), TreeNodeSelectAction)
            End If
            If e.HasAttribute("expand") Then '判断当前节点是否需要出发展开gview的操作
                ' The value is overwritten as "<expand>|<url>", for example
                ' "grpNode0_12|../Appfunc/rcFrame.aspx?repref=12&flag=TW". TreeNodePopulate splits
                ' this on "|".
                node.PopulateOnDemand = True
                node.Value = e.GetAttribute("expand") & "|" & path  'PopulateOnDemand,引发TvTree TreeNodePopulate事件以载入子节点,此处插表名
            End If

            '将树路径转换成软件需要的路径，
            If path <> "" Then
                If path.IndexOf(",") >= 0 AndAlso (path.Split(",")(0) = "EsOuterLink" And path.Split(",").Length >= 3) Then
                    If path.Split(",")(1) = "1" Then
                        node.Target = "_blank"
                        path = path.Split(New Char() {","c}, 3)(2)
                    End If

                End If
                node.NavigateUrl = path
            End If

            '设置节点的img属性
            If (e.Attributes.GetNamedItem("img") IsNot Nothing) Then
                ' The stored numeric string, such as "5", converts back to the enum, here wiTodo.
                img = CType(e.GetAttribute("img"), imgType)
            Else
                img = imgType.none
            End If

            Select Case img
                Case imgType.none
                    imgPath = "../images/i03.gif"
                Case imgType.folder
                    imgPath = "../images/i03.gif"
                Case imgType.report
                    imgPath = "../images/template.ico"
                Case imgType.rptReadonly
                    imgPath = "../images/readonly_template.ico"
                Case imgType.rptQueryonly
                    imgPath = "../images/query_template.ico"
                Case imgType.view
                    imgPath = "../images/workbench_query.ico"
                Case imgType.wiTodo
                    imgPath = "../images/to-do.ico"
                Case imgType.wiHavedone
                    imgPath = "../images/done.ico"
                Case imgType.waitLoading
                    imgPath = "../images/nodes-loader.gif"
            End Select

            '设置节点图片
            If Not (imgPath = "") Then
                node.ImageUrl = imgPath  '需要修改为其他节点的图片
            End If
            '添加到nodes数组
            nodes.Add(node)

            '判断e（XmlElement）是否还有子节点，如果有，的那么node（TreeNode）也添加子节点。
            If e.ChildNodes.Count > 0 Then
                ' Recursion runs only after nodes.Add, so each node is already in the tree when
                ' its children are built.
                showTree(node.ChildNodes, e)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Every attribute is always written, so url, img, path and id exist on each element; showTree
    ''' depends on this. The element is appended to PNode before it is returned.
    ''' </summary>
    Private Function NewNode(ByRef PNode As XmlElement, ByVal text As String, Optional ByVal url As String = "", Optional ByVal img As imgType = imgType.none, Optional ByVal path As String = "", Optional ByVal tId As Long = -1) As XmlElement
        Dim oSelfMenu As XmlElement '自身节点
        oSelfMenu = m_oXml.CreateElement("menu")
        '将节点与父节点链接
        PNode.AppendChild(oSelfMenu)
        '设置节点的属性
        oSelfMenu.SetAttribute("text", text)
        oSelfMenu.SetAttribute("path", path)
        If url Is Nothing OrElse url.Length = 0 Then url = ""
        oSelfMenu.SetAttribute("url", url)
        ' CStr on the enum yields its numeric value, for example "4" for view.
        oSelfMenu.SetAttribute("img", CStr(img))
        oSelfMenu.SetAttribute("id", CStr(tId))
        Return oSelfMenu
    End Function

    ''' <summary>
    ''' Loads workflow items and files them under the to-do and done branches. It returns False on
    ''' any component error, which stops Page_Load from rendering the tree.
    ''' </summary>
    Private Function ShowTree_Wi() As Boolean
        '添加流程节点
        Dim i As Integer
        Dim moMenu As ESCore.ESMenu
        Dim imgMark As imgType 'img标记
        Dim showFlag As inc.CesEnum_ShowDoneWiType
        Dim whichState As ESCore.CESEnum_wiState
        Dim parentNode As XmlElement = Nothing
        Dim tmpNode As XmlElement
        Dim wNode As XmlElement
        Dim repRfid As String
        Dim wiQrystr As String
        Dim hasGrp As Boolean
        Dim sFilter As String = ""

        '默认显示所有
        whichState = ESCore.CESEnum_wiState.CesWiBoth
        ' A user option of CesShowDoneWiNo limits loading to to-do items. CesShowDoneWiFilter
        ' keeps both states but passes the common workflow filter to GetWiTree.
        showFlag = GetUserOption.ShowDoneWi
        If showFlag = inc.CesEnum_ShowDoneWiType.CesShowDoneWiNo Then
            '不显示已办
            whichState = ESCore.CESEnum_wiState.CesWiOnly
        ElseIf showFlag = inc.CesEnum_ShowDoneWiType.CesShowDoneWiFilter Then

            '显示但受工作流公共过滤器的限制
            '由于效率问题，不根据readid过滤已经按流程表设为只读的表单节点
            sFilter = publicCls.getComFilter(thisConn, Me, m_bUoGot, m_oUserOption)
        End If

        '获取所有流程信息
        moMenu = New ESCore.ESMenu
        moMenu.conn(thisConn.m_state)

        With moMenu
            ' When GetWiTree fails, the error is reported and the With block ends without a
            ' Return, so the function yields its default value, False.
            If Not .GetWiTree(thisConn.m_state.userId, whichState, Nothing, thisConn.m_login.agentId, 0, sFilter, "") Then
                errWindow.errDebug(Me, .errNumber, .errDescription, True)
                ReleaseComObject(moMenu)
            Else
                ' A successful call that still reports a nonzero error number is treated as a
                ' failure.
                If .errNumber <> 0 Then '只要返回值不为零，就弹出报错窗口
                    errWindow.errDebug(Me, .errNumber, .errDescription, True)
                    ReleaseComObject(moMenu)
                    Return False
                End If

                '为查到数据
                For i = 1 To .Count
                    Dim menuItem As ESCore.CESType_ESMenuItem
                    Dim itmId, itmName As String
                    Dim wifId As Integer
                    Dim path, ParentPath As String
                    Dim lastParentPath As String
                    Dim lastParentAttr As String
                    '分割itemid
                    menuItem = .Item(i)
                    ' The item's menu field serves twice: as the item state here, and as the
                    ' grouping key ParentPath below.
                    whichState = CType(menuItem.menu, ESCore.CESEnum_wiState)
                    ' Id is split at "-" and then at "/". For example, "12/7-x" gives repRfid "12"
                    ' and wifId 7.
                    itmId = Split(menuItem.Id, "-")(0)
                    repRfid = Split(itmId, "/")(0)
                    wifId = Split(itmId, "/")(1)
                    itmName = menuItem.Name '表名称（如有多个流程节点，会多一个尾巴：流程节点名称）
                    path = menuItem.path  '表分组
                    ParentPath = menuItem.menu ' 未启动，已完成，已退回，已否决
                    hasGrp = CType(menuItem.hasGrp, Boolean)

                    '判断itemid，如果不是表单节点id，那么是流程节点
                    wiQrystr = itmName + " (" + menuItem.menuPath + ")"
                    Dim qryStrFiles As String
                    Dim imgUrl As String
                    ' To-do items link to the to-do list for their workflow node. imgUrl is the
                    ' same list with tid1=0 and is used for the group folder. Other items go to
                    ' the done list.
                    If whichState = ESCore.CESEnum_wiState.CesWiOnly Then
                        parentNode = oTodoRoot
                        qryStrFiles = "../main/todolist.aspx?tid1=" + wifId.ToString + "&repref=" + repRfid
                        imgUrl = "../main/todolist.aspx?tid1=0&repref=" + repRfid
                        imgMark = imgType.wiTodo
                    Else
                        parentNode = oDoneRoot
                        qryStrFiles = "../Appfunc/havedone.aspx?tid=" + wifId.ToString + "&repref=" + repRfid
                        imgMark = imgType.wiHavedone
                    End If

                    '用户组
                    If whichState = ESCore.CESEnum_wiState.CesWiOnly Then
                        ' Grouping compares each item with the previous one only. A new folder is
                        ' created whenever the state or path changes, so items with the same path
                        ' must arrive adjacent, or the folder is repeated.
                        If (ParentPath = lastParentAttr) Then
                            If (path <> lastParentPath) Then
                                tmpNode = NewNode(parentNode, path, imgUrl, imgMark, "", 0)
                                wNode = tmpNode
                            Else
                                tmpNode = wNode
                            End If
                        Else
                            'add parentPath
                            tmpNode = NewNode(parentNode, path, imgUrl, imgMark, "", 0)
                            wNode = tmpNode
                        End If
                        ' The to-do item goes under its group folder, with text "name (menuPath)"
                        ' and the workflow node id as its id.
                        tmpNode = NewNode(tmpNode, wiQrystr, qryStrFiles, imgMark, , wifId)
                    Else
                        ' Done items are flat under oDoneRoot, with the path prefixed to the text,
                        ' for example "path_name (menuPath)".
                        tmpNode = NewNode(parentNode, path & "_" & wiQrystr, qryStrFiles, imgMark, , wifId)
                    End If
                    If bIE Then '非IE暂不支持有分组属性的表单
                        If hasGrp Then
                            'wiId用作tId
                            tmpNode.SetAttribute("expand", IIf(whichState = ESCore.CESEnum_wiState.CesWiOnly, "grpNode1", "grpNode2") & "_" & repRfid & "_" & wifId)
                        End If
                    End If
                    lastParentPath = path
                    lastParentAttr = ParentPath
                Next
                ReleaseComObject(moMenu)
                Return True
            End If
        End With
    End Function

    ''' <summary>
    ''' Adds one menu node per form or view returned for the user and replacer, placing each under
    ''' its menu path through addMenu.
    ''' </summary>
    Private Function showTree_tmp() As Boolean
        Dim oMenu As ESCore.ESMenu
        Dim path, flag, Name, id As String
        Dim link As String
        Dim hasgrp As Boolean
        Dim imgMark As imgType 'img标记

        oMenu = New ESCore.ESMenuClass()
        oMenu.conn(thisConn.m_state)

        If Not oMenu.GetAll(thisConn.m_state.userId, thisConn.replacerId, False, Nothing) Then
            errWindow.errDebug(Me, oMenu.errNumber, oMenu.errDescription, True) : ReleaseComObject(oMenu) : Return False
        End If
        Dim iAllCount As Integer
        Dim bDoNewForm As Boolean = False
        '如果有权限创建新单据会默认弹出新建窗口
        If Me.Request.UrlReferrer IsNot Nothing AndAlso Me.Request.UrlReferrer.ToString().IndexOf("frameset.aspx") > 0 Then
            bDoNewForm = isNewForm()
        End If
        iAllCount = oMenu.Count
        Dim Groups As String  '存放分组id
        Groups = ""
        For i As Integer = 1 To iAllCount
            ' Groups is reset for each item, so only items with a grouping pass their id to
            ' addMenu and receive an expand marker.
            Groups = "" '存放分组id
            With oMenu
                Dim menuNode As ESCore.CESType_ESMenuItem
                menuNode = oMenu.Item(i)
                path = menuNode.menuPath '表路径
                flag = menuNode.itmType '表的属性（单据，只读，查询）
                Name = menuNode.Name '表名称
                id = menuNode.Id ' 表的id（os_recid）
                hasgrp = CType(menuNode.hasGrp, Boolean)
                If hasgrp Then Groups = id ' 是否含用户组
                ' The item type chooses the icon and link. For example, "TR" gives the read-only
                ' icon and rcFrame.aspx?repref=<id>&flag=TR, while "Q" opens main.aspx with
                ' rcFrame as the inner page.
                Select Case flag
                    Case "V"
                        imgMark = imgType.view
                        link = "../Appfunc/view.aspx?repref=" & id & "&name=" & Server.UrlEncode(Name)
                    Case "Q"
                        imgMark = imgType.rptQueryonly
                        link = "../Appfunc/main.aspx?repref=" & id & "&aepUrl=rcFrame.aspx&flag=" & flag & "&isReadOnly=0"
                    Case "TRW", "TW", "TRWC"
                        imgMark = imgType.report
                        link = "../Appfunc/rcFrame.aspx?repref=" & id & "&flag=" & flag
                    Case "TR"
                        imgMark = imgType.rptReadonly
                        link = "../Appfunc/rcFrame.aspx?repref=" & id & "&flag=" & flag
                End Select

                '调用方法添加节点
                Me.addMenu(path, Name, imgMark, link, Groups, flag = "V")  ' 添加Menu节点
                If bDoNewForm Then

                    ' Also records the matching item's type, which scriptNewForm passes to the
                    ' client.
                    If id = m_sNewRtId Then
                        '是否需要新建单据
                        m_bExistNewForm = True
                        m_sNewFormFlag = flag
                    End If
                End If
            End With
        Next

        ReleaseComObject(oMenu)
        Return True
    End Function
    ''' <summary>
    ''' 外部连接
    ''' </summary>
    ''' <remarks></remarks>
    Private Function ShowTree_OuterLink() As Boolean
        ' Adds each external link that is marked visible and that one of the user's roles may see,
        ' placing it under its class path through addMenu.
        Dim oOutLinks As ESWCom10.ESOuterLinks
        Dim oUserRoles As ESSa10.ESUserRoles
        Dim bRight As Boolean
        Dim i, rolesCount, iCount As Integer
        Dim loginPath As String = "http://"
        Dim tmp, roleStr, link As String

        oOutLinks = New ESWCom10.ESOuterLinksClass()
        oUserRoles = New ESSa10.ESUserRolesClass

        Try
            oOutLinks.conn(thisConn.m_state)
            If Not oOutLinks.GetAll Then
                errWindow.errDebug(Me, oOutLinks.errNumber, oOutLinks.errDescription, True)
                ReleaseComObject(oOutLinks)
                Return False
            End If
            ' With no links there is nothing to filter, so success is returned without loading
            ' roles.
            If oOutLinks.Count = 0 Then '当出现出现某个版本没有外部连接，修改数据库出现错误时，此时会出现外部连接莫名其妙没了的情况，通过以下语句显示
                Return True
            End If

            '获取用户权限
            oUserRoles.Connect(thisConn.m_state)
            If Not oUserRoles.getUserRoles(ESSa10.CESEnum_RoleType.CesRgRole, thisConn.m_state.userId, 1, Nothing) Then
                errWindow.errDebug(Me, oUserRoles.errNumber, oUserRoles.errDescription, True)
                ReleaseComObject(oUserRoles)
                Return False
            End If
            roleStr = ""
            ' Builds a comma-delimited role list such as ",5,9,". The later Contains(",id,") test
            ' then matches whole ids only, so role 1 does not match 11.
            For rolesCount = 1 To oUserRoles.Count
                roleStr = roleStr & IIf(roleStr = "", "," & oUserRoles.Item(rolesCount).roleId & ",", oUserRoles.Item(rolesCount).roleId & ",")
            Next
            ReleaseComObject(oUserRoles)

            '拼接 Xml 树
            iCount = oOutLinks.Count
            For i = 1 To iCount
                With oOutLinks.Item(i)
                    If .ifShow Then
                        bRight = False '一确保每个用户每个角色都不能超越自己的权限就办到
                        ' Access is granted as soon as any ACL entry's role appears in the user's
                        ' list.
                        For rolesCount = 1 To oOutLinks.Item(i).Acl.Count '一个用户可以有多个角色，但只要任何一个角色具有相应的权限即可
                            If roleStr.Contains("," & oOutLinks.Item(i).Acl.Item(rolesCount).roleId & ",") Then
                                bRight = True
                                Exit For
                            End If
                        Next

                        If bRight Then
                            tmp = ClearSpaceChar(.url) & ""
                            If InStr(tmp.ToLower, loginPath) = 0 AndAlso InStr(tmp.ToLower, "https://") = 0 Then
                                tmp = loginPath + tmp
                            End If
                            link = tmp + GetParas(tmp, .Paras)
                            If .ifOpen Then
                                ' The "EsOuterLink,1," prefix is consumed by showTree, which
                                ' strips it and sets the target to _blank.
                                link = "EsOuterLink,1," & link
                            End If
                            '调用方法添加节点
                            Me.addMenu(.ClassFullName, .name, imgType.report, link, "", False)
                        End If
                    End If
                End With
            Next
            Return True
        Catch ex As Exception
            ' Any failure is rethrown with the full exception text as its message. The Finally
            ' block releases oOutLinks on every exit path.
            Throw (New Exception(ex.ToString))
        Finally
            ReleaseComObject(oOutLinks)
        End Try
    End Function
    ''' <summary>
    ''' 是否需要新建单据
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function isNewForm() As Boolean
        ' Returns True only when the user's default window option is 4. In that case it also
        ' stores the default form id in m_sNewRtId, which showTree_tmp compares against each form.
        Dim uo As ESSa10.CESType_UserOption
        uo = GetUserOption()

        isNewForm = False
        If uo.DftWin = 4 Then ' 默认是（1-工作台,2-单据列表,3-文件夹表单列表,4-新建单据窗口）
            '需要新建单据的单据条件
            m_sNewRtId = uo.DftRtId
            isNewForm = True
        End If
    End Function
    ''' <summary>
    ''' 创建新单据
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub scriptNewForm()
        ' Emits client variables ret, rtId and newFormFlag for a client-side script, passing the
        ' id and type captured by showTree_tmp.
        Dim sScript As String
        sScript = "var ret=true;var rtId='" + m_sNewRtId + "';var newFormFlag='" & m_sNewFormFlag & "'"
        errWindow.innerScript(Me, sScript, "JavaScript", "showMsgClientScript", False, 1)
    End Sub


    ''' <summary>
    ''' 点击工作台树的table节点时，触发
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub tvTreeView_TreeNodePopulate(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.TreeNodeEventArgs) _
        Handles tvTreeView.TreeNodePopulate


        '获取节点的Value，分析出分组id并保存，用于展开节点
        '第一个返回值，分组id及流程信息
        '第二个返回值，url地址（带上相应的流程信息）
        Dim sV, sID As String
        ' The value has the form "<expand>|<url>", as written by showTree.
        Dim value As String = e.Node.Value
        Dim FolderTypeGrpId() As String
        Dim isView As Boolean
        Dim iType, withFlow, taskId As Integer
        ' 若value类似"grpNode1_gid_wifid|../main/todolist.aspx?..." （工作流节点待办列表）
        '          "grpNode2_gid_wifid|../Appfunc/havedone.aspx?..." （工作流节点已办列表）
        '           "grpNode0_gid|../Appfunc/rcFrame.aspx?..." (普通新建)
        '           "grpNode3_gid|(只读单据一栏下面，普通新建)"
        sV = value.Split("|")(1)


        FolderTypeGrpId = value.Split("|")(0).Split("_")
        '把分组节点解开
        m_oGrpRootNodes = e.Node.ChildNodes
        iType = CInt(FolderTypeGrpId(0).Substring("grpNode".Length))
        withFlow = iType
        isView = iType = 3
        If iType = 3 Then
            withFlow = 0
        End If
        sID = ""
        taskId = 0
        If withFlow = 0 Then
            sID = FolderTypeGrpId(1)
        Else
            sID = FolderTypeGrpId(1)
            taskId = CInt(FolderTypeGrpId(2))
        End If
        addGrpMenu(withFlow, isView, sID, taskId, sV)
    End Sub

    ''' <summary>
    ''' 展开表单的用户组，添加组
    ''' </summary>
    ''' <param name="withflow">是否需要加载工作流,0为否，1为是</param>
    ''' <param name="rtId">模板Id</param>
    ''' <param name="taskId">工作节点Id, 值没有受到流程的影响为0</param>
    ''' <param name="url"></param>
    ''' <remarks></remarks>
    Public Sub addGrpMenu(ByVal withflow As Integer, ByVal isView As Boolean, ByVal rtId As String, ByVal taskId As Integer, ByVal url As String)
        ' Picks the grouping recordset source by isView. When it is Nothing or empty, the
        ' expanding node simply gets no children.
        Dim oGrpTree As ESCommon.IRecordset


        ' Creates a fresh element for each expansion; setGrpMenu adds TreeNodes to m_oGrpRootNodes
        ' rather than XML under it.
        moRoot = m_oXml.CreateElement("TREENODES") '树的根节点

        If Not isView Then
            '不是视图
            '获取要扩展的gview树的根节点的子节点
            oGrpTree = GetTabRs(withflow, rtId, taskId)
        Else
            oGrpTree = GetViewRs(rtId)
        End If

        '是否需要加载出节点 
        '不需要加载
        If oGrpTree Is Nothing Then Exit Sub
        '没有对于的分组信息
        If oGrpTree.TotalCount = 0 Then Exit Sub
        '生成分组菜单
        setGrpMenu(moRoot, oGrpTree, isView, url)

        ReleaseComObject(oGrpTree)
    End Sub

    ''' <summary>
    ''' 获得表单的第一个类别的分组级联记录集
    ''' </summary>
    ''' <param name="rtId">表单Id</param>
    ''' <param name="taskId">工作流Id 非工作流值为0</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetTabRs(ByVal withFlow As Integer, ByVal rtId As String, ByVal taskId As Integer) As ESCommon.IRecordset
        ' Uses the form's first table only. It returns Nothing when the tables cannot be loaded,
        ' when there are none, or when the grouping recordset is empty. A component error is
        ' raised as an exception.
        Dim oTabs As ESCore.ESxlTables
        Dim oTab As ESCore.ESxlTable
        Dim oGrpTree As ESCommon.IRecordset

        oTabs = New ESCore.ESxlTables
        '获取数据表
        If Not ESVbPub.getTabs_(Me, oTabs, thisConn, rtId, taskId) Then Exit Function
        If oTabs.Count = 0 Then Return Nothing
        oTab = oTabs.Item(1)

        '获取级联记录集
        Dim tmp As String = ""
        oGrpTree = oTab.GetGrpTree(thisConn.m_state.userId, withFlow, taskId, tmp, Nothing)
        If oTab.errNumber <> 0 Then ReleaseComObject(oTabs) : Err.Raise(oTab.errNumber, Nothing, oTab.errDescription)
        If oGrpTree Is Nothing OrElse oGrpTree.TotalCount = 0 Then
            ReleaseComObject(oGrpTree)
            ReleaseComObject(oTabs)
            Return Nothing
        End If
        ReleaseComObject(oTabs)
        If oGrpTree IsNot Nothing Then Return oGrpTree
    End Function

    ''' <summary>
    ''' GetOne must succeed before GetData. It also leaves moQry loaded, and setGrpMenu uses that to
    ''' resolve view field ids. The result is returned only when it has rows; otherwise the function
    ''' yields Nothing.
    ''' </summary>
    Public Function GetViewRs(ByVal rtId As String) As ESCommon.IRecordset
        Dim oGrpTree As ESCommon.IRecordset

        moQry = New ESCore.ESQry
        moQry.conn(thisConn.m_state)
        '判断是否存在返回值为“true或false”，无论结果如何，若存在多语言xml描述文件，应该都已加载到当前moQry所在静态变量中
        If Not moQry.GetOne(CShort(ESCore.CESEnum_GetRight.CesRead), rtId, thisConn.m_state.userId, True) Then
            Err.Raise(moQry.errNumber, Nothing, moQry.errDescription)
        End If
        oGrpTree = moQry.GetData(rtId, 0, 1, "", "", True, "", "", CType(0, ESCommon.CESEnum_OrdType), 0, "", 0)
        If moQry.errNumber <> 0 Then Err.Raise(moQry.errNumber, Nothing, moQry.errDescription)
        If Not oGrpTree Is Nothing AndAlso oGrpTree.RowCount <> 0 Then
            If Not oGrpTree Is Nothing Then Return oGrpTree
        End If
        ReleaseComObject(oGrpTree)
    End Function
    ''' <summary>
    ''' Each row is one grouping path across its columns, read left to right and stopping at the
    ''' first empty value. A hashtable keyed by the joined path, such as "|A|X", maps to each node's
    ''' child collection, so rows sharing a prefix reuse nodes.
    ''' </summary>
    Public Sub setGrpMenu(ByRef root As XmlElement, ByVal rs As ESCommon.IRecordset, ByVal isView As Boolean, ByVal url As String)
        '因为没有存储值，所以此文件夹不存在
        Dim path, value, lastPath, tmpPath As String
        Dim i, fldCount As Integer
        Dim nodes As TreeNodeCollection
        Dim fldName As String
        Dim urlFldId As String = ""
        Dim urlFldV As String = ""
        Dim oGrpNode As Collections.Hashtable
        fldCount = rs.FieldCount
        Dim sFields(fldCount) As String

        oGrpNode = New Collections.Hashtable
        ' Example: for rows ("A","X") and ("A","Y"), row 1 creates "|A" at the top and "|A|X"
        ' under it. Row 2 finds "|A" and adds only "|A|Y" under it.
        Do While Not rs.EOF
            tmpPath = ""
            urlFldId = ""
            urlFldV = ""
            For i = 0 To fldCount - 1
                value = CStr(rs.Fields(i, ""))

                If value.Length = 0 Then Exit For

                lastPath = tmpPath
                tmpPath = tmpPath & "|" & value

                fldName = rs.FieldName(CShort(i)) '取分组字段内码
                If isView Then fldName = "F" & moQry.Fld(fldName).FldId.ToString '分组类别是视图主要用的是
                ' The field and value lists accumulate along the path with "_$" separators. The
                ' node for "|A|Y" therefore links with fldId=f1_$f2_$ and fldV=A_$Y_$, carrying
                ' its own level and its ancestors.
                urlFldId = urlFldId & Server.UrlEncode(fldName) & "_$"
                urlFldV = urlFldV & Server.UrlEncode(value) & "_$"
                If Not oGrpNode.ContainsKey(tmpPath) Then

                    ' A node goes under m_oGrpRootNodes when it is first in its row or its parent
                    ' path is unknown; otherwise it goes under its parent's collection.
                    If lastPath.Length = 0 OrElse Not oGrpNode.ContainsKey(lastPath) Then
                        nodes = m_oGrpRootNodes
                    Else
                        nodes = CType(oGrpNode(lastPath), TreeNodeCollection)
                    End If

                    ' The url is extended with "&", which relies on the stored url already holding
                    ' a query string.
                    oGrpNode.Add(tmpPath, NewGrpNode(nodes, value, url & "&fldId=" & urlFldId & "&fldV=" & urlFldV))
                End If
            Next
            rs.moveNext()
        Loop
    End Sub

    ''' <summary>
    ''' Returns the new node's child collection, which setGrpMenu stores so that deeper levels can
    ''' attach to it.
    ''' </summary>
    Public Function NewGrpNode(ByRef PNode As TreeNodeCollection, ByVal text As String, ByVal url As String) As TreeNodeCollection
        Dim oNode As TreeNode

        oNode = New TreeNode
        '将节点与父节点链接
        PNode.Add(oNode)

        '设置节点的属性
        oNode.Text = text
        oNode.NavigateUrl = url
        oNode.ImageUrl = "../images/i03.gif"
        oNode.SelectAction = TreeNodeSelectAction.SelectExpand
        Return oNode.ChildNodes
    End Function

    ''' <summary>
    ''' Adds one child per department row, with the department number as its value. The children are
    ''' not set to load on demand.
    ''' </summary>
    Public Sub PopulateCategories(ByVal node As TreeNode)

        Dim DS As System.Data.DataSet = RunQuery("select deptNo,deptName from es_dept")
        If DS.Tables.Count > 0 Then
            For Each DR As System.Data.DataRow In DS.Tables(0).Rows
                Dim Cat As TreeNode = New TreeNode
                Cat.Text = DR("deptName").ToString
                Cat.Value = DR("deptNo").ToString
                Cat.PopulateOnDemand = False
                Cat.SelectAction = TreeNodeSelectAction.SelectExpand
                node.ChildNodes.Add(Cat)
            Next
        End If

    End Sub

    Public Sub PopulateProducts(ByVal node As TreeNode)

        Dim categoryId As Integer
        ' A node value that is not an integer adds no children; a valid value is converted to an
        ' Integer before it is placed in the query text.
        If Not Integer.TryParse(node.Value, categoryId) Then Exit Sub
        Dim DS As DataSet = RunQuery("Select ProductName From Products Where CategoryID=" & categoryId.ToString())

        If DS.Tables.Count > 0 Then
            For Each DR As DataRow In DS.Tables(0).Rows
                Dim Prod As TreeNode = New TreeNode(DR("ProductName").ToString)
                Prod.PopulateOnDemand = False
                Prod.SelectAction = TreeNodeSelectAction.None
                node.ChildNodes.Add(Prod)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Fills a DataSet from the query. On any exception it writes a message to the response and
    ''' still returns the DataSet, which then has no tables; callers check Tables.Count for that
    ''' case.
    ''' </summary>
    Public Function RunQuery(ByVal QueryString As String) As DataSet

        Dim ConnectionString As String = "server=localhost;database=sample;Integrated Security=SSPI"
        Dim DA As System.Data.SqlClient.SqlDataAdapter
        Dim DBCon As System.Data.SqlClient.SqlConnection = New System.Data.SqlClient.SqlConnection(ConnectionString)
        Dim DS As New System.Data.DataSet
        Try
            DA = New System.Data.SqlClient.SqlDataAdapter(QueryString, DBCon)
            DA.Fill(DS)
            DBCon.Close()
        Catch ex As System.Exception
            If DBCon.State = System.Data.ConnectionState.Open Then
                DBCon.Close()
            End If
            Response.Write("Unable to connect to the database.")
        End Try

        Return DS

    End Function

#Region "用户组"
    ''' <summary>
    ''' 获取用户设置，只获取一次，保存在本页面
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetUserOption() As ESSa10.CESType_UserOption
        ' Loads the options once per page instance. After an error is reported, the flag is still
        ' set, and the returned value is used as it came back.
        Dim uo As ESSa10.ESUser

        If m_bUoGot Then
            GetUserOption = m_oUserOption
            Exit Function
        End If

        uo = New ESSa10.ESUserClass
        uo.conn(thisConn.m_state)
        m_oUserOption = uo.GetOption(thisConn.m_state.userId)
        If uo.errNumber <> 0 Then
            errWindow.errDebug(Me, uo.errNumber, uo.errDescription, True)
        End If
        m_bUoGot = True
        Return m_oUserOption
    End Function
#End Region

End Class
