' Loads, edits and saves the tables that belong to one menu template, along with each table's
' field collection. GetAll rebuilds the collection from ES_MbRTTS and ES_MbRTFS in one batched
' query pair. Save replaces the stored rows and commits. On failure, each public method returns
' False and records the reason in the inherited m_err, so callers copy it with CheckExecIsOk. The
' table rows and the field rows are linked only by rttId, so NewTable, Save and ExistsFld all key
' on that value.
Imports System.Runtime.InteropServices
Imports CoDBCommonLib
Imports ESCommon
Imports ESCore11


''' <summary>
''' 菜单模板RT集合
''' </summary>
''' <remarks></remarks>
Public Class EsMbTables
    Inherits Bos(Of EsMbTable)

#Region "构造函数和析构函数"
    ''' <summary>
    ''' 构造函数
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.New(True, False)
    End Sub

    ''' <summary>
    ''' 构造函数
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal connState As CESType_ConnState, Optional otherDb As String = "")
        MyBase.New(connState, otherDb, True, False)
    End Sub
#End Region

#Region "复制"
    Public Function CopyFromEsXlTables(ByVal xlTables As ESxlTables) As Boolean
        Try
            Dim t As EsMbTable
            Dim xlTable As ESxlTable

            '重置错误信息
            m_err.Reset()

            '拷贝所有EsXlTables
            For Each t In list
                ' The lookup key is "T" followed by the table id, so rttId 7 looks up "T7"; a
                ' table with no matching sheet keeps its current style.
                xlTable = xlTables.Item("T" & t.rttId)
                If xlTable IsNot Nothing Then
                    t.style = xlTable.style
                End If
            Next
            '返回
            Return True

        Catch ex As COMException
            '发生意外
            m_err.SetError(ex)
        Catch ex As Exception
            '发生意外
            m_err.SetError(CESConst_Error.kCesErrEsMbTablesFnCopyFromEsXlTables, ex.Message)
        End Try
        ' Reached only from a catch block: COM exceptions keep their own ErrorCode, while any
        ' other exception is recorded as kCesErrEsMbTablesFnCopyFromEsXlTables.
        Return False
    End Function
#End Region

#Region "获取EsMbTables"
    ''' <summary>
    ''' 获取指定编号的菜单模板的所有表单*
    ''' </summary>
    ''' <param name="rtId">功能编号*</param>
    ''' <returns>获取是否成功</returns>
    ''' <remarks></remarks>
    Public Function GetAll(ByVal rtId As String, Optional ByVal rwFlag As String = "") As Boolean
        Try
            Dim params As cESParams
            Dim otRs As IESRecordset
            Dim ofRs As IESRecordset
            Dim table As EsMbTable
            Dim sSql As String

            '重置错误信息
            m_err.Reset()

            '清空集合
            Clear()

            '读写标记只允许为读或写字段
            If Not String.IsNullOrEmpty(rwFlag) AndAlso
               Not String.Equals(rwFlag, CESConst_mb_fldDefine.FLD_MB_R, StringComparison.OrdinalIgnoreCase) AndAlso
               Not String.Equals(rwFlag, CESConst_mb_fldDefine.FLD_MB_W, StringComparison.OrdinalIgnoreCase) Then
                ' rwFlag is later concatenated into the SQL as a column name, so only an empty
                ' value or R/W in any letter case gets past this point; anything else fails before
                ' a query is queued.
                m_err.SetError(CESConst_Error.kCesErrEsMbTablesFnGetAll, "无效的读写标记：" & rwFlag)
                Return False
            End If

            '获取RTT
            params = New cESParams
            ' Parameter 0 binds the RtId placeholder. When a flag is given, parameter 1 binds the
            ' table's R or W column to 1, so only readable or writable tables are returned.
            params.SetText(0, CESConst_mb_fldDefine.FLD_MB_RTID, rtId)
            If Not String.IsNullOrEmpty(rwFlag) Then
                params.SetInt(1, rwFlag, 1)
            End If
            ' Both selects are queued and run together by ExecQueryBatch; their results come back
            ' in queue order through rsListItem(0) for tables and rsListItem(1) for fields.
            m_oDba.BeginQueryBatch()
            m_oDba.SelectTable(CESConst_mb_fldDefine.ES_MBRTTS, "*", params, CESConst_mb_fldDefine.FLD_MB_SORTNO)

            '获取FLD
            sSql = "SELECT f.*"
            sSql = sSql & "  FROM " & CESConst_mb_fldDefine.ES_MBRTFS & " f," & CESConst_mb_fldDefine.ES_MBRTTS & " t"
            ' The positional placeholders are filled from the same params object: index 0 for
            ' t.RtId, then index 1 for the table flag and index 2 for the field flag.
            sSql = sSql & "  WHERE t.RtId=?"
            sSql = sSql & " AND f.rttId = t.rttid "
            If Not String.IsNullOrEmpty(rwFlag) Then
                sSql = sSql & " AND t." & rwFlag & "=?"
                sSql = sSql & " AND f." & rwFlag & "=?"
                params.SetInt(2, rwFlag, 1)
            End If
            ' Field rows are sorted first by the table's SortNo and then by RttId, which puts them
            ' in the same table sequence as the first query, grouped table by table.
            sSql = sSql & " ORDER BY t." & CESConst_mb_fldDefine.FLD_MB_SORTNO & ",f.RttId,f." & CESConst_mb_fldDefine.FLD_MB_SORTNO

            m_oDba.ExecQuery(sSql, params)
            m_oDba.ExecQueryBatch()

            '检查错误
            If Not m_err.CheckExecIsOk(m_oDba, Me.ToString) Then Return False
            ' Errors are checked once after the whole batch, with this collection's ToString as
            ' the source.
            otRs = m_oDba.rsListItem(0)
            '如果返回结果为空，则返回
            If otRs.eof Then
                ' No table rows leaves the collection empty (it was cleared above) and still
                ' counts as success.
                Return True
            End If

            ofRs = m_oDba.rsListItem(1)

            '获取RT
            table = Nothing
            While Not otRs.eof
                ' NewTable is given no index, so each loaded table is appended in SortNo order
                ' together with a fresh, empty EsMbFields.
                table = NewTable(otRs.fieldsInt(CESConst_mb_fldDefine.FLD_MB_RTTID))
                '设置RT属性
                SetTableFromRs(table, otRs)
                ' Every table receives the same field recordset ofRs, along with its own rttId.
                If Not table.fields.GetAll(table.rttId, ofRs) Then
                    m_err.CheckExecIsOk(table.fields)
                    ' Tables loaded before the failing one stay in the collection; the error comes
                    ' from that table's fields object.
                    Return False
                End If

                otRs.MoveNext()
            End While

            '返回成功
            Return True

        Catch ex As COMException
            '发生意外
            m_err.SetError(ex)
        Catch ex As Exception
            '发生意外
            m_err.SetError(CESConst_Error.kCesErrEsMbTablesFnGetAll, ex.Message)
        End Try

        '发生意外
        Return False
    End Function
