' Business objects for the ES_MbFunc table. EsMbFunc holds one row; it can load the row by id or
' name from the ES_v_MbFunc view, check that its number, name and link are unique, save it as an
' insert or an update, delete it with a cleanup of dependent tables, and propose the next function
' number. EsMbFuncs fills a list by creating one EsMbFunc per view row through SetPropFromRs. The
' inherited flag m_bExistsDb is shared state across Init, Save, CheckUnique and
' CheckOpAndLinkIsUnique: it picks insert or update and decides whether the object's own FuncId
' takes part in uniqueness checks. EsMbTable is a plain holder that exposes rttId as its key.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

Imports ESCommon
Imports CESCommonClass
Imports CoDBCommonLib
Imports ESCoreLib

''' <summary>
''' One ES_MbFunc row. m_bExistsDb is set by Init whenever a nonzero id is supplied and by a
''' successful Save, and it drives both the insert/update choice and the uniqueness queries.
''' </summary>
Public Class EsMbFunc
    Inherits Bo
#Region "types"
    ''' <summary>
    ''' Filter kinds read by the private GetOne. The kFilterId value is converted with CInt and
    ''' matched against FuncId, and the kFilterName value is converted with CStr and matched against
    ''' FuncName.
    ''' </summary>
    Public Enum CESENUM_MBFUNC_FILTER
        kFilterId = 0
        kFilterName = 1
    End Enum

    ''' <summary>
    ''' The fields and properties of this class are typed with EsMbConst.Enum_FuncOpType rather than
    ''' this nested enum.
    ''' </summary>
    Public Enum Enum_FuncOpType
        unknown = 0         ' 未知
        fill = 1            ' 填报
        dataQuery = 2       ' 查询
    End Enum
#End Region
#Region "属性字段"
    Private m_iFuncId As Integer
    Private m_sFuncNo As String
    Private m_sFuncName As String
    Private m_iLinkType As Integer
    Private m_sLinkId As String
    ''' <summary>
    ''' Written to the OpType column as CInt and read back with fieldsInt. With Option Strict Off,
    ''' the integer converts back to the enum implicitly.
    ''' </summary>
    Private m_iOpType As EsMbConst.Enum_FuncOpType
    Private m_iVersion As Integer

    ''' <summary>
    ''' Neither Add nor Update writes this field. It only comes from Init or from the view's
    ''' LinkName column, and it is used in the duplicate-link error message.
    ''' </summary>
    Private m_sLinkName As String

    ''' <summary>
    ''' The public GetOne clears this list and adds a single entry before the private GetOne turns
    ''' it into query parameters.
    ''' </summary>
    Private m_oFilters As BoFilters(Of CESENUM_MBFUNC_FILTER)
#End Region

#Region " New "
    ''' <summary>
    ''' Unlike the other constructor, this one does not call Init. As a result m_sLinkName stays
    ''' Nothing, and m_bExistsDb is left as the base constructor set it.
    ''' </summary>
    Public Sub New(ByVal connState As CESType_ConnState, Optional ByVal otherDb As String = "")
        MyBase.New(connState, otherDb)
        m_iFuncId = 0
        m_sFuncNo = ""
        m_sFuncName = ""
        m_iLinkType = 0
        m_sLinkId = ""
        m_iOpType = EsMbConst.Enum_FuncOpType.unknown
        m_iVersion = 0
        m_oFilters = New BoFilters(Of CESENUM_MBFUNC_FILTER)

    End Sub

    ''' <summary>
    ''' Resets every field and then applies the arguments through Init. With all defaults, funcId is
    ''' 0, so the object counts as new.
    ''' </summary>
    Public Sub New(Optional ByVal funcId As Integer = 0, _
                   Optional ByVal funcNo As String = "", _
                   Optional ByVal funcName As String = "", _
                   Optional ByVal linkType As Integer = 0, _
                   Optional ByVal linkId As String = "", _
                   Optional ByVal opType As EsMbConst.Enum_FuncOpType = EsMbConst.Enum_FuncOpType.unknown, _
                   Optional ByVal version As Integer = 0, _
                   Optional ByVal linkName As String = "")
        MyBase.New()
        m_iFuncId = 0
        m_sFuncNo = ""
        m_sFuncName = ""
        m_iLinkType = 0
        m_sLinkId = ""
        m_iOpType = EsMbConst.Enum_FuncOpType.unknown
        m_iVersion = 0
        m_oFilters = New BoFilters(Of CESENUM_MBFUNC_FILTER)
        Me.Init(funcId, funcNo, funcName, linkType, linkId, opType, version, linkName)
    End Sub
    ''' <summary>
    ''' Overwrites every data field except the filter list. It is also the single place, besides
    ''' Save, that decides m_bExistsDb.
    ''' </summary>
    Public Sub Init(Optional ByVal funcId As Integer = 0, _
                   Optional ByVal funcNo As String = "", _
                   Optional ByVal funcName As String = "", _
                   Optional ByVal linkType As Integer = 0, _
                   Optional ByVal linkId As String = "", _
                   Optional ByVal opType As EsMbConst.Enum_FuncOpType = EsMbConst.Enum_FuncOpType.unknown, _
                   Optional ByVal version As Integer = 0, _
                   Optional ByVal linkName As String = "")

        m_iFuncId = funcId
        m_sFuncNo = funcNo
        m_sFuncName = funcName
        m_iLinkType = linkType
        m_sLinkId = linkId
        m_iOpType = opType
        m_iVersion = version

        m_sLinkName = linkName

        ' For example, Init(5) makes a later Save take the Update path. Init(0) makes Save insert
        ' and lets Add allocate an id.
        m_bExistsDb = (m_iFuncId <> 0)
    End Sub
#End Region

#Region " Properties "
    ''' <summary>
    ''' 函数ID
    ''' </summary>
    Public Property funcId() As Integer
        Get
            Return m_iFuncId
        End Get
        Set(ByVal value As Integer)
            m_iFuncId = value
        End Set
    End Property

    ''' <summary>
    ''' 函数编号
    ''' </summary>
    Public Property funcNo() As String
        Get
            Return m_sFuncNo
        End Get
        Set(ByVal value As String)
            m_sFuncNo = value
        End Set
    End Property

    ''' <summary>
    ''' 函数名称
    ''' </summary>
    Public Property funcName() As String
        Get
            Return m_sFuncName
        End Get
        Set(ByVal value As String)
            m_sFuncName = value
        End Set
    End Property

    ''' <summary>
    ''' 关联类型（0-有其他模块调用，1-直接编辑调用 ）
    ''' </summary>
    Public Property linkType() As Integer
        Get
            Return m_iLinkType
        End Get
        Set(ByVal value As Integer)
            m_iLinkType = value
        End Set
    End Property

    ''' <summary>
    ''' 关联ID
    ''' </summary>
    Public Property linkId() As String
        Get
            Return m_sLinkId
        End Get
        Set(ByVal value As String)
            m_sLinkId = value
        End Set
    End Property

    ''' <summary>
    ''' 操作类型
    ''' </summary>
    Public Property opType() As EsMbConst.Enum_FuncOpType
        Get
            Return m_iOpType
        End Get
        Set(ByVal value As EsMbConst.Enum_FuncOpType)
            m_iOpType = value
        End Set
    End Property

    ''' <summary>
    ''' Numeric form of opType, for callers that need an Integer instead of the enum.
    ''' </summary>
    Public ReadOnly Property opTypeVal() As Integer
        Get
            Return m_iOpType
        End Get
    End Property

    ''' <summary>
    ''' 数据标识
    ''' </summary>
    Public Property version() As Integer
        Get
            Return m_iVersion
        End Get
        Set(ByVal value As Integer)
            m_iVersion = value
        End Set
    End Property

    ''' <summary>
    ''' 关联名称
    ''' </summary>
    Public Property linkName() As String
        Get
            Return m_sLinkName
        End Get
        Set(ByVal value As String)
            m_sLinkName = value
        End Set
    End Property

