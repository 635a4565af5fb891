Imports System.Runtime.InteropServices
Imports ESCommon


''' <summary>
''' 错误信息管理对象
''' </summary>
''' <remarks></remarks>
Public Class CesError
    Implements ICesError

    ''' <summary>错误描述</summary>
    Protected m_sErrDesc As [String]
    ''' <summary>错误编号</summary>
    Protected m_lErrNumber As Integer
    ''' <summary>出错源</summary>
    Protected m_sSource As [String]

#Region "构造函数"
    ''' <summary>
    ''' 构造函数
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        m_sErrDesc = ""
        m_lErrNumber = 0
        m_sSource = ""
    End Sub
#End Region

#Region "错误编号和描述的属性"
    ''' <summary>获取 错误编号</summary>
    Public ReadOnly Property errNumber() As Integer Implements ICesError.errNumber
        Get
            Return Me.m_lErrNumber
        End Get
    End Property
    ''' <summary>获取 错误描述</summary>
    Public ReadOnly Property errDescription() As [String] Implements ICesError.errDescription
        Get
            Return Me.m_sErrDesc
        End Get
    End Property
    ''' <summary>获取 出错源</summary>
    Public ReadOnly Property source() As [String] Implements ICesError.source
        Get
            Return Me.m_sSource
        End Get
    End Property
#End Region

#Region "初始化错误对象"
    ''' <summary> 初始化错误对象 </summary>
    Public Sub Reset()
        m_sErrDesc = ""
        m_lErrNumber = 0
        m_sSource = ""
    End Sub
#End Region

#Region "检查执行是否成功，不成功则设置错误对象，并返回假"
    ''' <summary>
    ''' 检查执行是否成功，不成功则设置错误对象，并返回假
    ''' </summary>
    ''' <param name="errNum">错误号*</param>
    ''' <param name="errDesc">错误描述</param>
    ''' <param name="source">出错源</param>
    Public Function CheckExecIsOk(ByVal errNum As Integer, ByVal errDesc As String, Optional ByVal source As String = "") As Boolean
        '检查执行是否正确，不正确则设置错误对象并返回假，正确则返回真
        If errNum <> 0 Then
            ' A zero number counts as success even when a description is given, and nothing is
            ' recorded.
            SetError(errNum, errDesc, source)
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' 检查执行是否成功，不成功则设置错误对象，并返回假
    ''' </summary>
    ''' <param name="CESComObj">出错对象*</param>
    ''' <param name="source">出错源</param>
    ''' <remarks></remarks>
    Public Function CheckExecIsOk(ByVal CESComObj As Object, Optional ByVal source As String = "") As Boolean
        '检查执行是否正确，不正确则设置错误对象并返回假，正确则返回真
        If CESComObj.errNumber <> 0 Then
            ' This call is late bound: the object only needs errNumber and errDescription members
            ' at run time. An object without them throws instead of returning False.
            SetError(CESComObj.errNumber, CESComObj.errDescription, source)
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' 检查执行是否成功，不成功则设置错误对象，并返回假
    ''' </summary>
    ''' <param name="CESErr">cesError对象*</param>
    ''' <remarks></remarks>
    Public Function CheckExecIsOk(ByVal CESErr As ICesError) As Boolean
        '检查执行是否正确，不正确则设置错误对象并返回假，正确则返回真
        If CESErr.errNumber <> 0 Then
            ' Unlike the Object overload, this one copies the other object's source as well.
            SetError(CESErr)
            Return False
        End If

        Return True
    End Function
#End Region