#End Region

#Region "保存EsMbTables"
    ''' <summary>
    ''' 保存功能SHEET集合*
    ''' </summary>
    ''' <param name="rtId">菜单编号*</param>
    ''' <returns>保存是否成功</returns>
    ''' <remarks></remarks>
    Public Function Save(ByVal rtId As String) As Boolean
        Dim lNum As Integer
        Dim fldCount As Integer
        Dim i As Integer
        Dim fldParams As cESParams
        Dim table As EsMbTable
        Dim params As cESParams
        Dim sSql As String

        Try
            '重置错误信息
            m_err.Reset()

            params = New cESParams

            '删除所有RTT
            params.SetText(0, CESConst_mb_fldDefine.FLD_MB_RTID, rtId)
            ' The old table rows for this template are deleted before the new ones are inserted,
            ' so Save replaces the set rather than merging into it.
            If Not m_oDba.DeleteTable(CESConst_mb_fldDefine.ES_MBRTTS, params) Then
                '如果失败，则报错并中断操作
                m_err.CheckExecIsOk(m_oDba)
                Return False
            End If

            '删除所有不存在RTT中的FLD
            sSql = "delete f from ES_MbRTFS f where not exists (select * from ES_MbRTTs t where t.rttId=f.rttId)"
            ' This statement depends on the delete above: removing the table rows first turns
            ' their field rows into orphans. It is not limited to rtId, so orphaned field rows of
            ' any template are removed too.
            If Not m_oDba.ExecSql(sSql, Nothing) Then
                '如果失败，则报错并中断操作
                m_err.CheckExecIsOk(m_oDba)
                Return False
            End If

            '获取RT个数
            fldCount = Me.count

            '存储所有RTT
            fldParams = New cESParams
            ' lNum runs on across tables, nine values each: table 0 fills slots 0–8 and table 1
            ' fills slots 9–17. All tables then go into a single InsertTable call.
            lNum = -1
            For i = 0 To fldCount - 1
                table = Me(i)
                With fldParams
                    '存储到对象参数中
                    lNum = lNum + 1
                    .SetInt(lNum, CESConst_mb_fldDefine.FLD_MB_RTTID, table.rttId)
                    lNum = lNum + 1
                    .SetText(lNum, CESConst_mb_fldDefine.FLD_MB_RTID, rtId)
                    lNum = lNum + 1
                    .SetText(lNum, CESConst_mb_fldDefine.FLD_MB_TITLE, table.title)
                    lNum = lNum + 1
                    .SetInt(lNum, CESConst_mb_fldDefine.FLD_MB_SHOWSTYLE, table.showStyle)
                    lNum = lNum + 1
                    .SetText(lNum, CESConst_mb_fldDefine.FLD_MB_INDEXSPEC, table.indexSpec)
                    lNum = lNum + 1
                    .SetText(lNum, CESConst_mb_fldDefine.FLD_MB_INDEXDESC, table.indexDesc)
                    lNum = lNum + 1
                    .SetInt(lNum, CESConst_mb_fldDefine.FLD_MB_SORTNO, table.sortNo)

                    lNum = lNum + 1
                    .SetInt(lNum, CESConst_mb_fldDefine.FLD_MB_R, table.r)
                    lNum = lNum + 1
                    .SetInt(lNum, CESConst_mb_fldDefine.FLD_MB_W, table.w)
                End With
            Next i
            If Not m_oDba.InsertTable(CESConst_mb_fldDefine.ES_MBRTTS, fldParams) Then
                '如果失败，则报错并中断操作
                m_err.CheckExecIsOk(m_oDba)
                Return False
            End If
            '存储所有FLD
            For i = 0 To fldCount - 1
                ' Fields are saved only after every table row has been inserted, and they use the
                ' same m_oDba, so they share its pending transaction.
                table = Me(i)
                '存储功能相关属性的所有SHEET
                If Not table.fields.Save(m_oDba, table.rttId) Then
                    m_err.CheckExecIsOk(table.fields)
                    Return False
                End If
            Next i

            '提交事务
            If Not (m_oDba.CommitTrans) Then
                '如果失败，则报错并中断操作
                m_err.CheckExecIsOk(m_oDba)
                ' The commit is attempted only once every delete and insert has succeeded; any
                ' earlier failure returns False without committing.
                Return False
            End If

            '返回成功
            Return True

        Catch ex As COMException
            '发生意外
            m_err.SetError(ex)
        Catch ex As Exception
            '发生意外
            m_err.SetError(CESConst_Error.kCesErrEsMbTablesFnSave, ex.Message)
        End Try

        '发生意外
        Return False
    End Function
