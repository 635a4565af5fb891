' Loads a standard tree definition by name and copies its nodes into a local table named Tree_
' followed by the tree id, with columns id, k, v, fk and flag, so a popup tree can be read from
' local storage. Init drives the work: it loads the tree, recreates and empties the table, finds
' the field that uses the tree, and reads the separate-fill attributes. It then calls
' TreeData2Local to fill the table inside a local transaction. SQL-sourced trees get their records
' from GetRsOfTree and are written by one of three layout routines chosen by tree style; value-set
' trees are copied item by item. InitFldWithId or InitForCase set the cell position and
' parameters, and SetTpXml or SetTpRoot supply the template XML, before Init; GetLocalData reads
' the finished rows back.
Imports System.Xml
Imports ESCore
Imports ESCommon
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices

Friend Class EsPopTree
       ''' <summary>
       ''' Holds the code and message of the last failed tree, field or rule-agent call; Init
       ''' returns False after recording an error here.
       ''' </summary>
       Public m_err As New CesError
       Private thisConn As connInfo
       Private thisBook As BookProp
	''' <summary>
	''' Set by whichever routine fills the local table; for the first SQL layout it is the number of
	''' source records, not the number of rows inserted.
	''' </summary>
	Private m_iNodeCount As Integer
	Private m_oTree As ESStdTree
       ''' <summary>
       ''' Row values supplied by InitForCase and passed to Rules.getTreeParams when getParasD
       ''' computes parameter values.
       ''' </summary>
       Private moArrV As ArrayList
	''' <summary>
	''' When True, InitForCase accepts its input and Init loads the tables with the connection's
	''' local key.
	''' </summary>
	Private m_bHasKK As Boolean
	''' <summary>
	''' Field id of the cell using the tree; used to find the field in the table collection and its
	''' f element in the template XML.
	''' </summary>
	Private msRtfId As Integer
	''' <summary>
	''' Cell row and column, set by InitFldWithId or InitForCase; getParasD writes them into the
	''' parameter record and getSpecAttForPopupTree measures the selection limit from them.
	''' </summary>
	Private m_iR As Integer 'ÇàºÅÅÅÐòºÅ
	Private m_iC As Integer
       ''' <summary>
       ''' Template XML; moTpRoot must be set before getParasD runs, while getSpecAttForPopupTree
       ''' simply returns when it is Nothing.
       ''' </summary>
       Private moTpXml As New XmlDocument
       Private moTpRoot As XmlElement
       ''' <summary>
       ''' Serves only as the factory for the elements getParasD builds; those elements are never
       ''' appended to this document.
       ''' </summary>
       Private moRcXml As New XmlDocument
       ''' <summary>
       ''' Comma-separated parameter expressions; when non-empty, GetRsOfTree writes their values to
       ''' the local database before applying the filter.
       ''' </summary>
       Private msParas As String = ""

       Public Sub New(ByVal conn As connInfo, ByVal hasKK As Boolean, ByVal paraThisBook As BookProp)
           thisConn = conn
           thisBook = paraThisBook
           m_bHasKK = hasKK
       End Sub

       Public ReadOnly Property tree As ESStdTree
           Get
               tree = m_oTree
           End Get
       End Property

       '×Ô¼º¶ÁÈ¡Ê÷¶¨ÒåµÄÁ½¸öÒªº¦ÊôÐÔ
       Private m_iFillStyle As Integer = 0
       Public ReadOnly Property FillStyle() As Integer
           Get
               FillStyle = m_iFillStyle
           End Get
       End Property
       ''' <summary>
       ''' 1 when the field's treeSeparateFill flag is True, otherwise 0; set in Init and gates the
       ''' fill-style lookup.
       ''' </summary>
       Private m_iIsSeparateFill As Integer = 0
       Public ReadOnly Property IsSeparateFill As Integer
           Get
               IsSeparateFill = m_iIsSeparateFill
           End Get
       End Property
       '·Ö¸î
       Private m_iMaxSelNum As Integer = 0
       ''' <summary>
       ''' Largest number of selections the cell range allows, computed only for multi-select trees
       ''' with separate fill.
       ''' </summary>
       Public ReadOnly Property MaxSelNum() As Integer
           Get
               MaxSelNum = m_iMaxSelNum
           End Get
       End Property

       Public ReadOnly Property NodeCount() As Integer
           Get
               NodeCount = m_iNodeCount
           End Get
       End Property

       ''' <summary>
       ''' Decrypts the byte template with the Tpxml operation and parses it; if LoadXml throws,
       ''' moTpRoot keeps its previous value.
       ''' </summary>
       Public Sub SetTpXml(ByVal tpXml() As Byte)
           Dim sXml As String
           sXml = PubWeb.Decrypt(tpXml, PubWeb.esSec_op.Tpxml)
           moTpXml.LoadXml(sXml)
           moTpRoot = moTpXml.DocumentElement

       End Sub

       Public Sub SetTpRoot(ByVal xml As XmlElement)
           moTpRoot = xml
       End Sub


       '±¾µØ»¯½á¹¹·Ö²¼ÔÚtabs¼¯ºÏÀïÃæ
       Private m_oF As ESCore.ESxlField
       ''' <summary>
       ''' Table and field holding the tree; InitFldWithId sets them directly, otherwise Init
       ''' searches the loaded tables for them.
       ''' </summary>
       Private m_oT As ESCore.ESxlTable
       Private m_oTabs As ESCore.ESxlTables

       '¶ÔÓÚÓÐkk µÄÇé¿ö£¬ÐèÒªÕë¶Ô¾ßÌåÃ»¶¹Ä¿£¬µ÷ÓÃ´Ë½Ó¿Ú
       Public Sub InitForCase(ByVal arrV As ArrayList, ByVal r As Integer, ByVal c As Integer, ByVal filter As String)
           ' Without kk the call is ignored, so the row values, position and parameters stay as
           ' they were.
           If Not m_bHasKK Then Return
           moArrV = arrV
           m_iR = r
           m_iC = c
           ' An empty filter leaves any earlier parameter string in place rather than clearing it.
           If Not String.IsNullOrEmpty(filter) Then
               msParas = filter
           End If
       End Sub

       ''' <summary>
       ''' Points the object at field fId of table tId and takes the cell position from the field's
       ''' range. For example, r1 = 5 and pos = 2 on a CB-style table gives row 7, while a BC-style
       ''' table shifts the column instead.
       ''' </summary>
       Public Sub InitFldWithId(ByVal tabs As ESCore.ESxlTables, ByVal tId As Integer, ByVal fId As Integer, ByVal pos As Integer, _
                                ByVal xlTabs As xlTables)
           m_oTabs = tabs
           m_oT = CType(m_oTabs, ESCore._ESxlTables).Item("T" & CStr(tId))
           m_oF = CType(m_oT.Fields, _ESxlFields).Item("F" & CStr(fId))
           Dim xlF As xlField
           Dim xlT As xlTable
           xlT = xlTabs.item(xlTable.MakeLocalName(tId))
           xlF = xlT.item(xlField.MakeLocalName(fId))
           m_iR = xlF.rng.r1
           m_iC = xlF.rng.c1
           If xlT.Style = CESEnum_TabStyle.TABSTYLE_CB Then
               m_iR = m_iR + pos
           ElseIf xlT.Style = CESEnum_TabStyle.TABSTYLE_BC Then
               m_iC = m_iC + pos
           End If
       End Sub

       ''' <summary>
       ''' Reads k, v and fk back from the table Init filled, so Init must run first. It returns -1
       ''' with arrRs untouched when the table is empty; otherwise it returns the row count minus
       ''' one, the last index of the GetRows result.
       ''' </summary>
       Public Function GetLocalData(ByRef arrRs As Object) As Integer
           Dim strSql As String
           strSql = "select k,v,fk from Tree_" & m_oTree.Id
           Dim cols(0) As CESType_dbCol
           Dim oRs As IRecordset
           oRs = Me.thisConn.localDba.ExecQuery(strSql, cols)
           Using comWrp As New EsComWrapper(oRs)
               If oRs.EOF Then
                   GetLocalData = -1
                   Exit Function
               End If
               arrRs = oRs.GetRows
               GetLocalData = oRs.RowCount() - 1
           End Using
       End Function

       Public Function Init(ByVal treeName As String, ByVal rtfId As Integer) As Boolean
           m_oTree = New ESCore.ESStdTree
           CType(m_oTree, _ESStdTree).conn(thisConn.m_state)
           ' A lookup failure is copied into m_err and Init stops before touching the local table.
           If Not CType(m_oTree, _ESStdTree).GetOne(CESEnum_StdTbl_ID.CES_StdTreeID, treeName) Then
               m_err.CheckExecIsOk(m_oTree, "")
               Init = False
               Exit Function
           End If
           msRtfId = rtfId
           '´´½¨±¾µØ±íTree_³ÉÔ±
           Dim cols(0) As CESType_dbCol
           Dim strCre As String
           ' The table is created when absent and then emptied, so each Init starts from no rows
           ' whatever an earlier call left behind.
           strCre = "create table if not exists Tree_" & CType(m_oTree, _ESStdTree).Id & " ("
           strCre = strCre & "id int not null,"
           strCre = strCre & "k nvarchar(50) not null,"
           strCre = strCre & "v nvarchar(50) not null,"
           strCre = strCre & "fk nvarchar(50) null,"
           strCre = strCre & "flag int DEFAULT 0 not null,"
           strCre = strCre & "primary key(id)"
           strCre = strCre & ");"
           thisConn.localDba.ExecSql(strCre, cols,, False, 1)
           strCre = "delete from Tree_" & CType(m_oTree, _ESStdTree).Id
           thisConn.localDba.ExecSql(strCre, cols,, False, 1)
           '½«Ê÷Êý¾ÝÌî¶Áµ½±¾µØ±í£»
           '²»ÐèÒª¿¼ÂÇkk£¨ËÙÂı£©£»ÒòÎªÖµÓòÎÞ¹Ø¡£
           If m_oTabs Is Nothing Then
               m_oTabs = New ESxlTables
               m_oTabs.connect(thisConn.m_state, thisConn.localDBKey)
               If Not m_bHasKK Then
                   m_oTabs.GetAll(thisBook.RtId)
               Else
                   m_oTabs.GetAll(thisBook.RtId, thisConn.localDBKey)
               End If
               ' The loop variable is the m_oT field itself, so after Exit For m_oT is the table
               ' whose field F plus rtfId was found.
               For Each m_oT In m_oTabs
                   m_oF = m_oT.Fields.Item("F" & CStr(msRtfId))
                   If Not m_oF Is Nothing Then Exit For
               Next
           End If
           ' Dynamic fields get their standard information replaced with this tree's name before
           ' the tree is used.
           If Not m_oF Is Nothing AndAlso m_oF.stdType = CESEnum_StdType.CES_Dynamic Then              '¶¯Ì¬Ê÷¸Ä±ä±ê×¼ÐÅÏ¢
               EsWebCore.SetFldStdInfoOnDynamic(m_oF, treeName, CESEnum_StdType.CES_Tree)
           End If
           If Not m_oF Is Nothing Then
               m_iIsSeparateFill = CInt(IIf(m_oF.treeSeparateFill = True, 1, 0))
           End If
           ' Fill style and selection limit are looked up only for separate-fill fields; otherwise
           ' they stay 0.
           If m_iIsSeparateFill = 1 Then
               getSpecAttForPopupTree(m_oTree, m_iFillStyle, m_iMaxSelNum)
           End If
           ' Init's result is whatever filling the local table returns.
           Init = TreeData2Local(Me.m_oTree, Me.m_oT, Me.m_oF, Me.m_oTabs)
       End Function

       ''' <summary>
       ''' Fills the local table for either source type between BeginTrans and CommitTrans. Any
       ''' exception is recorded in m_err, with COM errors keeping their error code and the failing
       ''' member's name, and the function returns False.
       ''' </summary>
       Private Function TreeData2Local(ByRef oTree As ESStdTree, ByRef t As ESxlTable, ByRef f As ESxlField, _
                                       ByRef oTabs As ESxlTables) As Boolean
           '±»µ÷º¯Êý°üÀ¨ÊÂÎñ£¬¹Ê´ËÎñ»Ø¹ö¡£
           '»ñ¹¹Êý¾Ý£¨record£©¼¯
           Try
               Dim oRs As IRecordset
               thisConn.localDba.BeginTrans()
               If CType(oTree, _ESStdTree).ds.dsType = CESEnum_dsType.CES_dsSql Then
                   If Not GetRsOfTree(oTree, t, f, oTabs, oRs) Then TreeData2Local = False : Exit Function
                   ' The tree style selects how records map to k, v and fk; an unknown style
                   ' returns False without inserting anything.
                   Select Case CType(oTree, _ESStdTree).style
                       Case CESEnum_TreeStyle.TREESTYLE_NMFirstChild
                           creLocalRs_0(oTree, oRs)
                       Case CESEnum_TreeStyle.TREESTYLE_Length
                           creLocalRs_1(oTree, oRs)
                       Case CESEnum_TreeStyle.TREESTYLE_CNM
                           creLocalRs_2(oTree, oRs)
                       Case Else
                           TreeData2Local = False : Exit Function
                   End Select
                   '½«¸ù£¨prior.0.00Æä×év£©¼ÓÈëtbl
               Else
                   TreeData2Local_valSet(oTree)
               End If
               thisConn.localDba.CommitTrans()
               TreeData2Local = True : Exit Function
           Catch ex As COMException
               m_err.SetError(ex.ErrorCode, ex.TargetSite.DeclaringType.FullName & "." & ex.TargetSite.Name & ": " & ex.Message, "")
               TreeData2Local = False : Exit Function
           Catch ex As Exception
               m_err.SetError(-250, ex.Message, "")
               TreeData2Local = False : Exit Function
           Finally
               thisConn.localDba.RollbackTrans()
           End Try
       End Function

	''' <summary>
	''' Each record is a path of level columns. For row (A, B) the routine inserts k = A, v = A, fk
	''' = empty, then k = AB, v = B, fk = A. So k is the concatenated path, v the column's own value
	''' and fk the parent's path.
	''' </summary>
	Private Sub creLocalRs_0(ByRef oTree As ESStdTree, ByRef oRs As IRecordset)
		'Ô­ÓÐµÄÐÎÊ½£¬ÎÞ¹æÔò¡£
		Dim i As Integer
		Dim id As Integer
		Dim strK As String
		Dim strV As String
		Dim strFk As String
		Dim j As Integer
		Dim i1 As Integer
		Dim flag As Boolean = False
		Dim cols(0) As CESType_dbCol
		While Not (oRs.EOF)
			strV = ""
			strFk = ""
			strK = ""
			For j = 0 To oRs.FieldCount - 1
                   ' Null and empty columns are skipped, so the path continues from the last
                   ' non-empty level.
                   If Not IsDBNull(oRs.RowFields(i, j)) Then
                       If oRs.RowFields(i, j).ToString <> "" Then
                           ' The value is inserted only when it is not already a comma-delimited
                           ' token of the path so far. For example, path A followed by a column
                           ' holding A is concatenated but not inserted.
                           If InStr("," & strV & ",", "," & oRs.RowFields(i, j) & ",") <= 0 Then
                               flag = True
                           Else
                               flag = False
                           End If
                           strV = strV & oRs.RowFields(i, j)
                           strK = oRs.RowFields(i, j)
                           If j = 0 Then
                               strFk = ""
                           Else
                               ' Walks back to the nearest non-empty earlier column and appends
                               ' it. Because strFk is not reset between columns, it grows along
                               ' the row and matches the parent's k.
                               For i1 = 1 To j
                                   If IIf((oRs.RowFields(i, j - i1) Is Nothing), String.Empty, oRs.RowFields(i, j - i1).ToString) <> "" Then
                                       strFk = strFk & oRs.RowFields(i, j - i1)
                                       Exit For
                                   End If
                               Next
                           End If
                           ' The counter advances even for skipped values, and the inserted id is
                           ' the counter plus one, so ids start at 2 and can have gaps.
                           id = id + 1
                           Dim strSql As String = "insert into Tree_" & oTree.Id & " (id,k,v,fk) values (" + (id + 1).ToString + ",'" & Replace(strV, "'", "''") & "','" & Replace(strK, "'", "''") & "','" & Replace(strFk, "'", "''") & "')"
                           If flag Then
                               thisConn.localDba.ExecSql(strSql, cols,, False, 1)
                           End If
                       End If
                   End If
               Next
               i = i + 1
               oRs.moveNext()
           End While
           m_iNodeCount = i
       End Sub
       ''' <summary>
       ''' Codes encode their level by length. With codeLen 2,2,3, code 0102 matches the cumulative
       ''' length 4 at the second level, so its parent is Mid(code, 1, 4 - 2) = 01. A two-character
       ''' code is a root with an empty fk.
       ''' </summary>
       Private Sub creLocalRs_1(ByRef oTree As ESStdTree, ByRef oRs As IRecordset)
           '³¤¶ÈÐÎÊ½¡£
           Dim i As Integer
           Dim aryLen As Object
           aryLen = Split(oTree.codeLen, ",")
           Dim str1 As String
           Dim fldsCount As Integer
           fldsCount = oRs.FieldCount
           Dim cols(0) As CESType_dbCol
           While Not oRs.EOF
               Dim str2 As String
               str2 = oRs.Fields(0)
               Dim strLen_ As Integer
               strLen_ = Len(str2)
               Dim strV As String
               ' A single-column result uses the code as its display value; otherwise the second
               ' column supplies v.
               If fldsCount = 1 Then
                   strV = str2
               Else
                   strV = oRs.Fields(1)
               End If
               Dim len_ As Integer
               len_ = 0
               ' A code whose length matches no cumulative level leaves str1 as it was set for the
               ' previous record.
               For i = 0 To UBound(aryLen)
                   len_ = len_ + aryLen(i)
                   If strLen_ = aryLen(0) Then
                       str1 = ""
                       Exit For
                   ElseIf strLen_ = len_ Then
                       str1 = Mid(str2, 1, len_ - aryLen(i))
                       Exit For
                   End If
               Next
               ' A local declared without an initializer inside a loop body keeps its value
               ' between iterations, so id runs 1, 2, 3 and so on.
               Dim id As Integer
               id = id + 1
               Dim strSql As String = "insert into Tree_" & oTree.Id & " (id,k,v,fk) values (" & id & ",'" & Replace(str2, "'", "''") & "','" & Replace(strV, "'", "''") & "','" & _
                                   Replace(str1, "'", "''") & "')"
               thisConn.localDba.ExecSql(strSql, cols,, False, 1)
               oRs.moveNext()
           End While
           m_iNodeCount = oRs.RowCount
       End Sub

	''' <summary>
	''' Record columns are taken by position as fk, k and v, and the row number plus one becomes the
	''' id. A null value becomes an empty string because of the concatenation with an empty string.
	''' </summary>
	Private Sub creLocalRs_2(ByRef oTree As ESStdTree, ByRef oRs As IRecordset)
		'±È½ÏÓÐÈ±¿×£¬¿Ïµ¶µÄÐÎÊ½
		Dim strKeys As String
		Dim i As Integer
		Dim j As Integer
		Dim strSql As String
		Dim cols(0) As CESType_dbCol
           For i = 0 To oRs.RowCount - 1
               strKeys = CStr(i + 1)
               For j = 0 To oRs.FieldCount - 1
                   strKeys = strKeys & ",'" & Replace(oRs.RowFields(i, j) & "", "'", "''") & "'"
               Next
               strSql = "insert into Tree_" & oTree.Id & " (id,fk,k,v) values (" & strKeys & ")"
               thisConn.localDba.ExecSql(strSql, cols,, False, 1)
               oRs.moveNext()
           Next i
           m_iNodeCount = i
       End Sub

       ''' <summary>
       ''' Copies each value-set item's key, value and parent key, using its 1-based position as the
       ''' id.
       ''' </summary>
       Private Sub TreeData2Local_valSet(ByRef oTree As ESStdTree)
           Dim valSet As New ESStdValSet
           valSet = CType(oTree, _ESStdTree).valSet
           ' An empty value set inserts nothing and leaves the node count unchanged.
           If CType(valSet, _ESStdValSet).Count = 0 Then
               valSet = Nothing : Exit Sub
           End If
           Dim cols(0) As CESType_dbCol
           For xx As Integer = 1 To CType(valSet, _ESStdValSet).Count
               Dim item As CESType_StdValItem
               item = CType(valSet, _ESStdValSet).Item(xx)
               Dim strSql As String = "insert into Tree_" & oTree.Id & " (id,k,v,fk) values (" & xx & ",'" & Replace(item.key, "'", "''") & "','" & Replace(item.val, "'", "''") & "','" & _
                           Replace(item.fkey, "'", "''") & "')"
               thisConn.localDba.ExecSql(strSql, cols,, False, 1)
           Next
           m_iNodeCount = CType(valSet, _ESStdValSet).Count
           valSet = Nothing
       End Sub

	''' <summary>
	''' Produces the record set for SQL trees. Without a field filter, the tree executes against the
	''' book's report and kk. With a filter, a rule agent initialised for the book applies the
	''' special filter. Each failure is copied into m_err and returns False.
	''' </summary>
	Private Function GetRsOfTree(ByRef oTree As ESStdTree, ByRef t As ESxlTable, ByRef f As ESxlField, _
                                    ByRef oTabs As ESxlTables, ByRef oRs As IRecordset) As Boolean
		'Ò²¿Ï¶¨°üÀ¨ÊÂÎñ
		'¸ù¾Ýµ¥Ôª¸ñµÄ¶¨Òå£¬È¡µÃ¹¹ÊýÒªÇóµÄrecord¼¯¡£
           '1¡¢¹¹Èç×¢ÊÍËùÊö£¬kk£«ÆäËüÌõ¼þ£»
           '2¡¢ÆäËüÇé¿öÆäÖÐÒ²°üÀ¨²»·Ö¿kµÄ£¨Zr.a¼°r.x¼°Zr.a¼°rl.x¼°½èÌìµºµÈ£©¾ù²ÉÓÃrwAgent.ApplySimpleÓï¾ä³é³öÀ´£»
		'   Ïà¹Ø²ÎÊýµÄÇé¿ö¿¼ÂÇ£»
		If CType(oTree, _ESStdTree).ds.dsType <> CESEnum_dsType.CES_dsSql Then
               ' Non-SQL trees need no record set; oRs is left unassigned.
               GetRsOfTree = True
               Exit Function
           End If
           If Len(f.stdFilter) = 0 Then
               oRs = oTree.Execute(thisBook.RtId, thisBook.kk)
               If CType(oTree, _ESStdTree).errNumber <> 0 Then
                   m_err.CheckExecIsOk(oTree, "")
                   GetRsOfTree = False
                   Exit Function
               End If
           Else
               Dim strSpecialFilter As String
               strSpecialFilter = f.stdFilterSpec
               ' When the field has no stored special filter, one is derived from its plain filter
               ' through a new field object.
               If Len(strSpecialFilter) = 0 Then
                   Dim ofld As New ESxlField
                   ofld.connect(thisConn.m_state)
                   'È¡µÃ¾Éw±í·½Ê½µÄÒâ¼ûÀ¸
                   strSpecialFilter = ofld.UpdFilterSpec(f.Id, f.stdFilter, thisBook.RtId, oTree)
                   If ofld.errNumber <> 0 Then
                       m_err.CheckExecIsOk(ofld, "")
                       GetRsOfTree = False
                       Exit Function
                   End If

               End If

               Dim oRa As New ESCore.ESRuleAgent
               oRa.connect(thisConn.m_state, thisConn.localDBKey)
               oRa.initForApply(thisBook.RtId, thisConn.m_state.userId, thisBook.RcId, thisBook.kk, thisBook.wftName, oTabs.TabsProp)
               ' Parameter values are written to the local database before ApplySimple, so the
               ' filter can read them.
               If Not String.IsNullOrEmpty(msParas) Then
                   getParasD()
               End If
               oRs = oRa.ApplySimple(strSpecialFilter)
               If oRa.errNumber <> 0 Then
                   m_err.CheckExecIsOk(oRa, "")
                   GetRsOfTree = False
                   Exit Function
               End If
           End If
           GetRsOfTree = True
       End Function
       ''' <summary>
       ''' Builds a record element d holding one t element per table and r elements per row. Each
       ''' field listed in the tpara attribute receives the value of the parameter at the same
       ''' position in the comma-separated parameter string. The result is then written to the local
       ''' database for the book's report and kk.
       ''' </summary>
       Private Sub getParasD()
           Dim a, b
           Dim i As Integer
           Dim dEleLoc As XmlElement
           Dim dEleFld As XmlElement
           Dim tEleTb As XmlElement

           dEleLoc = moRcXml.CreateElement("d")
           Dim fld As XmlElement
           ' Looks up the tree's own field in the template; its tpara attribute names, by field
           ' id, the fields that receive parameters.
           fld = moTpRoot.SelectSingleNode("ts/t/f[@i='" & CStr(msRtfId) & "']")
           If fld.Attributes.GetNamedItem("tpara") Is Nothing Then
               'Do nothing
           Else

               Dim ss As String
               ss = fld.GetAttribute("tpara")
               If ss.Trim() = "" Then

               Else
                   a = Split(ss, ",")
                   b = Split(msParas, ",")
                   Dim tmp0
                   For i = 0 To UBound(a)
                       tmp0 = a(i)
                       dEleFld = moTpRoot.SelectSingleNode("ts/t/f[@i='" & tmp0 & "']")
                       Dim strTableId As String
                       Dim tEle As XmlElement
                       Dim rEle As XmlElement
                       Dim fEle As XmlElement
                       Dim tmpV As String
                       Dim tmpStr() As String
                       Dim p As Long

                       tEle = dEleFld.ParentNode
                       strTableId = tEle.GetAttribute("i")
                       tEleTb = dEleLoc.SelectSingleNode("t[@i='" + strTableId + "']")
                       ' A table element is created once, with a first row carrying the cell's row
                       ' and column. Later fields of the same table reuse that first row.
                       If tEleTb Is Nothing Then
                           tEleTb = moRcXml.CreateElement("t")
                           dEleLoc.AppendChild(tEleTb)
                           tEleTb.SetAttribute("i", strTableId)
                           tEleTb.SetAttribute("rn", 1)
                           tEleTb.SetAttribute("rn1", 1)
                           tEleTb.SetAttribute("rn2", 1)

                           ' ÓÕ±äºëÓ£¬ÒÔloc×Ö·ûÈÃÊý¾ÝÊÜ¼Î´Ó¶øÀå³þÉú»÷Ê§°Ü£¡
                           rEle = moRcXml.CreateElement("r")
                           tEleTb.AppendChild(rEle)
                           rEle.SetAttribute("n", 1)
                           rEle.SetAttribute("x", m_iR)
                           rEle.SetAttribute("y", m_iC)
                           rEle.SetAttribute("nu", 0)
                       Else
                           rEle = tEleTb.ChildNodes(0)
                       End If

                       If IsArray(b) Then
                           tmpV = Rules.getTreeParams(b(i), moArrV, m_iR, m_iC)
                       Else
                           tmpV = ""
                       End If
                       ' A value containing a colon after its first character is split into
                       ' several rows. For example, a:b puts a in row 1 and b in row 2, creating
                       ' row 2 when absent.
                       If tmpV.IndexOf(":") > 0 Then       ' Ложހñ¶¯Ì¬Ê÷
                           tmpStr = tmpV.Split(":")
                           For p = 0 To tmpStr.Length - 1
                               If p > 0 Then
                                   If p + 1 > tEleTb.ChildNodes.Count Then
                                       rEle = moRcXml.CreateElement("r")
                                       tEleTb.AppendChild(rEle)
                                       rEle.SetAttribute("n", p + 1)
                                   Else
                                       rEle = tEleTb.ChildNodes(CInt(p))
                                   End If
                               End If
                               fEle = moRcXml.CreateElement("f")
                               rEle.AppendChild(fEle)
                               With fEle
                                   .SetAttribute("i", dEleFld.GetAttribute("i"))
                                   ' A stored s of -1 is written as 0; other values are copied
                                   ' unchanged.
                                   .SetAttribute("s", IIf(CDbl(dEleFld.GetAttribute("s")) = -1, 0, dEleFld.GetAttribute("s")))
                                   .SetAttribute("bt", dEleFld.GetAttribute("bt"))
                                   .SetAttribute("v", CStr(tmpStr(CInt(p))))
                               End With
                           Next
                           ' rn records the greatest number of rows any parameter produced for
                           ' this table.
                           tEleTb.SetAttribute("rn", Math.Max(CInt(tEleTb.GetAttribute("rn")), tmpStr.Length))
                       Else
                           fEle = moRcXml.CreateElement("f")
                           rEle.AppendChild(fEle)
                           With fEle
                               .SetAttribute("i", dEleFld.GetAttribute("i"))
                               .SetAttribute("s", IIf(CDbl(dEleFld.GetAttribute("s")) = -1, 0, dEleFld.GetAttribute("s")))
                               .SetAttribute("bt", dEleFld.GetAttribute("bt"))
                               .SetAttribute("v", tmpV)
                           End With
                       End If
                   Next
               End If
           End If

           LocalDB.RcXml2LocalDB(dEleLoc, thisBook.RtId, thisBook.kk, thisConn.localDba, thisConn.localDBKey, False)
       End Sub
       ' ¶þ¼¶ÈÝÆ÷Ê÷ÐèÒªµÃµ½Ò»Ð©ÔÚÇ°¶ËĞèÒªµÄÊôĞÔ
       Private Sub getSpecAttForPopupTree(ByVal oTree As ESStdTree, ByRef fillStyle As CESEnum_TabStyle, ByRef maxSelNum As Long)
           ' Only multi-select trees with a template and a matching field get a fill style;
           ' otherwise both outputs keep their values.
           If Not CType(oTree, _ESStdTree).multiSelect Then
               Return
           End If
           If moTpRoot Is Nothing Then Return
           Dim eleFld As XmlElement
           eleFld = moTpRoot.SelectSingleNode("ts/t/f[@i='" & CStr(msRtfId) & "']")
           If eleFld Is Nothing Then
               Return
           End If
           ' The fill style comes from the s attribute of the table element containing the field.
           fillStyle = eleFld.ParentNode.Attributes.GetNamedItem("s").Value
           ' A ZH table resolves to GD when hm is 0, CB when hm is 1, and BC for any other hm
           ' value.
           If fillStyle = CESEnum_TabStyle.TABSTYLE_ZH Then
               If CDbl(eleFld.GetAttribute("hm")) = 0 Then  ' ºáÏòÊ±°´ÁĞ´¦Àí£¬ÊúÏòÊ±°´ĞĞ´¦Àí
                   fillStyle = CESEnum_TabStyle.TABSTYLE_GD
               Else
                   fillStyle = IIf(CDbl(eleFld.GetAttribute("hm")) = 1, CESEnum_TabStyle.TABSTYLE_CB, CESEnum_TabStyle.TABSTYLE_BC)
               End If
           End If
           ' CB counts rows and BC counts columns from the current cell to the field's end. For
           ' example, r2 = 10 with m_iR = 4 gives 7 selections.
           Select Case fillStyle
               Case CESEnum_TabStyle.TABSTYLE_CB
                   maxSelNum = CDbl(eleFld.GetAttribute("r2")) - m_iR + 1
               Case CESEnum_TabStyle.TABSTYLE_BC
                   maxSelNum = CDbl(eleFld.GetAttribute("c2")) - m_iC + 1
               Case Else   ' ¸´Ñ¡°´Å¥µÄ¸ß¶È£¬ÔİÊ±»¹Ã»ÓÃµ½£¬±£ÁôÒÔ±¸½«À´Ê¹ÓÃ
                   maxSelNum = 0
           End Select
           ' Îª¶þ¼¶ÈÝÆ÷Ê÷ÌØÊâ´¦Àí£¬ÒòÎª¶þ¼¶Ê÷ÓÖ¶àÑ¡ÓÖ´æÔÚÕ¹¿ª/ÊÕÆ𰴼üÇé¿öÊÇ£¬ÊúÏòÌî³å¸üÓÐÓÃ
           fillStyle -= 1
       End Sub
   End Class