#Region "设置错误对象"
    ''' <summary>
    ''' 设置错误对象
    ''' </summary>
    ''' <param name="e">异常*</param>
    Public Sub SetError(ByVal e As COMException)
        ' ErrorCode is the HRESULT, which is negative as an Integer for failures.
        m_lErrNumber = e.ErrorCode
        m_sErrDesc = e.Message
        m_sSource = e.Source
    End Sub

    ''' <summary>
    ''' 设置错误对象
    ''' </summary>
    ''' <param name="CESErr">CesError</param>
    ''' <remarks></remarks>
    Public Sub SetError(ByVal CESErr As ICesError)
        SetError(CESErr.errNumber, CESErr.errDescription, CESErr.source)
    End Sub

    ''' <summary>
    ''' 设置错误对象
    ''' </summary>
    ''' <param name="errMsg">错误描述*</param>
    Public Sub SetError(ByVal errMsg As [String])
        ' A plain message always gets number -1, so HasError reports it.
        SetError(-1, errMsg, "")
    End Sub

    ''' <summary>
    ''' 设置错误对象
    ''' </summary>
    ''' <param name="CESComObj">出错对象*</param>
    ''' <param name="source">出错源</param>
    ''' <remarks></remarks>
    Public Sub SetError(ByVal CESComObj As Object, Optional ByVal source As String = "")
        SetError(CESComObj.errNumber, CESComObj.errDescription, source)
    End Sub

    ''' <summary>
    ''' 设置错误对象
    ''' </summary>
    ''' <param name="errNum">错误号*</param>
    ''' <param name="errDesc">错误描述</param>
    ''' <param name="source">出错源</param>
    Public Sub SetError(ByVal errNum As Integer, ByVal errDesc As [String], Optional ByVal source As [String] = "")
        m_lErrNumber = errNum
        m_sErrDesc = errDesc
        ' The source always belongs to this error; an empty source leaves it empty.
        m_sSource = If(source, "")
    End Sub
#End Region

#Region "Tostring"
    ''' <summary>
    ''' 转换为字符串形式，顺序为错误描述、错误编号
    ''' </summary>
    ''' <returns>返回cesError的tostring</returns>
    Public Overrides Function ToString() As [String] Implements ICesError.ToString
        ' For example, description "not found" with number 21100 gives "not found(21100)".
        Return Me.m_sErrDesc & "(" & Me.m_lErrNumber.ToString() & ")"
    End Function
#End Region

#Region "是否有错误"
    ''' <summary>
    ''' 查看是否有错误
    ''' </summary>
    ''' <returns>true表示无错误，false表示有错误</returns>
    Public Function IsOk() As Boolean Implements ICesError.IsOk
        ' Only the number decides. A description with number 0 still counts as no error.
        Return Me.m_lErrNumber = 0
    End Function

    ''' <summary>
    ''' 查看是否有错误
    ''' </summary>
    ''' <returns>true表示有错误，false表示无错误</returns>
    Public Function HasError() As Boolean Implements ICesError.HasError
        Return Me.m_lErrNumber <> 0
    End Function
#End Region

#Region "获取错误的full描述信息"
    ''' <summary>
    ''' 获取错误的full描述信息
    ''' </summary>
    ''' <param name="errMsg">错误描述*</param>
    ''' <param name="params">参数，数组</param>
    ''' <returns>带格式的错误描述信息</returns>
    Public Function GetErrMsg(ByVal errMsg As String, ByVal ParamArray params() As Object) As [String]
        Dim sErrMsgFull As [String]
        Dim i, ilen, iposi As Integer

        sErrMsgFull = errMsg
        If (IsArray(params)) Then
            ' With no values UBound is -1, and the text comes back unchanged.
            ilen = UBound(params)
            For i = 0 To ilen
                ' Each pass replaces the first remaining "@" counting from the start, so a value
                ' that itself contains "@" is hit by the next replacement. Extra values are
                ' ignored and extra "@" marks stay. For example, "Sheet @ of @" with 3 and "T1"
                ' gives "Sheet 3 of T1".
                iposi = InStr(1, sErrMsgFull, "@")
                If iposi <= 0 Then
                    Exit For
                End If
                sErrMsgFull = Mid(sErrMsgFull, 1, iposi - 1) & params(i) & Mid(sErrMsgFull, iposi + 1)
            Next i
        End If
        GetErrMsg = sErrMsgFull
    End Function
#End Region

End Class
