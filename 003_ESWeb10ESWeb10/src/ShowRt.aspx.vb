' Lists the report templates the current user can see as a tree and preselects the one whose id
' arrives in the query string. TvDBind loads the templates and passes each one to addMenu. addMenu
' builds an in-memory XML menu in the shared oXml/oMenuRoot: nested "menu" folder elements come
' from the comma-separated class path, and each template becomes a leaf carrying its id in "Mid".
' MyshowTree then walks that XML recursively to create the tree nodes. oMenuRoot must be created
' by TvDBind before addMenu runs.
Imports System.Xml
Imports System.Web.UI.WebControls


Public Class ShowRt
    Inherits ESBasePage
    ''' <summary>
    ''' Attribute names MyshowTree reads; they equal the literal "text" and "img" names that addMenu
    ''' writes.
    ''' </summary>
    Const myTEXTATTR As String = "text"
    Const myIMGATTR As String = "img"
    Dim oXml As New XmlDocument

    '菜单根节点
    Dim oMenuRoot As XmlElement
    Private thisBookData As BookData
    Private mhBookDatas As Hashtable
    ''' <summary>
    ''' Values are stored as integers in the "img" attribute, so folder = 0 matches the literal 0
    ''' that addMenu gives folder elements.
    ''' </summary>
    Enum imgType
        folder
        report
        rptReadonly
        rptQueryonly
        view
        wiTodo
        wiHavedone
    End Enum
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Without a session connection the page reports the error and binds without building the
        ' tree.
        If Session("conn") Is Nothing Then
            errWindow.errDebug(Me, CStr(3859), mRm.GetString("S00272"), True)
            Me.Page.DataBind()
            Exit Sub
        End If
        If Not IsPostBack Then
            ' The requested id is kept in txtTid so MyshowTree can select the matching template.
            If Request.QueryString("sTid") <> "" Then
                txtTid.Value = Request("sTid").ToString
            End If
            If Request.QueryString("sTname") <> "" Then
                txtTname.Text = Request("sTname").ToString.Trim
            End If
            TvDBind(tvTreeView) '绑定模板树

            Me.Page.DataBind()
        End If
    End Sub
    ''' <summary>
    ''' 绑定模板树
    ''' </summary>
    ''' <param name="Ctrv"></param>
    ''' <remarks></remarks>
    Sub TvDBind(ByRef Ctrv As TreeView)
        With Ctrv
            .Target = "main"
            .BorderColor = System.Drawing.Color.Blue
            .Nodes.Clear()
        End With
        Ctrv.Nodes.Clear()
        Dim i As Integer
        Dim oTmps As ESCore.ESTmps
        Dim oTmp As ESCore.ESTmp
        oTmps = New ESCore.ESTmpsClass
        oTmps.conn(thisConn.m_state)
        Dim oFilter As ESCore.CESType_FilterTmp
        oFilter.userId = thisConn.m_state.userId
        oFilter.canFill = -1
        oTmps.setFilter(oFilter)

        oTmps.GetAll()
        Dim sbHtml As New Text.StringBuilder
        Dim sImg As String
        Dim sQYurl As String
        Dim mTid As String
        ' With no templates oMenuRoot stays Nothing and MyshowTree is not called, so the tree
        ' stays empty.
        If oTmps.Count > 0 Then
            oMenuRoot = oXml.CreateElement("menus")
            For i = 1 To oTmps.Count
                oTmp = oTmps.Item(i)
                ' Templates whose canDownLoad is 0 are skipped and never appear.
                If oTmp.Prop.canDownLoad = 0 Then Continue For
                sImg = oTmp.className
                sQYurl = oTmp.ClassFullName
                mTid = oTmp.rtId
                ' The class name only decides whether a default folder is used; the folder path
                ' comes from ClassFullName, and every template gets the report icon.
                addMenu(sImg, sQYurl, imgType.[report], oTmp.rtName, oTmp.rtId)
            Next
            MyshowTree(tvTreeView.Nodes, oMenuRoot, txtTid.Value.Trim)
        End If

        oTmps = Nothing
        oTmp = Nothing
    End Sub
    '
    Sub addMenu(ByVal sMenu As String, ByVal sFullDirectory As String, ByVal img As imgType, ByVal menuName As String, _
    Optional ByVal menuID As String = "")
        ' An empty class name puts the template under one folder named by resource S00003 and
        ' replaces the whole path.
        If sMenu = "" Then
            sMenu = mRm.GetString("S00003")
            sFullDirectory = sMenu
        End If
        Dim sItem() As String
        Dim i, iCount As Integer
        Dim oMenu As XmlElement
        Dim oMenuItem As XmlElement
        ' Example: "A,B" splits into ["A","B"] with iCount 1, so folder A is found or created
        ' under the root, then B under A, and the leaf goes under B.
        sItem = sFullDirectory.Split(",")
        iCount = UBound(sItem)
        ' Split always returns at least one element, so the loop sets oMenuItem before the leaf is
        ' appended.
        oMenuItem = Nothing
        For i = 0 To iCount
            Dim s As String = sItem(i)
            If i = 0 Then '顶层菜单
                oMenu = FindMenu(oMenuRoot, sItem(i))
                If oMenu Is Nothing Then
                    oMenu = oXml.CreateElement("menu")
                    oMenuRoot.AppendChild(oMenu)
                    oMenu.SetAttribute("text", sItem(i))
                    oMenu.SetAttribute("img", 0)
                End If
                oMenuItem = oMenu
            Else
                oMenu = FindMenu(oMenuItem, sItem(i))
                If oMenu Is Nothing Then
                    oMenu = oXml.CreateElement("menu")
                    oMenuItem.AppendChild(oMenu)
                    oMenu.SetAttribute("text", sItem(i))
                    oMenu.SetAttribute("img", 0)
                End If
                oMenuItem = oMenu
            End If
        Next
        ' The leaf is always new, so two templates with the same name and path give two separate
        ' leaves.
        oMenu = oXml.CreateElement("menu")
        oMenuItem.AppendChild(oMenu)
        oMenu.SetAttribute("text", menuName)
        oMenu.SetAttribute("Mid", menuID)
        oMenu.SetAttribute("img", img)
    End Sub
    '查找指定文字的子菜单
    Private Function FindMenu(ByVal oParent As XmlElement, ByVal sText As String) As XmlElement
        Dim oChild As XmlNode
        ' Only direct children are searched, and text must match exactly.
        For Each oChild In oParent.ChildNodes
            If TypeOf oChild Is XmlElement AndAlso oChild.Name = "menu" AndAlso CType(oChild, XmlElement).GetAttribute("text") = sText Then
                Return CType(oChild, XmlElement)
            End If
        Next
        Return Nothing
    End Function
    ' 
    Sub MyshowTree(ByVal nodes As TreeNodeCollection, ByVal oMenuRoot As XmlElement, ByVal sTid As String)
        If oMenuRoot.ChildNodes.Count = 0 Then
            Exit Sub
        Else
            Dim oNodeItem As XmlElement
            Dim oNodeChildItem As XmlElement
            Dim oNode As TreeNode
            Dim oImgType As imgType = imgType.folder
            Dim simgurl As String = ""
            For Each oNodeItem In oMenuRoot.ChildNodes
                oNode = New TreeNodeEx
                oNode.Expanded = False
                oNode.Text = oNodeItem.GetAttribute(myTEXTATTR)
                ' A missing "img" attribute becomes -1, which leaves the node without an image.
                If (Not (oNodeItem.Attributes.GetNamedItem(myIMGATTR) Is Nothing)) Then
                    oImgType = CInt(oNodeItem.GetAttribute(myIMGATTR))
                Else
                    oImgType = CType(-1, imgType)
                End If

                Select Case oImgType
                    Case -1
                        simgurl = ""
                    Case imgType.folder
                        simgurl = "../images/i03.gif"
                    Case imgType.[report]
                        simgurl = "../images/template.ico"
                    Case imgType.rptReadonly
                        simgurl = "../images/readonly_template.ico"
                    Case imgType.rptQueryonly
                        simgurl = "../images/query_template.ico"
                    Case imgType.view
                        simgurl = "../images/workbench_query.ico"
                    Case imgType.wiTodo
                        simgurl = "../images/to-do.ico"
                    Case imgType.wiHavedone
                        simgurl = "../images/done.ico"
                End Select

                If simgurl <> "" Then
                    oNode.ImageUrl = simgurl
                End If
                nodes.Add(oNode)

                ' Only leaves carry "Mid". A leaf whose id equals sTid is selected, its name is
                ' copied into txtTname and its ancestors are expanded. Folders only expand when
                ' clicked.
                If (Not (oNodeItem.Attributes.GetNamedItem("Mid") Is Nothing)) Then
                    oNode.Value = oNodeItem.GetAttribute("Mid")
                    If oNodeItem.GetAttribute("Mid").Equals(sTid.Trim) Then
                        Me.txtTname.Text = oNodeItem.GetAttribute(myTEXTATTR).Trim
                        oNode.Selected() = True
                        publicCls.ExpandNodeParantAll(oNode)
                    End If
                Else
                    oNode.SelectAction = TreeNodeSelectAction.Expand
                End If

                ' Depth-first recursion keeps the XML order of siblings in the tree.
                If oNodeItem.ChildNodes.Count > 0 Then
                    MyshowTree(oNode.ChildNodes, oNodeItem, sTid)
                End If

            Next
        End If
    End Sub
    '点击"取消"按钮执行的操作
    Public Sub doCancel()
        errWindow.innerScript(Me, "doCancel();", "JavaScript", "doCancel", False, 1)
    End Sub
End Class