#End Region

#Region " Methods "
    ''' <summary>
    ''' Add or Update only stages the change; nothing is kept until CommitTrans succeeds. Which
    ''' branch runs depends on m_bExistsDb as last set by Init or a successful Save, not on the current funcId.
    ''' </summary>
    Public Function Save() As Boolean
        Try
            m_err.Reset()

            If Not Me.m_bExistsDb Then
                ' 新增数据
                If Not Add(m_oDba) Then Return False
            Else
                ' 修改数据
                If Not Update(m_oDba) Then Return False
            End If

            ' If the commit fails, the error is copied from m_oDba and m_bExistsDb stays
            ' unchanged, so a retry inserts again. Add only allocates an id while m_iFuncId is 0,
            ' so the retry reuses the id assigned by the failed attempt.
            If Not m_oDba.CommitTrans Then
                m_err.CheckExecIsOk(m_oDba, Me.ToString)
                Return False
            Else
                ' From here on, a later Save updates the row, and CheckUnique passes FuncId so the
                ' stored row is handled as existing.
                Me.m_bExistsDb = True
                Return True
            End If

        Catch ex As COMException
            m_err.SetError(ex)
        Catch ex As System.Exception
            m_err.SetError(20900, ex.Message, "")
        End Try

        Return False
    End Function

    ''' <summary>
    '''  根据id获取一个基类实例
    ''' </summary>
    ''' <param name="idOrName">主键Id/名称，具体是什么，取决于 filterType 的值</param>
    ''' <param name="filterType">
    ''' 过滤值类型：
    ''' kFilterId 			-- 以id值来过滤，这时，idOrName的内容应该是id值
    ''' kFilterName			-- 以name值来过滤，这时，idOrName的内容应该是name值
    ''' </param>
    ''' <returns> 获取一个实例 </returns>
    Public Function GetOne(ByVal idOrName As Object, _
                Optional ByVal filterType As CESENUM_MBFUNC_FILTER = CESENUM_MBFUNC_FILTER.kFilterId) As Boolean
        Try
            m_err.Reset()
            ' Clearing first guarantees that exactly one criterion is applied. Without it,
            ' repeated calls would pile up filters that all end up in the same query.
            Me.m_oFilters.Clear()
            Me.m_oFilters.Add(filterType, idOrName)

            Return Me.GetOne()

        Catch ex As COMException
            m_err.SetError(ex)
        Catch ex As System.Exception
            m_err.SetError(20901, ex.Message, "")
        End Try

        Return False

    End Function

    ''' <summary>
    ''' 检查各个uniqueIndex是否重复
    ''' </summary>
    ''' <returns>如果没有重复，返回0；否则，
    '''     返回1 - 表示编号重复
    '''     返回2 - 表示名称重复
    '''     返回3 - 表示关联的name值重复
    ''' </returns>
    Public Function CheckUnique() As Integer
        ' The checks run in order, and the first duplicate found decides the result. For example,
        ' a row whose number and name both already exist returns 1. For stored rows, the FuncId
        ' column name and value are passed to CheckAKIsUnique; for new rows the column name is
        ' empty.
        m_err.Reset()

        ' 编号不能重复
        If Not Me.CheckAKIsUnique(m_sFuncNo, "ES_MbFunc", "FuncNo", IIf(m_bExistsDb, "FuncId", ""), m_iFuncId) Then Return 1

        ' 函数名称不能重复
        If Not Me.CheckAKIsUnique(m_sFuncName, "ES_MbFunc", "FuncName", IIf(m_bExistsDb, "FuncId", ""), m_iFuncId) Then Return 2

        '       检查同一操作类型时的关联不能重复
        If Not Me.CheckOpAndLinkIsUnique() Then Return 3

        Return 0

    End Function

    ''' <summary>
    ''' Rejects a non-positive id, loads the row, removes it, and then prunes three dependent tables
    ''' in sequence before committing. The pruning is table-wide, not limited to this id.
    ''' </summary>
    Public Function Delete(ByVal id As Integer) As Boolean
        Try
            m_err.Reset()

            ' 检查参数正确性
            If id <= 0 Then
                ' This runs before any database access. For id=0 the message ends with "id=0"
                ' unless the resource supplies other text.
                m_err.SetError(-1,
                    ResourceExternal.loadResString("R59801",
                            "参数 id 内容有误，id=" & CStr(id)), "")
                Return False
            End If

            ' 先读取
            If Not GetOne(id, CESENUM_MBFUNC_FILTER.kFilterId) Then Return False

            Dim params As cESParams
            params = New cESParams()

            ' 删除funcId之ES_MbFunc记录
            params.SetInt(0, "FuncId", id)
            m_oDba.DeleteTable("ES_MbFunc", params)
            If Not m_err.CheckExecIsOk(m_oDba, "") Then Return False

            ' 删除函数f关联的所有ES_MbTmp记录
            Dim strSql As String = ""
            ' Keeps only ES_MbTmp rows whose RtId is still the LinkId of some LinkType=0 function.
            ' Orphans left by earlier deletes are removed here too.
            strSql = "delete from ES_MbTmp where RtId not in " + _
                                "(select LinkId from ES_MbFunc where LinkType=0) "
            m_oDba.ExecSql(strSql)

            ' 删除函数中所有已经没有实际内容的rt
            strSql = "delete from ES_MbRTTS where RtId not in " + _
                                "(select RtId from ES_MbTmp) "
            ' Must run after the ES_MbTmp delete, so that RtIds freed by that step are seen as
            ' unused.
            m_oDba.ExecSql(strSql)

            ' 删除函数中所有已经没有实际内容的rtt
            strSql = "delete from ES_MbRTFS where RttId not in " + _
                                "(select RttId from ES_MbRTTS) "
            ' Depends in the same way on the ES_MbRTTS step above. Running these three deletes in
            ' a different order would leave orphans until the next delete.
            m_oDba.ExecSql(strSql)


            If Not m_oDba.CommitTrans Then
                m_err.CheckExecIsOk(m_oDba, "")
                Return False
            Else

                Return True
            End If

        Catch ex As COMException
            m_err.SetError(ex)
        Catch ex As System.Exception
            m_err.SetError(20902, ex.Message, "")
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Returns "FN001" when the table is empty, when every FuncNo is empty, or when the largest
    ''' number ends in a non-digit. Otherwise it increments the trailing digits of the largest
    ''' number and keeps their width.
    ''' </summary>
    Public Function RecommandNo() As String
        RecommandNo = "FN001"

        Try
            m_err.Reset()

            Dim params As cESParams = New cESParams

            Dim rs As IESRecordset = Nothing
            Dim strSQL As String
            ' FuncNo is text, so the largest is taken by length first and then by text.
            strSQL = "select FuncNo from ES_MbFunc"
            rs = m_oDba.ExecQuery(strSQL, params)

            If rs.eof Then Return RecommandNo

            Dim maxValue As String = ""
            Do Until rs.eof
                ' Concatenating with "" turns a Nothing field into an empty string, so the Length
                ' comparison below cannot fail on it.
                Dim curValue As String = rs.fieldsText(0) & ""
                ' Length wins first, then ordinal order. For example, "FN10" beats "FN9" because
                ' it is longer, while "FN09" against "FN10" is settled by character codes.
                If curValue.Length > maxValue.Length OrElse _
                   (curValue.Length = maxValue.Length AndAlso String.CompareOrdinal(curValue, maxValue) > 0) Then
                    maxValue = curValue
                End If
                rs.MoveNext()
            Loop
            If String.IsNullOrEmpty(maxValue) Then

                Return RecommandNo
            End If

            Dim lastNumIndex As Integer
            Dim maxValueLen As Integer = maxValue.Length

            ' 此 for 循环让 lastNumIndex 指向最后一个数字位置
            For lastNumIndex = maxValueLen - 1 To 0 Step -1
                If Not IsNumeric(maxValue(lastNumIndex)) Then
                    Exit For
                End If
            Next

            ' When the last character is not a digit, lastNumIndex equals maxValueLen-1 and there
            ' is no number to increment.
            If lastNumIndex >= maxValueLen - 1 Then
                '   最后一位非数字或全为非数字转

                Return RecommandNo
            End If


            ' For example, "FN099" gives lastNumIndex=1, numStr="099", then 100 with targetLen 3,
            ' so the result is "FN100". "FN009" gives 10, padded to "010". A digit run beyond
            ' Integer range makes CInt throw; the catch then records the error and the function
            ' returns the "FN001" already assigned.
            Dim numStr As String = maxValue.Substring(lastNumIndex + 1)
            Dim targetLen As Integer = Math.Max(numStr.Length, CStr(CInt(numStr) + 1).Length)

            numStr = CStr(CInt(numStr) + 1)
            numStr = numStr.PadLeft(targetLen, "0")

            RecommandNo = ""
            ' For an all-digit value such as "999", the prefix is empty and the result is "1000".
            If lastNumIndex >= 0 Then
                RecommandNo = maxValue.Substring(0, lastNumIndex + 1)
            End If
            RecommandNo = RecommandNo & numStr

            Return RecommandNo

        Catch ex As COMException
            m_err.SetError(ex)
        Catch ex As System.Exception
            m_err.SetError(20903, ex.Message, "")
        End Try

    End Function
#End Region

#Region " Private methods "
    ''' <summary>
    ''' Converts the filters into positional parameters, selects from ES_v_MbFunc, and loads only
    ''' the first row returned. When nothing matches, it sets error 20904 with a message built from
    ''' the filter value. When the last filter holds several values, the message uses the last one.
    ''' </summary>
    Private Function GetOne() As Boolean
        Try
            m_err.Reset()


            Dim params As cESParams
            params = New cESParams()

            Dim strWhere As String = ResourceExternal.loadResString("R59802")
            ' Starts at -1 so that the first parameter gets index 0. Each matched filter adds one
            ' index.
            Dim recIndex As Integer = -1
            If m_oFilters.count > 0 Then
                Dim idx As Integer
                For idx = 0 To m_oFilters.count - 1
                    With m_oFilters(idx)
                        strWhere = m_err.GetErrMsg(ResourceExternal.loadResString("R59803"), .v)

                        Select Case .filterType
                            Case CESENUM_MBFUNC_FILTER.kFilterId
                                recIndex = recIndex + 1
                                params.SetInt(recIndex, "FuncId", CInt(.v))
                            Case CESENUM_MBFUNC_FILTER.kFilterName
                                recIndex = recIndex + 1
                                params.SetText(recIndex, "FuncName", CStr(.v))
                        End Select
                    End With
                Next

            End If

            Dim rs As IESRecordset
            rs = m_oDba.SelectTable("ES_v_MbFunc", "*", params)

            If Not Me.m_err.CheckExecIsOk(m_oDba, Me.ToString) Then
                Return False
            End If

            If rs.eof Then
                m_err.SetError(20904, strWhere, "")
                Return False
            End If

            Me.SetPropFromRs(rs)

            Return True

        Catch ex As COMException
            m_err.SetError(ex)
        Catch ex As System.Exception
            m_err.SetError(20901, ex.Message, "")
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Friend so that EsMbFuncs can fill new objects. It reads only the recordset's current row.
    ''' Because it goes through Init, any row with a nonzero FuncId marks the object as existing.
    ''' </summary>
    Friend Sub SetPropFromRs(ByVal rs As IESRecordset)
        Me.Init(rs.fieldsInt("FuncId"), _
                rs.fieldsText("FuncNo"), _
                rs.fieldsText("FuncName"), _
                rs.fieldsInt("LinkType"), _
                rs.fieldsText("LinkId"), _
                rs.fieldsInt("OpType"), _
                rs.fieldsInt("Version"), _
                rs.fieldsText("LinkName"))
    End Sub

    ''' <summary>
    ''' A preset nonzero FuncId is kept as is. Only 0 triggers allocation of a new id through
    ''' DBPub.GetSysId.
    ''' </summary>
    Private Function Add(ByVal dba As IDBAccessor) As Boolean

        If Me.m_iFuncId = 0 Then
            Me.m_iFuncId = Me.DBPub.GetSysId(m_oDba, CESENUM_SYSID.kSysIdMbFuncId, 1)
            If Not Me.m_err.CheckExecIsOk(Me.DBPub, "") Then Return False
        End If

        ' New rows always start at Version 1, whatever value was in memory before.
        Me.m_iVersion = 1

        Dim iRec As Integer = -1
        Dim params As cESParams
        params = New cESParams()
        With params
            iRec = iRec + 1
            .SetInt(iRec, "FuncId", Me.m_iFuncId)
            iRec = iRec + 1
            .SetText(iRec, "FuncNo", Me.m_sFuncNo)
            iRec = iRec + 1
            .SetText(iRec, "FuncName", Me.m_sFuncName)
            iRec = iRec + 1
            .SetInt(iRec, "LinkType", Me.m_iLinkType)
            iRec = iRec + 1
            .SetText(iRec, "LinkId", Me.m_sLinkId)
            iRec = iRec + 1
            .SetInt(iRec, "OpType", CInt(Me.m_iOpType))
            iRec = iRec + 1
            .SetInt(iRec, "Version", Me.m_iVersion)

        End With

        If Not dba.InsertTable("ES_MbFunc", params) Then
            m_err.CheckExecIsOk(dba, Me.ToString)

            Return False
        End If


        ' OK
        Return True
    End Function

    ''' <summary>
    ''' Increments Version before writing. For example, 3 becomes 4, and if the later commit fails,
    ''' a retry writes 5. Only FuncNo, FuncName and Version are written; the row is located by
    ''' FuncId.
    ''' </summary>
    Friend Function Update(ByVal dba As IDBAccessor) As Boolean
        Me.m_iVersion = Me.m_iVersion + 1
        Dim iRec As Integer = -1
        Dim params As cESParams = New cESParams()
        With params

            iRec = iRec + 1
            .SetText(iRec, "FuncNo", m_sFuncNo)
            iRec = iRec + 1
            .SetText(iRec, "FuncName", m_sFuncName)
            iRec = iRec + 1
            .SetInt(iRec, "Version", m_iVersion)

        End With

        Dim valParams As cESParams = New cESParams()
        valParams.SetInt(0, "FuncId", m_iFuncId)

        dba.UpdateTable("ES_MbFunc", params, valParams)

        If Not m_err.CheckExecIsOk(dba, "") Then Return False

        Return True
    End Function

    ''' <summary>
    ''' Looks for other ES_MbFunc rows with the same LinkId and OpType. Returns False with error
    ''' 20905, naming linkName, when one is found, and also returns False when the query fails.
    ''' </summary>
    Private Function CheckOpAndLinkIsUnique() As Boolean
        Try
            Dim params As cESParams
            params = New cESParams

            Dim iRec As Integer = -1

            Dim linkId As String = m_sLinkId
            Dim linkName As String = m_sLinkName

            Dim rs As IESRecordset = Nothing

            Dim strSql As String = "select 1 from ES_MbFunc " + _
                        "where LinkId=? and OpType=?"

            iRec = iRec + 1
            params.SetText(iRec, "LinkId", linkId)
            iRec = iRec + 1
            params.SetInt(iRec, "OpType", CInt(m_iOpType))

            If Not Me.m_bExistsDb Then
                rs = m_oDba.ExecQuery(strSql, params)
            Else
                ' Parameters are positional, so their indices 0, 1 and 2 must follow the
                ' placeholder order LinkId, OpType, FuncId. This condition leaves the object's own
                ' stored row out of the count.
                strSql = strSql + " and FuncId<>? "
                iRec = iRec + 1
                params.SetInt(iRec, "FuncId", m_iFuncId)
                rs = m_oDba.ExecQuery(strSql, params)
            End If

            If Not m_err.CheckExecIsOk(m_oDba, "") Then Return False

            ' Any row at all means another function already uses this link for the same operation
            ' type.
            If rs.rowCount > 0 Then
                m_err.SetError(20905,
                        m_err.GetErrMsg(ResourceExternal.loadResString("R59804"), linkName),
                        Me.ToString)
                Return False
            End If

            Return True

        Catch ex As COMException
            m_err.SetError(ex)
        Catch ex As System.Exception
            m_err.SetError(20906, ex.Message, "")
        End Try

        Return False
    End Function
#End Region

End Class

''' <summary>
''' List of EsMbFunc objects, each built from one view row by GetAllFromRs_.
''' </summary>
Public Class EsMbFuncs
    Inherits Bos(Of EsMbFunc)

