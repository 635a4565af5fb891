''' <summary>
''' Answers with JSON holding one text and url for a to-do work-item entry of the current user and
''' agent, selected by the tid request value. Each menu item's Id is cut at "-" and then split at
''' "/" into a reference part and a numeric id, which form a link to the to-do list. Items are
''' visited in order and each overwrites the previous text and url, so the reply describes the last
''' item, or "empty" for both when there is none.
''' </summary>
Public Class getTreeProp
    Inherits ESBasePage

#Region " Web 窗体设计器生成的代码 "
    Dim moXml As New System.Xml.XmlDocument
    Dim moRoot As System.Xml.XmlElement
    Dim msUrl As String
    Dim miTid As Integer

#End Region
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim jsonTable As Hashtable = New Hashtable()
        Dim jsonStr As String = "{isOk:false,errNum:-2,errMsg:'error'}"
        If Session("conn") Is Nothing Then
            ResponseErr(Me, -120, mRm.GetString("S00272"))
        End If
        Dim i As Integer
        Dim menutype As ESCore.CESEnum_wiState
        Dim menuId As Long
        Dim menutext As String
        Dim menuurl As String
        Dim hasGrp As Boolean
        Dim menuname As String
        Dim path As String
        ' A blank tid means 0.
        miTid = If(Request.Item("tid").Trim() = "", 0, CInt(Request.Item("tid").Trim()))
        Dim menu As New ESCore.ESMenu
        menu.conn(thisConn.m_state)
        If Not menu.GetWiTree(thisConn.m_state.userId, ESCore.CESEnum_wiState.es_wiTodo, Nothing, thisConn.m_login.agentId, miTid, "", "") Then
            ResponseErr(Me, menu.errNumber, menu.errDescription)
        End If
        menutext = ""
        Dim entry As String
        For i = 1 To menu.Count
            Dim item As ESCore.CESType_ESMenuItem = Nothing
            item = menu.Item(i)
            menutype = item.menu
            ' For an Id such as "R1/42-x" the reference is "R1" and menuId 42; an Id without "/"
            ' makes the index 1 lookup fail.
            entry = Split(item.Id, "-")(0)
            Dim rootStr = Split(entry, "/")(0)
            menuId = Split(entry, "/")(1)
            menuname = item.Name
            hasGrp = item.hasGrp
            path = menuname & " (" & item.menuPath & ")"
            menutext = path
            menuurl = "../main/todolist.aspx?tid1=" & menuId & "&repref=" & rootStr

        Next
        ReleaseComObject(menu)
        ' An empty menu still returns isOk True, with "empty" as text and url.
        If menutext = "" Then
            menutext = "empty"
            menuurl = "empty"
        End If
        jsonTable.Add("isOk", True)
        jsonTable.Add("text", menutext)
        jsonTable.Add("url", menuurl)

        jsonStr = JsonTools.toJson(jsonTable, False)
        Response.AppendHeader("xh-id", inc.mainfunc.getXHID(Request.Headers))
        Response.Write(jsonStr)
        Response.Flush()
        Response.End()
        Response.Close()
    End Sub

End Class
