' Shows all template classes as a tree whose nesting follows each class's comma-separated full
' path, and selects the node whose number equals the sRtClassId query value. On the first request
' Page_Load stores sRtClass and sRtClassId in page controls, then calls TreeDBind to load the
' classes. TreeDBind feeds each class to addMenu, which grows an XML menu document held in the
' page fields. It finally hands that document to ShowTree, which turns it recursively into
' TreeView nodes.
Imports System.Xml
Imports System.Web.UI.WebControls

Public Class ShowRtClass
    Inherits ESBasePage

    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents tvTreeView As Global.System.Web.UI.WebControls.TreeView
    Protected WithEvents hidRtCls As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents hidTmpclassId As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    ''' <summary>
    ''' Both fields are shared by TreeDBind, addMenu and ShowTree, and oMenuRoot must be created
    ''' before addMenu runs.
    ''' </summary>
    Dim oXml As New XmlDocument, oMenuRoot As XmlElement
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        '在此处放置用户代码以初始化页面
        If Session("conn") Is Nothing Then
            errWindow.errDebug(Me, "3859", mRm.GetString("S00272"), True)
            Me.Page.DataBind()
            Return
        End If
        If Not IsPostBack Then
            If Request.QueryString("sRtClass") <> "" Then
                hidRtCls.Text = Server.UrlDecode(Request("sRtClass").ToString)
            End If
            If Request.QueryString("sRtClassId") <> "" Then
                ' This is set before TreeDBind so that ShowTree can compare each node's number
                ' with it.
                hidTmpclassId.Value = Request("sRtClassId").ToString
            End If
            Page.DataBind()
            Call TreeDBind(tvTreeView)
        End If
    End Sub

    Public Sub TreeDBind(ByRef Ctrv As TreeView)
        With tvTreeView
            .Target = "main"
            .BorderColor = System.Drawing.Color.Blue
            .Nodes.Clear()
        End With
        Dim li_cursor As Integer
        Dim i As Integer
        Select Case Ctrv.ID.ToLower
            ' Only the page's own tree control, matched case-insensitively, is accepted. Any other
            ' control reports an error naming its ID.
            Case Is <> "tvTreeView".ToLower
                errWindow.errDebug(Me, "-3000", PubWeb.rmFunc(mRm.GetString("S00108"), New String() {Ctrv.ID}), True)
                Return
        End Select
        Ctrv.Nodes.Clear()
        Dim oShowRtClass As ESCore.ESTmpClass
        Try
            oShowRtClass = New ESCore.ESTmpClass
            oShowRtClass.conn(thisConn.m_state)
            If oShowRtClass.GetAll(0, False) = False Then
                errWindow.errDebug(Me, oShowRtClass.errNumber, oShowRtClass.errDescription, True)
                oShowRtClass = Nothing
                Return
            End If

            li_cursor = oShowRtClass.Count

            If li_cursor = 0 Then Exit Sub
            ' A fresh root is created on each bind, and addMenu appends every menu under it.
            oMenuRoot = oXml.CreateElement("menus")
            For i = 1 To oShowRtClass.Count
                With oShowRtClass.Item(i)
                    ' Name, FullName and Id become the menu text, the path and the node number.
                    Call addMenu(.Name, .FullName, .Id)
                End With
            Next

            Call ShowTree(tvTreeView.Nodes, oMenuRoot, hidRtCls.Text.Trim)
        Catch e As Exception
            Throw New Exception(e.ToString)
        Finally
            oShowRtClass = Nothing
        End Try

    End Sub

    Public Sub addMenu(ByVal sMenu As String, ByVal sFullDirectory As String, ByVal sId As String)
        ' A class with no name is placed as a top-level menu titled by a resource string.
        If sMenu = "" Then
            sMenu = mRm.GetString("S00003")
            sFullDirectory = sMenu
        End If
        Dim oCurMenu As XmlElement
        Dim oSonMenu As XmlElement
        Dim varray As Object
        Dim i As Integer, j As Integer, si As String
        ' If any menu anywhere under the root already has this text, the class adds nothing.
        oCurMenu = oMenuRoot.SelectSingleNode("descendant::menu[@text=" & XPathLiteral(sMenu) & "]")
        If oCurMenu Is Nothing Then
            If sFullDirectory.IndexOf(",") < 0 Then
                oSonMenu = oXml.CreateElement("menu")
                oMenuRoot.AppendChild(oSonMenu)
                oSonMenu.SetAttribute("text", sMenu)
                oSonMenu.SetAttribute("ID", sFullDirectory)
                oSonMenu.SetAttribute("NO", sId)
                oCurMenu = oSonMenu
            Else
                ' Each path segment is found or created one level deeper. For "A,B,C" with id "7"
                ' this yields A under the root, B under A and C under B.
                varray = sFullDirectory.Split(",")
                j = UBound(varray)
                For i = 0 To j
                    si = varray(i)
                    If i = 0 Then
                        oSonMenu = oMenuRoot.SelectSingleNode("menu[@text=" & XPathLiteral(si) & "]")
                        If oSonMenu Is Nothing Then
                            oSonMenu = oXml.CreateElement("menu")
                            oMenuRoot.AppendChild(oSonMenu)
                            oSonMenu.SetAttribute("text", si)
                            ' Nodes created here, intermediate ones included, get the whole path
                            ' as ID and this class's id as NO. A node that already exists keeps
                            ' the values of the class that created it.
                            oSonMenu.SetAttribute("ID", sFullDirectory)
                            oSonMenu.SetAttribute("NO", sId)
                        End If
                        oCurMenu = oSonMenu
                    Else
                        oSonMenu = oCurMenu.SelectSingleNode("menu[@text=" & XPathLiteral(si) & "]")
                        If oSonMenu Is Nothing Then
                            oSonMenu = oXml.CreateElement("menu")
                            oCurMenu.AppendChild(oSonMenu)
                            oSonMenu.SetAttribute("text", si)
                            oSonMenu.SetAttribute("ID", sFullDirectory)
                            oSonMenu.SetAttribute("NO", sId)
                        End If
                        oCurMenu = oSonMenu
                    End If
                Next
            End If
        End If
    End Sub
    Sub ShowTree(ByVal nodes As TreeNodeCollection, ByVal oMenuRoot As XmlElement, ByVal sTid As String)
        ' Recursion stops at elements without children.
        If oMenuRoot.ChildNodes.Count = 0 Then Return
        Dim oMenu As TreeNode, curMenu As XmlElement
        For Each curMenu In oMenuRoot.ChildNodes

            ' Each XML menu element becomes one tree node, added to nodes in document order.
            oMenu = New TreeNodeEx
            oMenu.Text = curMenu.GetAttribute("text")

            nodes.Add(oMenu)

            If curMenu.GetAttribute("NO") IsNot Nothing Then
                ' The value joins number and path, so NO "7" with ID "A,B,C" gives "7|A,B,C".
                oMenu.Value = curMenu.GetAttribute("NO") & "|" & curMenu.GetAttribute("ID")
                ' A node is selected when its number equals the sRtClassId value kept in
                ' hidTmpclassId.
                If String.Compare(curMenu.GetAttribute("NO"), hidTmpclassId.Value) = 0 Then
                    oMenu.Selected = True
                End If
            End If
            If (curMenu.ChildNodes.Count > 0) Then
                Call ShowTree(oMenu.ChildNodes, curMenu, sTid)
            End If
        Next
    End Sub

    Public Sub doCancel()
        ' Registers a call to the client doCancel function through errWindow.innerScript.
        errWindow.innerScript(Me, "doCancel();", "JavaScript", "doCancel", False, 1)
    End Sub
End Class
