' Holds the header row of one menu template (id, title, index spec, description) from ES_MbTmp,
' together with its EsMbTables collection. GetOne reads the header row, then loads the tables
' through EsMbTables.GetAll. Save rewrites only the header row and commits; it does not write the
' tables collection. Failures are reported through the inherited m_err and a False return.
Imports System.Runtime.InteropServices
Imports CoDBCommonLib
Imports ESCommon


''' <summary>
''' 菜单模板对象
''' </summary>
''' <remarks></remarks>
Public Class EsMbTmp
    Inherits Bo

    ''' <summary>表单集合</summary>
    Private m_oTables As EsMbTables = New EsMbTables
    ''' <summary>菜单模板编号</summary>
    Private m_sRtId As [String] = ""
    ''' <summary>菜单模板名称</summary>
    Private m_sTitle As [String] = ""
    ''' <summary>菜单模板访问方式索引描述</summary>
    Private m_sIndexSpec As [String] = ""
    ''' <summary>菜单模板描述</summary>
    Private m_sIndexDesc As [String] = ""

#Region "构造函数和析构函数"
    ''' <summary>
    ''' 构造函数
    ''' </summary>
    ''' <param name="connState">连接状态*</param>
    ''' <param name="otherDb">其他数据库类型[当connState为CES_CONNSTATE_OTHERDB时有效]</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal connState As CESType_ConnState, Optional ByVal otherDb As String = "")
        ' The field initializer's collection is replaced here, so the tables share this object's
        ' connection state.
        MyBase.New(connState, otherDb)
        m_oTables = New EsMbTables(m_oConnState)
    End Sub

    ''' <summary>
    ''' 构造函数
    ''' </summary>
    ''' <param name="rtId">菜单模板编号</param>
    ''' <param name="title">菜单模板名称</param>
    ''' <param name="indexSpec">菜单模板访问方式索引描述</param>
    ''' <param name="indexDesc">菜单模板描述</param>
    ''' <remarks></remarks>
    Public Sub New(Optional ByVal rtId As String = "",
                             Optional ByVal title As String = "",
                             Optional ByVal indexSpec As String = "",
                             Optional ByVal indexDesc As String = "")
        ' Calling New with no arguments takes this overload, because every parameter is optional;
        ' Init then builds the tables collection from whatever m_oConnState the base class set up.
        Init(rtId, title, indexSpec, indexDesc)
    End Sub
#End Region

#Region "初始化"
    Public Overloads Sub Init(Optional ByVal rtId As String = "",
                             Optional ByVal title As String = "",
                             Optional ByVal indexSpec As String = "",
                             Optional ByVal indexDesc As String = "")
        m_sRtId = rtId
        m_sTitle = title
        m_sIndexSpec = indexSpec
        m_sIndexDesc = indexDesc
        ' Each call to Init discards the current tables collection, including calls made through
        ' SetPropFromRs, so any loaded tables are lost unless GetAll runs again.
        m_oTables = New EsMbTables(m_oConnState)
    End Sub
#End Region

#Region "属性"
    ''' <summary>获取或设置 菜单模板编号</summary>
    Public Property rtId() As [String]
        Get
            Return m_sRtId
        End Get
        Set(ByVal value As [String])
            m_sRtId = Value
        End Set
    End Property
    ''' <summary>获取或设置 菜单模板名称</summary>
    Public Property title() As [String]
        Get
            Return m_sTitle
        End Get
        Set(ByVal value As [String])
            m_sTitle = Value
        End Set
    End Property
    ''' <summary>获取或设置 菜单模板访问方式索引描述</summary>
    Public Property indexSpec() As [String]
        Get
            Return m_sIndexSpec
        End Get
        Set(ByVal value As [String])
            m_sIndexSpec = Value
        End Set
    End Property
    ''' <summary>获取或设置 菜单模板描述</summary>
    Public Property indexDesc() As [String]
        Get
            Return m_sIndexDesc
        End Get
        Set(ByVal value As [String])
            m_sIndexDesc = Value
        End Set
    End Property
    ''' <summary>获取 RT集合</summary>
    Public ReadOnly Property tables() As EsMbTables
        Get
            Return m_oTables
        End Get
    End Property


#End Region

#Region "获取一个EsMbTmp"
    ''' <summary>
    ''' 获取指定编号的功能的所有属性*
    ''' </summary>
    ''' <param name="rtId">菜单模板编号*</param>
    ''' <param name="rwFlag">r为读 w为写</param>
    ''' <returns>获取是否成功</returns>
    ''' <remarks></remarks>
    Public Function GetOne(ByVal rtId As String,
                           Optional ByVal rwFlag As String = "") As Boolean
        Try
            Dim params As cESParams
            Dim rs As IESRecordset
            Dim sNotExists As String

            '重置错误信息
            m_err.Reset()

            '查找菜单模板
            params = New cESParams
            ' The not-found message is fetched from resources before the query runs, using the
            ' resource key exactly as written.
            sNotExists = ResourceExternal.loadResString("R59806")
            params.SetText(0, CESConst_mb_fldDefine.FLD_MB_RTID, rtId)
            ' Only the first row of the result is used; rtId works as the lookup key.
            rs = m_oDba.SelectTable(CESConst_mb_fldDefine.ES_MBTMP, "*", params)

            '检查错误
            If Not m_err.CheckExecIsOk(m_oDba, ToString) Then Return False
            '如果返回结果为空，则报错并返回
            If rs.eof Then
                ' An empty result is treated as a missing template and gets its own code, which
                ' kept apart from query errors.
                m_err.SetError(CESConst_Error.kCesErrEsMbTmpNotExists, sNotExists)
                Return False
            End If

            '设置对象属性
            SetPropFromRs(rs)

            '获取所有表单
            m_oTables = New EsMbTables(m_oConnState)
            ' rwFlag is passed through unchanged, so values other than R or W make GetAll fail and
            ' GetOne return False after the header has already been set.
            If Not m_oTables.GetAll(rtId, rwFlag) Then
                ' The tables collection keeps its own m_err, so its error is copied here for the
                ' caller to read.
                m_err.CheckExecIsOk(m_oTables)
                Return False
            End If

            '返回成功
            Return True

        Catch ex As COMException
            '发生意外
            m_err.SetError(ex)
        Catch ex As Exception
            '发生意外
            m_err.SetError(CESConst_Error.kCesErrEsMbTmpFnGetOne, ex.Message)
        End Try

        '发生意外
        Return False
    End Function
