''' <summary>
''' Builds a nested XML tree of TREENODE elements from a grouping recordset and writes it as the
''' response. Page_Load reads the flag, rtId and url query values and decides between table mode and
''' personal-view mode; addGrpMenu then fetches rows through GetTabRs or GetViewRs and hands them to
''' setGrpMenu. setGrpMenu turns each row into a path of nodes, one level per column, sharing nodes
''' whose leading values match. moQry is filled by GetViewRs, read again by setGrpMenu for field ids
''' in view mode, and released in Page_Unload, so it must outlive the whole request.
''' </summary>
Public Class getTreeGrp
    Inherits ESBasePage

    Private moXml As New System.Xml.XmlDocument
    Private moRoot As System.Xml.XmlElement

    Private miWithflow As Int32 = 0
    Private mlTaskId As Long = -1
    Private msRtId As String = ""
    Private mbIsView As Boolean
    Private msUrl As String

    Private moQry As ESCore.ESQry

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Without a session connection an empty tree is returned and the response is ended at
        ' once.
        If Session("conn") Is Nothing Then
            Response.Write("<TREENODES/>")
            Response.Flush()
            Response.End()
            Response.Close()
            Exit Sub
        End If

        If Request.QueryString("flag") Is Nothing OrElse Request.QueryString("rtId") Is Nothing OrElse Request.QueryString("url") Is Nothing Then
            Response.Write("<TREENODES/>")
            Exit Sub
        End If
        ' Flag 3 marks view mode and is then treated as flag 0, so a view never splits rtId; for
        ' example flag=3 gives mbIsView True, miWithflow 0 and msRtId equal to the whole rtId.
        miWithflow = Request.QueryString("flag")
        mbIsView = miWithflow = 3
        If miWithflow = 3 Then miWithflow = 0
        If miWithflow = 0 Then msRtId = Request.QueryString("rtId")
        ' With a flow flag rtId must carry a task id after an underscore: "12_34" gives msRtId
        ' "12" and mlTaskId 34, while "12" alone has UBound 0 and yields an empty tree.
        If miWithflow <> 0 Then
            Dim vParam
            vParam = Split(Request.QueryString("rtId"), "_")
            If UBound(vParam) = 0 Then
                Response.Write("<TREENODES/>")
                Exit Sub
            End If

            msRtId = vParam(0)
            mlTaskId = vParam(1)
        End If

        msUrl = Request.QueryString("url")
        ' moRoot is created inside addGrpMenu before any data is fetched, so a query with no rows
        ' still writes an empty TREENODES element.
        If msRtId <> String.Empty And msUrl <> String.Empty Then
            addGrpMenu()
            If moRoot IsNot Nothing Then
                Response.Write(moRoot.OuterXml)
            End If
        Else
            Response.Write("<TREENODES/>")
        End If
    End Sub

    Public Sub addGrpMenu()
        Dim rs As ESCommon.IRecordset
        moRoot = moXml.CreateElement("TREENODES")
        If Not mbIsView Then
            rs = GetTabRs()
        Else
            rs = GetViewRs()
        End If
        ' An empty recordset is released here so setGrpMenu only ever sees rows.
        If rs Is Nothing Then Return
        If rs.TotalCount = 0 Then
            ReleaseComObject(rs)
            Return
        End If
        setGrpMenu(moRoot, rs, msUrl)
        ReleaseComObject(rs)
    End Sub

    Public Function GetTabRs() As ESCommon.IRecordset
        Dim oTables As New ESCore.ESxlTables
        Dim oTable As ESCore.ESxlTable
        Dim sRest, s As String
        Dim rs As ESCommon.IRecordset
        ' Returns Nothing when the tables cannot be loaded or none exist; only the first table
        ' (index 1) is used.
        If Not getTabs_(Me, oTables, thisConn, msRtId, mlTaskId) Then
            Exit Function
        End If
        If oTables.Count = 0 Then Exit Function
        oTable = oTables.Item(1)
        s = ""
        If miWithflow Then
        End If

        ' The grouping rows depend on the current user, the flow flag and the task id taken from
        ' rtId.
        rs = oTable.GetGrpTree(thisConn.m_state.userId, miWithflow, mlTaskId, sRest)
        ' oTables is released before the error is raised so it is not left behind when the call
        ' unwinds.
        If oTable.errNumber Then
            ReleaseComObject(oTables)
            Err.Raise(oTable.errNumber, , oTable.errDescription)
        End If
        If rs IsNot Nothing AndAlso rs.TotalCount <> 0 Then
            ReleaseComObject(oTables)
            If rs IsNot Nothing Then Return rs
            Return rs
        End If
        ReleaseComObject(oTables)
        Return rs
    End Function

    ''' <summary>
    ''' Loads the personal view definition into moQry and returns its grouped rows, or Nothing when
    ''' there are none; moQry stays alive because setGrpMenu uses it to map field names.
    ''' </summary>
    Public Function GetViewRs() As ESCommon.IRecordset
        Dim rr As Boolean
        moQry = New ESCore.ESQry
        moQry.conn(thisConn.m_state)
        rr = moQry.GetOne(ESCore.CESEnum_RefType.es_PersonalView, msRtId, thisConn.m_state.userId, True)
        If Not rr Then Err.Raise(moQry.errNumber, , moQry.errDescription)
        Dim rs As ESCommon.IRecordset
        Dim sFilter As String, lOS As ESCommon.CESEnum_OrdType
        rs = moQry.GetData(msRtId, 0, 1, "", "", True, sFilter, String.Empty, lOS, 0, "", 0)
        If moQry.errNumber Then
            Err.Raise(moQry.errNumber, , moQry.errDescription)
        End If
        ' Only a recordset with rows is returned; an empty one is released here.
        If rs IsNot Nothing AndAlso rs.RowCount <> 0 Then
            If rs IsNot Nothing Then Return rs
        End If
        ReleaseComObject(rs)
        Return Nothing
    End Function

    ''' <summary>
    ''' Each column is one tree level and a row stops at its first empty value. Keys are built from
    ''' the values so far: a row ("A","B") makes keys "|A" and "|A|B", and node "|A|B" is attached
    ''' under node "|A". A later row starting with "A" finds "|A" already in hsNode and reuses it.
    ''' Each node's link carries every field and value down to its own level, each followed by "_$",
    ''' e.g. fldId=F1_$F2_$&amp;fldV=A_$B_$.
    ''' </summary>
    Public Sub setGrpMenu(ByRef root As System.Xml.XmlElement, ByVal rs As ESCommon.IRecordset, ByVal url As String)
        Dim hsNode As System.Collections.Hashtable
        Dim PNode As System.Xml.XmlElement
        Dim sFld, sFldV As String
        Dim i, iCol As Int32
        Dim sText As String
        Dim sKey As String
        Dim vVal As String
        Dim p() As String
        Dim sFlds As New String("")

        iCol = rs.FieldCount
        ReDim p(iCol)
        hsNode = New System.Collections.Hashtable
        Do While Not rs.EOF
            sKey = ""
            sFlds = ""
            sFldV = ""
            For i = 0 To iCol - 1
                vVal = rs.Fields(i)
                If vVal.Length = 0 Then Exit For
                sText = sKey
                sKey = sKey & "|" & vVal
                sFld = rs.FieldName(i)
                ' In view mode the link uses the view field id prefixed with "F" rather than the
                ' recordset column name.
                If mbIsView Then sFld = "F" & moQry.fld(sFld).FldId.ToString()
                sFlds = sFlds & Server.UrlEncode(sFld) & "_$"
                sFldV = sFldV & Server.UrlEncode(vVal) & "_$"

                If Not hsNode.ContainsKey(sKey) Then
                    ' First-level values have an empty parent key and hang directly under root.
                    If sText.Length <> 0 AndAlso hsNode.ContainsKey(sText) Then
                        PNode = hsNode.Item(sText)
                    Else
                        PNode = root
                    End If
                    hsNode.Add(sKey, NewNode(PNode, vVal, url & "&fldId=" & sFlds & "&fldV=" & sFldV))
                End If
            Next
            rs.moveNext()
        Loop
    End Sub

    ''' <summary>
    ''' The node is created in moXml and appended before its attributes are set, so callers get back
    ''' an element already in the tree.
    ''' </summary>
    Public Function NewNode(ByRef PNode As System.Xml.XmlElement, ByVal text As String, ByVal url As String) As System.Xml.XmlElement
        Dim rtn As System.Xml.XmlElement
        rtn = moXml.CreateElement("TREENODE")
        PNode.AppendChild(rtn)
        rtn.SetAttribute("Text", text)
        rtn.SetAttribute("NavigateUrl", url)
        Return rtn
    End Function

    ''' <summary>
    ''' The value left in obj after the release is written back to moQry.
    ''' </summary>
    Protected Sub Page_Unload(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Unload
        Dim obj As Object = moQry

        ReleaseComObject(obj)
        moQry = obj
    End Sub
End Class
