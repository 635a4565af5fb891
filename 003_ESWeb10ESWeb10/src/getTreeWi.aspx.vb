''' <summary>
''' Writes as XML a tree of work items in the prepare state for the current user, agent and tid.
''' Page_Load reads tid and the type value t, addGrpMenu creates the root, and setGrpMenu loads the
''' menu and adds nodes; only items whose own type is to-do produce nodes. With t = "notGrp" each
''' item gets a node linking to the to-do list, plus a grouping child when it has groups; otherwise
''' only items with groups appear, as grouping nodes directly under the root.
''' </summary>
Public Class getTreeWi
    Inherits ESBasePage


    Private moXml As New System.Xml.XmlDocument
    Private moRoot As System.Xml.XmlElement
    Private msUrl As String
    Private miTid As Integer
    Private msType As String

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Session("conn") Is Nothing Then
            Response.Write("<TREENODES/>")
            Response.Flush()
            Response.End()
            Response.Close()
            Exit Sub
        End If
        If Not IsPostBack Then
            ' A missing or blank tid becomes 0.
            miTid = If(Request.QueryString("tid") = "", 0, CInt(Request.QueryString("tid")))
            msType = Request.QueryString("t")
            addGrpMenu()
            If moRoot IsNot Nothing Then
                Response.Write(moRoot.OuterXml)
            End If
        End If

    End Sub

    Public Sub addGrpMenu()
        moRoot = moXml.CreateElement("TREENODES")
        setGrpMenu(moRoot, msUrl)
    End Sub

    Public Sub setGrpMenu(ByRef root As System.Xml.XmlElement, ByVal url As String)
        Dim menu As New ESCore.ESMenu
        menu.conn(thisConn.m_state)
        If Not menu.GetWiTree(thisConn.m_state.userId, ESCore.CESEnum_wiState.es_wiPrepare, Nothing, thisConn.m_login.agentId, miTid, "", "") Then
            ResponseErr(Me, menu.errNumber, menu.errDescription)
        End If
        Dim menutext As String
        Dim menuType As ESCore.CESEnum_wiState
        Dim menuId As Long
        Dim menuurl As String
        Dim hasGrp As Boolean
        Dim menuname As String
        Dim path As String
        For i As Integer = 1 To menu.Count
            Dim item As ESCore.CESType_ESMenuItem = Nothing
            item = menu.Item(i)
            menuType = item.menu
            ' The Id is cut at "-" and split at "/" into a reference part and the numeric menu id
            ' used in links and node ids.
            Dim entry As String = Split(item.Id, "-")(0)
            Dim rootStr = Split(entry, "/")(0)
            menuId = Split(entry, "/")(1)
            menuname = item.Name
            hasGrp = item.hasGrp
            path = menuname & " (" & item.menuPath & ")"
            Dim oNode As System.Xml.XmlElement
            Dim oNode1 As System.Xml.XmlElement

            If menuType = ESCore.CESEnum_wiState.es_wiTodo Then
                If msType = "notGrp" Then
                    oNode = root
                    menuurl = "../main/todolist.aspx?tid1=" & menuId & "&repref=" & rootStr
                    oNode1 = NewNode(oNode, path, menuurl, menuId)
                    ' Inside this branch the type is always to-do, so the grouping node text is
                    ' "grpNode1"; its NavigateUrl is "reference_menuId", the underscore form that
                    ' getTreeGrp splits into rtId and task id.
                    If hasGrp = True Then NewNode(oNode1, IIf(menuType = ESCore.CESEnum_wiState.es_wiTodo, "grpNode1", "grpNode2"), rootStr & "_" & menuId, menuId)
                ElseIf hasGrp = True Then
                    oNode1 = root
                    NewNode(oNode1, IIf(menuType = ESCore.CESEnum_wiState.es_wiTodo, "grpNode1", "grpNode2"), rootStr & "_" & menuId, menuId)
                End If
            End If
        Next
        ReleaseComObject(menu)
    End Sub

    Private Function NewNode(ByRef PNode As System.Xml.XmlElement, ByVal text As String, Optional ByVal url As String = "", Optional ByVal tid As String = "") As System.Xml.XmlElement
        Dim rtn As System.Xml.XmlElement
        rtn = moXml.CreateElement("TREENODE")
        PNode.AppendChild(rtn)
        rtn.SetAttribute("Text", text)
        rtn.SetAttribute("id", tid)
        ' A null or empty url is stored as an empty attribute, so every node carries NavigateUrl.
        If url Is Nothing OrElse url.Length = 0 Then url = ""
        rtn.SetAttribute("NavigateUrl", url)
        Return rtn
    End Function

End Class