#End Region

#Region "从记录集中设置EsMbTmp属性*"
    ''' <summary>
    ''' 从记录集中设置EsMbTmp属性*
    ''' </summary>
    ''' <param name="rs">记录集</param>
    ''' <remarks></remarks>
    Friend Sub SetPropFromRs(ByVal rs As IESRecordset)
        ' The header is set up with Init, which also swaps in a new, empty tables collection.
        Init(rs.fieldsText(CESConst_mb_fldDefine.FLD_MB_RTID), rs.fieldsText(CESConst_mb_fldDefine.FLD_MB_TITLE), rs.fieldsText(CESConst_mb_fldDefine.FLD_MB_INDEXSPEC), rs.fieldsText(CESConst_mb_fldDefine.FLD_MB_INDEXDESC))
    End Sub
#End Region

#Region "保存EsMbTmp"
    ''' <summary>
    ''' 保存菜单模板*
    ''' </summary>
    ''' <returns>保存是否成功</returns>
    ''' <remarks></remarks>
    Public Function Save() As Boolean
        Dim lNum As Integer
        Dim params As cESParams
        Dim whereParams As cESParams

        Try
            '重置错误信息
            m_err.Reset()

            '删除指定菜单模板
            whereParams = New cESParams
            whereParams.SetText(0, CESConst_mb_fldDefine.FLD_MB_RTID, Me.rtId)
            ' The header is saved by deleting and then inserting, so saving a new id and saving an
            ' existing one follow the same path.
            If Not m_oDba.DeleteTable(CESConst_mb_fldDefine.ES_MBTMP, whereParams) Then
                '如果存在错误，则报错并返回
                m_err.CheckExecIsOk(m_oDba)
                Return False
            End If

            '存储对象属性
            lNum = -1
            params = New cESParams
            With params
                lNum = lNum + 1
                .SetText(lNum, CESConst_mb_fldDefine.FLD_MB_RTID, m_sRtId)
                lNum = lNum + 1
                .SetText(lNum, CESConst_mb_fldDefine.FLD_MB_TITLE, m_sTitle)
                lNum = lNum + 1
                .SetText(lNum, CESConst_mb_fldDefine.FLD_MB_INDEXSPEC, m_sIndexSpec)
                lNum = lNum + 1
                .SetText(lNum, CESConst_mb_fldDefine.FLD_MB_INDEXDESC, m_sIndexDesc)
            End With
            ' The return value of InsertTable is not tested; failure is picked up on the next line
            ' through m_oDba's errNumber instead.
            m_oDba.InsertTable(CESConst_mb_fldDefine.ES_MBTMP, params)
            '如果存在错误，则报错并返回
            If Not m_err.CheckExecIsOk(m_oDba, Me.ToString) Then Return False

            '提交事务
            If Not (m_oDba.CommitTrans) Then
                '如果失败，则报错并返回
                m_err.CheckExecIsOk(m_oDba, Me.ToString)
                ' Only the ES_MbTmp row is committed here; the tables are saved separately through
                ' tables.Save with the same template id.
                Return False
            End If

            '返回成功
            Return True

        Catch ex As COMException
            '发生意外
            m_err.SetError(ex)
        Catch ex As Exception
            '发生意外
            m_err.SetError(CESConst_Error.kCesErrEsMbTmpFnSave, ex.Message)
        End Try

        '发生意外
        Return False
    End Function
#End Region

End Class