#End Region

#Region "新建EsMbTable"
    ''' <summary>
    ''' 添加菜单模板Rt*
    ''' </summary>
    ''' <param name="rttId"> 菜单模板Rt编号*</param>
    ''' <param name="idxBasedZero">要插入的索引*</param>
    ''' <returns>新建EsMbTable</returns>
    ''' <remarks></remarks>
    Public Function NewTable(ByVal rttId As Integer, Optional ByVal idxBasedZero As Integer = -1) As EsMbTable
        Dim notIsAdd As Boolean
        Dim t As EsMbTable

        ' Inserting needs a valid position, so count 3 with index 1 inserts at position 1, while
        ' an index of -1, an index of 3, or an empty collection appends.
        notIsAdd = idxBasedZero >= 0 AndAlso idxBasedZero <= count - 1 AndAlso count > 0

        '创建EsMbTable
        t = New EsMbTable
        '添加EsMbFields
        t.fields = New EsMbFields
        ' The new table gets its own empty EsMbFields, so callers can add fields to it straight
        ' away.
        t.rttId = rttId

        If Not notIsAdd Then
            Me.Add(t)
        Else
            Me.Insert(t, idxBasedZero)
        End If

        Return t
    End Function
#End Region

#Region "查找是否含有字段标识"
    ''' <summary>
    ''' 查找是否含有功能字段标识
    ''' </summary>
    ''' <param name="rtfId">菜单模板字段Id</param>
    ''' <returns>是否存在</returns>
    ''' <remarks></remarks>
    Public Function ExistsFld(ByVal rtfId As Integer, Optional ByRef rttId As Integer = 0) As Boolean
        Dim table As EsMbTable

        ' A zero rtfId returns False at once and leaves the caller's rttId untouched.
        If rtfId = 0 Then Return False

        ' Past the zero check, rttId is cleared, so a miss reports 0 and a hit reports the first
        ' table whose fields hold the key.
        rttId = 0

        '搜索
        For Each table In list
            If table.fields.FindByKey(rtfId) IsNot Nothing Then
                rttId = table.rttId
                Return True
            End If
        Next

        Return False
    End Function
#End Region

#Region "私有函数"
    ''' <summary>
    ''' 从记录集中设置ESSysTable
    ''' </summary>
    ''' <param name="t">菜单模板Rt</param>
    ''' <param name="rs">记录集</param>
    ''' <remarks></remarks>
    Private Sub SetTableFromRs(ByVal t As EsMbTable, ByVal rs As IESRecordset)
        ' Only the table's scalar columns are copied; its fields collection is left as NewTable
        ' created it.
        With t
            .rttId = rs.fieldsInt(CESConst_mb_fldDefine.FLD_MB_RTTID)
            .title = rs.fieldsText(CESConst_mb_fldDefine.FLD_MB_TITLE)
            .showStyle = rs.fieldsInt(CESConst_mb_fldDefine.FLD_MB_SHOWSTYLE)
            .indexSpec = rs.fieldsText(CESConst_mb_fldDefine.FLD_MB_INDEXSPEC)
            .indexDesc = rs.fieldsText(CESConst_mb_fldDefine.FLD_MB_INDEXDESC)
            .sortNo = rs.fieldsInt(CESConst_mb_fldDefine.FLD_MB_SORTNO)

            .r = rs.fieldsInt(CESConst_mb_fldDefine.FLD_MB_R)
            .w = rs.fieldsInt(CESConst_mb_fldDefine.FLD_MB_W)
        End With
    End Sub
#End Region

End Class