#Region " New "
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal connState As CESType_ConnState, Optional ByVal otherDb As String = "")
        MyBase.New(connState, otherDb)

    End Sub

#End Region

#Region " Methods "
    ''' <summary>
    ''' Clears the list, then loads every view row ordered by FuncName. An empty table returns True
    ''' with an empty list.
    ''' </summary>
    Public Function GetAll() As Boolean
        Try
            m_err.Reset()
            Me.Clear()

            Dim params As cESParams
            params = New cESParams
            Dim rs As IESRecordset
            rs = m_oDba.SelectTable("ES_v_MbFunc", "*", params, "FuncName")

            If Not m_err.CheckExecIsOk(m_oDba, Me.ToString) Then
                Return False
            End If

            If rs.eof Then
                Return True
            End If

            Me.GetAllFromRs_(rs)

            Return True

        Catch ex As COMException
            m_err.SetError(ex)
        Catch ex As System.Exception
            m_err.SetError(20907, ex.Message, "")
        End Try

        Return False
    End Function

    ''' <summary>
    ''' 获取某用户所属的全部功能，或者已分配的所有待办事宜
    ''' </summary>
    Public Function GetAllOfUser(ByVal userId As Integer, ByVal forTodoWi As Boolean) As Boolean
        Try
            m_err.Reset()
            Me.Clear()

            Dim params As cESParams = New cESParams
            ' The parameter name userId becomes the filter column on ES_v_MbFuncUser.
            params.SetInt(0, "userId", userId)

            Dim rs As IESRecordset
            ' Only forTodoWi=False reads data. True sets error -1 and returns False without
            ' querying.
            If Not forTodoWi Then
                rs = m_oDba.SelectTable("ES_v_MbFuncUser", "*", params, "FuncName")
            Else

                m_err.SetError(-1, ResourceExternal.loadResString("R59805", "此功能已不支持"), "")
                Return False
            End If

            If Not m_err.CheckExecIsOk(m_oDba, Me.ToString) Then
                Return False
            End If

            If rs.eof Then
                Return True
            End If

            Me.GetAllFromRs_(rs)

            Return True

        Catch ex As COMException
            m_err.SetError(ex)
        Catch ex As System.Exception
            m_err.SetError(20908, ex.Message, "")
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Each row gets its own EsMbFunc that shares this collection's connection state. The loop
    ''' stops at eof, so an empty recordset adds nothing.
    ''' </summary>
    Private Sub GetAllFromRs_(ByVal rs As IESRecordset)

        Dim oFunc As EsMbFunc = Nothing
        Do Until rs.eof
            oFunc = New EsMbFunc(Me.m_oConnState)
            oFunc.SetPropFromRs(rs)

            Me.Add(oFunc)

            rs.MoveNext()
        Loop

    End Sub
#End Region

End Class

''' <summary>
''' Plain data holder for one table entry. Its identity for IBoHasKey is rttId, not rtId.
''' </summary>
Public Class EsMbTable
    Implements IBoHasKey

    Public rtId As String

    Public rttId As Integer
    Public title As String
    Public showStyle As Integer

    Public indexSpec As String
    Public indexDesc As String
    Public sortNo As Integer
    Public fields As EsMbFields

    Public style As Integer
    ' 一张表的权限（读写）
    Public r As Integer
    Public w As Integer

    Public Sub New()
    End Sub

#Region " IBo 相关 "
    ''' <summary>
    ''' Returns rttId boxed as Object, so two entries with the same rttId have equal keys.
    ''' </summary>
    Public ReadOnly Property key As Object Implements IBoHasKey.key
        Get
            Return Me.rttId
        End Get
    End Property
#End Region
End Class
