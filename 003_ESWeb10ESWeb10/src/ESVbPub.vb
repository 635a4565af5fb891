' Shared helpers for the web pages that wrap the session, logging and table back-end objects. Most
' of them build a fresh back-end object, connect it with the caller's connInfo state, make one
' request and then drop it. GetShowField works with ReplaceCol, GetColName, SetDefaultCol and
' GetDefaultCol to turn a user's stored column layout XML, or a built-in default list, into one
' field element whose children carry display labels. GetHiddenCols scans a recordset, records
' system column positions in a colIndex and picks the column indexes that setGridHiddenCols later
' hides in a rendered DataGrid.
Imports ESCommon
Imports ESCore
Imports System.Web.UI
Imports ESWeb10.Resources
Imports ESWeb10.ESWeb10.inc.pubfunc

Public Class ESVbPub
    Public Const WiIsFist As String = "2"
    Public Const esById As Int16 = 1

    Public Shared Sub GetThisConn(ByRef thisconn As connInfo _
                            , ByVal server As String, ByVal port As String _
                                    , ByVal db As String)
        ' Fills the caller's connInfo with a state object from the agent for this server, port and
        ' database; the two optional arguments between port and db are left at their defaults.
        Dim agent As New ESSa10.ESAgent
        thisconn.m_state = agent.getConnState(server, port, , , db)
        agent = Nothing

    End Sub
    Public Shared Sub logout(ByRef page As ESBasePage)
        EsWebCore.logout(page)
    End Sub
    ''' <summary>
    ''' Writes one log entry through a new ESM connected with the caller's session state.
    ''' </summary>
    Public Shared Sub AddLog(ByRef thisConn As connInfo, ByVal funcName As String, ByVal desc As String)
        Dim m_esM As New ESM
        m_esM.connect(thisConn.m_state)
        m_esM.AddLog(funcName, desc)
        m_esM = Nothing
    End Sub

    ''' <summary>
    ''' Ends the back-end session and then always releases the local database handle; exceptions
    ''' from either step are swallowed, so callers get no failure signal.
    ''' </summary>
    Public Shared Sub TerminateSession(ByRef thisConn As connInfo)
        ' A connInfo without a session id has nothing to end, and its local handle is left as it
        ' is.
        If thisConn.m_state.sesId Is Nothing Then
            Exit Sub
        End If

        Try
            Dim m_esm As ESCore.ESM
            m_esm = New ESM()
            m_esm.connect(thisConn.m_state)

            ' The logout log entry is written before the session is ended, while the session id is
            ' still valid.
            If thisConn.addLogOnLogout Then
                m_esm.AddLog(res.S00290 & " - " & res.S00211, res.S00210)
            End If
            m_esm.TerminateSession(thisConn.m_state.sesId)
            ' Reached only when every earlier step succeeded; after an exception the ESM is not
            ' released here.
            PubWeb.ReleaseComObject(m_esm)
        Catch ue As System.Exception
        Finally
            ' The local database handle is closed and cleared after the remote session has been
            ' ended, and also when ending it failed.
            Try
                If Not thisConn.localDba Is Nothing Then
                    thisConn.localDba.CloseConn()
                    thisConn.localDba = Nothing
                End If
            Catch ex2 As Exception
            End Try
        End Try
        ' Forces a collection so released COM wrappers are finalized promptly.
        GC.Collect()
    End Sub

    Public Shared Sub checkInBook(ByRef thisConn As connInfo _
                                        , ByRef thisBook As BookProp, Optional ByVal removeBookFromSession As Boolean = True)
        EsWebCore.checkInBook(thisConn, thisBook, removeBookFromSession)
    End Sub
    Public Shared Sub login(ByRef thisConn As connInfo, ByVal addLog As Boolean, ByRef page As Web.UI.Page, Optional ByVal path As String = "")
        'login add log

        EsWebCore.login(thisConn, addLog, page, path)
        ' Runs only after EsWebCore.login returns, with the same connInfo and page.
        publicCls.ReturnStr(thisConn, page)
    End Sub
    Public Shared Function GetAgentUsers(ByRef thisConn As connInfo) As String
        Dim obj As ESAgentSet
        obj = New ESAgentSet
        obj.conn(thisConn.m_state)
        Dim areaIds As String = ""
        ' GetClients fills areaIds by reference, so an empty string is returned when the user has
        ' no clients.
        obj.GetClients(thisConn.m_state.userId, areaIds)
        obj = Nothing
        GetAgentUsers = areaIds
    End Function

    <System.CLSCompliant(False)> _
    Public Shared Function getTabs_(ByVal page As Web.UI.Page, ByRef tabs As ESxlTables _
                                    , ByRef thisConn As connInfo, ByVal rtId As String _
                                        , Optional ByVal tId As Integer = 0) As Boolean
        ' Clears any collection the caller passed in, so on failure tabs is never left holding
        ' stale tables.
        If Not tabs Is Nothing Then tabs = Nothing
        ' With no rtId the caller gets an empty collection and success, and the back end is not
        ' contacted.
        If rtId Is Nothing OrElse rtId.Length = 0 Then tabs = New ESxlTables : Return True
        Dim esm As New ESM
        esm.connect(thisConn.m_state, thisConn.localDBKey)
        If Not esm.getBenchTmpTable(rtId, thisConn.m_state.userId, tId, tabs) Then
            ' Subtracting &H80040000, the COM FACILITY_ITF base, turns an HRESULT such as
            ' &H80040005 into the plain code 5 before it is shown.
            errWindow.errDebug(page, esm.errNumber - &H80040000, esm.errDescription)
            Return False
        End If
        If tabs.Count > 0 Then
            ' User authorization data is applied only when the back end returned at least one
            ' table.
            If Not tabs.setUserAuthData(rtId, thisConn.m_state.userId, tId) Then
                errWindow.errDebug(page, tabs.errNumber - &H80040000, tabs.errDescription)
                Return False
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' Returns the XML of the field element named sType from the user's saved layout, or a default
    ''' one, with each child labelled; on a back-end error it shows the error and returns an empty
    ''' string.
    ''' </summary>
    Public Shared Function GetShowField(ByRef page As Web.UI.Page, ByRef thisConn As connInfo, ByVal sType As String) As String
        Dim ChNode As System.Xml.XmlElement
        Dim NodeRS As System.Xml.XmlElement
        Dim xmlFiles As ESSa10.ESUser = New ESSa10.ESUser
        Dim xmlFile As System.Xml.XmlDocument = New System.Xml.XmlDocument
        xmlFiles.conn(thisConn.m_state)
        Dim RecordSet As String = xmlFiles.GetShowField(thisConn.m_state.userId)
        If xmlFiles.errNumber <> 0 Then
            errWindow.errDebug(page, xmlFiles.errNumber - &H80040000, xmlFiles.errDescription)
            Return ""
        End If
        xmlFiles = Nothing
        ' An empty saved layout becomes an empty fields element, so the lookup below finds nothing
        ' and the default columns are used.
        If RecordSet = "" Then
            NodeRS = xmlFile.CreateElement("fields")
        Else
            xmlFile.LoadXml(RecordSet)
            NodeRS = xmlFile.DocumentElement
        End If
        ChNode = NodeRS.SelectSingleNode("field[@name='" & sType & "']")
        If ChNode Is Nothing Then
            xmlFile.LoadXml(SetDefaultCol(page.Application("RM"), sType, True))
            ChNode = xmlFile.DocumentElement
        Else
            ReplaceCol(page.Application("RM"), ChNode)
        End If
        Return ChNode.OuterXml
    End Function
    ''' <summary>
    ''' Sets fldName on every child of a saved field element to its display label; unknown column
    ''' names get an empty label.
    ''' </summary>
    Private Shared Sub ReplaceCol(ByRef mRm As System.Resources.ResourceManager, ByRef Node As System.Xml.XmlElement)
        Dim Ch As System.Xml.XmlElement
        For Each Ch In Node.ChildNodes
            Ch.SetAttribute("fldName", GetColName(mRm, Ch.InnerText))
        Next
    End Sub
    ''' <summary>
    ''' Matching is case-insensitive because both the input and each case label are upper-cased;
    ''' some labels are fixed literals and others come from res.
    ''' </summary>
    Private Shared Function GetColName(ByRef mRm As System.Resources.ResourceManager, ByVal col As String) As String
        Select Case col.ToUpper

            Case "datatable".ToUpper
                GetColName = "数据表"
            Case "lockstate".ToUpper
                GetColName = "锁状态"
            Case "lstFillerName".ToUpper
                GetColName = "最后修改"
            Case "fillDate".ToUpper
                GetColName = "填报时间"
            Case "FillUserName".ToUpper
                GetColName = "填报人"
            Case "FillDeptName".ToUpper
                GetColName = "填报部门"
            Case "rcDesc".ToUpper
                GetColName = "说明"
            Case "printTime".ToUpper
                GetColName = "打印时间"
            Case "lstFillDate".ToUpper
                GetColName = "最后修改时间"
            Case "replacerName_lstFill".ToUpper
                GetColName = "代理人"
            Case "tName".ToUpper
                GetColName = res.S00048
            Case "CreByName".ToUpper
                GetColName = res.S00050
            Case "CreDate".ToUpper
                GetColName = res.S00051
            Case "wiDesc".ToUpper
                GetColName = res.S00091
            Case "dlDate".ToUpper
                GetColName = res.S00052
            Case "ComDate".ToUpper
                GetColName = res.S00092
            Case "ComByName_A".ToUpper
                GetColName = "代理人"
            Case Else
                GetColName = ""
        End Select
    End Function
    ''' <summary>
    ''' Builds one field element named sType with a c child per default column, e.g. "report" gives
    ''' two children, lockstate and datatable, each labelled when bName is set.
    ''' </summary>
    Private Shared Function SetDefaultCol(ByRef mRm As System.Resources.ResourceManager, ByVal sType As String, ByVal bName As Boolean) As String
        Dim I As Long
        Dim UNum As Long
        Dim Sa() As String
        Dim X As System.Xml.XmlElement
        Dim NodeRS As System.Xml.XmlElement
        Dim xmlFile As System.Xml.XmlDocument = New System.Xml.XmlDocument
        Dim tmpStr As String = GetDefaultCol(sType)
        ' An unknown sType yields an empty string, and Split returns one empty element, so the
        ' result still holds one c child with empty text.
        Sa = Split(tmpStr, ",")
        UNum = UBound(Sa)
        NodeRS = xmlFile.CreateElement("field")
        NodeRS.SetAttribute("name", sType)
        For I = 0 To UNum
            X = xmlFile.CreateElement("c")
            X.InnerText = Sa(I)
            If bName Then X.SetAttribute("fldName", GetColName(mRm, CStr(Sa(I))))
            NodeRS.AppendChild(X)
        Next
        If IsArray(Sa) Then Erase Sa
        Return NodeRS.OuterXml
    End Function
    Private Shared Function GetDefaultCol(ByVal sType As String) As String
        Dim rtStr As String = ""
        Select Case sType
            Case "report"
                rtStr = "lockstate,datatable"
            Case "works"
                rtStr = "tName,CreByName,CreDate,wiDesc,dlDate,ComDate,ComByName_A"
            Case "work"
                rtStr = "CreByName,CreDate,ComDate,datatable"
            Case "workings"
                rtStr = "tName,CreByName,CreDate,wiDesc,dlDate"
            Case "working"
                rtStr = "CreByName,CreDate,dlDate,datatable"
            Case Else
        End Select
        Return rtStr
    End Function
    ''' <summary>
    ''' Returns the recordset column indexes to hide: every recognized system column plus each other
    ''' column whose name is listed in hiddenCols. For fields _rcid, name, age with hiddenCols
    ''' "age", indexes 0 and 2 are collected and 1 is not.
    ''' </summary>
    <System.CLSCompliant(False)> _
        Public Shared Function GetHiddenCols(ByRef rs As IRecordset, ByRef thisColIndex As colIndex _
                                                , Optional ByVal hiddenCols As String = "" _
                                                    , Optional ByVal isFstTab As Boolean = True _
                                                    , Optional ByRef recordNum As Long = 0) As String
        Dim fieldName As String
        Dim showCol As Boolean
        Dim fldNames As String = ""
        For fldId As Integer = 0 To rs.FieldCount - 1
            fieldName = rs.FieldName(fldId)
            showCol = True
            Select Case fieldName.ToLower
                Case "_rcid"
                    ' Positions are stored only for the first table, so later tables never
                    ' overwrite the colIndex of the first.
                    If isFstTab Then thisColIndex.rcId = fldId
                Case "_lstfiller"
                    If isFstTab Then thisColIndex.lstFiller = fldId
                Case "_wiid"
                    If isFstTab Then thisColIndex.wiId = fldId
                Case "_lockstate"
                    If isFstTab Then thisColIndex.lockState = fldId
                Case "_dldate"
                    If isFstTab Then thisColIndex.dlDate = fldId
                Case "_state1"
                    If isFstTab Then thisColIndex.state1 = fldId
                Case "_upd"
                    If isFstTab Then thisColIndex.canUpdate = fldId
                Case "_del"
                    If isFstTab Then thisColIndex.CanDelete = fldId
                Case "_exp"
                    If isFstTab Then thisColIndex.canExport = fldId
                Case "_prt"
                    If isFstTab Then thisColIndex.canPrint = fldId
                Case "_first"
                    If isFstTab Then thisColIndex.isFirst = fldId
                Case "_noticestate"
                    If isFstTab Then thisColIndex.noticeState = fldId
                Case "_lock"
                    If isFstTab Then thisColIndex.canLock = fldId
                Case "_unlock"
                    If isFstTab Then thisColIndex.canUnlock = fldId
                Case "_lockdeletestate"
                    If isFstTab Then thisColIndex.lockDeleteState = fldId
                ' These system columns are neither indexed nor filtered; they stay in the returned
                ' list.
                Case "_rownum", "_credate", "_comdate", "_rn", "_cn", "_rtid"
                Case "_count"
                    ' The total is read from the first row of the _count column.
                    recordNum = rs.Fields(fldId, 0)
                Case Else
                    If Not f_itemExists(fieldName, hiddenCols, ",") Then
                        showCol = False
                    End If
            End Select
            If showCol Then
                f_appItemToList(fldId, fldNames, ",")
            End If
        Next
        ' Without a _count column the total falls back to the rows actually loaded, and stays 0
        ' for an empty recordset.
        If recordNum = 0 AndAlso Not rs.EOF Then recordNum = rs.RowCount
        Return fldNames
    End Function
    Private Shared Sub SetStyleDisplyNone(ByRef obj As Object)
        obj.Style.Add("display", "none")
    End Sub
    ''' <summary>
    ''' hiddenCols holds indexes counted from the first data cell, i.e. after fixCols cells, or
    ''' after all declared columns when fixCols is 0. With fstCol 2, cell 5 is hidden when "3" is
    ''' listed.
    ''' </summary>
    Public Shared Sub setGridHiddenCols(ByVal g As WebControls.DataGrid, ByVal hiddenCols As String _
                                , Optional ByVal fixCols As Integer = 0, Optional ByVal colsUsedByJavascript As Boolean = False)
        ' The grid has no rendered table until it has been bound, so there is nothing to hide yet.
        If g.Controls.Count = 0 Then Exit Sub
        Dim fstCol As Integer = fixCols
        If fstCol = 0 Then fstCol = g.Columns.Count
        Dim colId As Integer
        ' Controls(0) is the grid's inner table; header, item and footer rows are all processed
        ' alike.
        For Each tr As WebControls.TableRow In g.Controls(0).Controls
            For colId = fstCol To tr.Cells.Count - 1
                If f_itemExists(CStr(colId - fstCol), hiddenCols, ",") Then
                    ' display:none keeps the cell in the HTML so client script can still read it,
                    ' while Visible = False leaves the cell out of the output entirely.
                    If colsUsedByJavascript Then
                        SetStyleDisplyNone(tr.Cells(colId))
                    Else
                        tr.Cells(colId).Visible = False
                    End If
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Maps an operator symbol or localized operator word from res to the comparison enum; any
    ''' other text falls through and returns the enum's default value.
    ''' </summary>
    Public Shared Function GetOp(ByVal opTxt As String, ByRef mRm As System.Resources.ResourceManager) As CESEnum_CompOp
        Select Case opTxt
            Case "="
                Return CESEnum_CompOp.opEqual
            Case "<>"
                Return CESEnum_CompOp.opNotEqual
            Case ">"
                Return CESEnum_CompOp.opGT
            Case ">="
                Return CESEnum_CompOp.opGE
            Case "<"
                Return CESEnum_CompOp.opLT
            Case "<="
                Return CESEnum_CompOp.opLE
            Case res.S00287
                Return CESEnum_CompOp.opBetween
            Case res.S00073
                Return CESEnum_CompOp.opLike
            Case res.S00285
                Return CESEnum_CompOp.opNotNull
            Case res.S00286
                Return CESEnum_CompOp.opNull
        End Select
    End Function

End Class
