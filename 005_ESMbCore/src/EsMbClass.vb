' Provides database helpers built on an IDBAccessor. EsMbCore reads per-user to-do counts and
' builds bracketed column references. DBPub allocates system IDs, reads the server clock, loads a
' user's profile into a CesSysVar and maps system-field enums to column names. EsMbField and
' EsMbFields hold one template's field definitions indexed by rtfId through Bos. Most database
' methods reset their error holder first and record failures in it, passing COM errors through and
' giving other errors a fixed code. They return Nothing, 0, an empty string or False instead of
' throwing, so callers must check the result or the error properties after each call.
Imports ESCore11
Imports ESCommon
Imports CoDBCommonLib

#Region "类：EsMbCore,ESLib_EsMb核心库接口"
'ESLib_EsMb核心库接口,具有访问接口库所用的数据库访问功能
Public Class EsMbCore
    Inherits Bo
    Public Sub New(ByVal connState As CESType_ConnState, Optional ByVal otherDb As String = "")
        MyBase.New(connState, otherDb)
    End Sub
    '包括私有待办的待办消息(电子表单)汇总数
    Public Function GetMenuMbTmpsWiTodo(ByVal userId As Integer) As IESRecordset
        Try
            m_err.Reset()
            Dim Params As New cESParams
            Params.SetInt(0, "userId", userId, False, "")
            ' Join builds the column list "RtId,Title,num"; rows of view ES_v_MbMenuTmpsWiTodo are
            ' filtered by the single userId parameter.
            GetMenuMbTmpsWiTodo = _
                m_oDba.SelectTable("ES_v_MbMenuTmpsWiTodo", _
                    Join(New String() {"RtId", "Title", "num"}, ","), Params, "Title", "", "")
            ' A failed execution is recorded in m_err, and the caller gets Nothing rather than a
            ' possibly partial recordset.
            If Not m_err.CheckExecIsOk(m_oDba, Me.ToString) Then Return Nothing
        Catch ex1 As System.Runtime.InteropServices.COMException
            ' COM errors keep their own number; any other exception is recorded as 20700.
            m_err.SetError(ex1)
            Return Nothing
        Catch ex As Exception
            m_err.SetError(20700, ex.Message, "")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Splits an id of the form table.field on dots: "T1.F12" yields table T1 and field F12, and
    ''' anything after a second dot is ignored. An id without a dot leaves fns(1) out of range, so
    ''' IndexOutOfRangeException reaches the caller.
    ''' </summary>
    Private Sub FindFldByFullId(ByVal tabs As ESxlTables, _
                    ByVal fldFullId As String, _
                    ByRef t As ESxlTable, ByRef f As ESxlField)
        ' Both outputs are cleared first, so a miss reports Nothing rather than values from an
        ' earlier call.
        t = Nothing
        f = Nothing
        Dim fns As String() = fldFullId.Split(New Char() {"."c}) '分隔表名和字段名
        Dim tName As String = fns(0) '表名
        Dim fName As String = fns(1) '字段名
        t = tabs.Item(tName)
        ' When no table is found, f stays Nothing and no field lookup is attempted.
        If t Is Nothing Then Return '表无实体
        f = t.Fields.Item(fName)
    End Sub

    ''' <summary>
    ''' Searches the tables in enumeration order for a field named "F" followed by the id; for rtfId
    ''' 12 the name is "F12", and the first table holding it wins.
    ''' </summary>
    Private Sub FindFldByRtfId(ByVal tabs As ESxlTables, _
                    ByVal rtfId As Integer, _
                    ByRef t As ESxlTable, ByRef f As ESxlField)
        t = Nothing
        f = Nothing
        For Each tt As ESxlTable In tabs
            f = tt.Fields.Item("F" & rtfId)
            ' If no table matches, the loop ends with f Nothing from the last lookup and t still
            ' Nothing.
            If f IsNot Nothing Then
                t = tt
                Exit For
            End If
        Next
    End Sub

    '得到字段名在SQL语句中
    '如：表名.[字段名] as 别名
    Private Function GetFldPartInSql(ByVal tName As String, ByVal fName As String, Optional ByVal fldAlias As String = "") As String
        ' Example: ("T1", "F12", "a") gives "[T1].[F12] as a", ("[T1]", "[F12]") gives
        ' "[T1].[F12]", and an empty table name gives just "[F12]"; a name already starting with
        ' "[" is left as is.
        GetFldPartInSql = ""
        If Not String.IsNullOrEmpty(tName) Then
            GetFldPartInSql = tName
            If Not GetFldPartInSql.StartsWith("[") Then GetFldPartInSql = "[" & GetFldPartInSql & "]"
            GetFldPartInSql = GetFldPartInSql & "."
        End If
        If Not fName.StartsWith("[") Then
            GetFldPartInSql = GetFldPartInSql & "[" & fName & "]"
        Else
            GetFldPartInSql = GetFldPartInSql & fName
        End If
        If Not String.IsNullOrEmpty(fldAlias) Then
            GetFldPartInSql = GetFldPartInSql & " as " & fldAlias
        End If
    End Function
End Class
#End Region

Public Class EsMbConst
    '功能操作类型
    Public Enum Enum_FuncOpType
        unknown = 0 '未知，不存在
        fill = 1 '填报
        dataQuery = 2 '数据查询
    End Enum

End Class

#Region "类：DBPub, 数据库实用功能函数"
''' <summary>
''' Database utility methods sharing one CesError; each database call resets it at the start, so
''' errNumber, errDescription and err describe only the most recent call on this object.
''' </summary>
Public Class DBPub
    Protected m_err As New CesError
    Public Shared Function Instance() As DBPub
        ' The Static local is created on the first call and kept, so every caller of Instance gets
        ' the same object and shares its error state.
        Static oInstance As New DBPub
        Instance = oInstance
    End Function
    Public ReadOnly Property errNumber() As Integer
        Get
            errNumber = m_err.errNumber
        End Get
    End Property
    Public ReadOnly Property errDescription() As String
        Get
            errDescription = m_err.errDescription
        End Get
    End Property
    Public ReadOnly Property source() As String
        Get
            source = m_err.source
        End Get
    End Property
    Public ReadOnly Property err() As ICesError
        Get
            err = m_err
        End Get
    End Property

    ''' <summary>
    ''' Runs procedure GetNewId with idName and n as its two positional parameters and returns
    ''' column 0 of the first row; a result of 0 means failure, with the reason in m_err.
    ''' </summary>
    Public Function GetSysId(ByVal dba As IDBAccessor, _
                    ByVal idName As CESENUM_SYSID, _
                    Optional ByVal n As Integer = 1) As Integer
        GetSysId = 0
        Try
            m_err.Reset()
            Dim sql As String = "GetNewId ?,?"
            Dim Params As New cESParams
            Params.SetInt(0, "idName", idName, False, "")
            Params.SetInt(1, "n", n, False, "")
            Dim rs As IESRecordset = dba.ExecQuery(sql, Params, "")
            ' errNumber is used as a Boolean here: any nonzero value means the query failed.
            If dba.errNumber Then
                m_err.SetError(dba, Me.ToString)
                Return GetSysId
            End If
            ' An empty result is error 10100, with idName formatted into the R1057 message.
            If rs.eof Then
                m_err.SetError(10100, _
                    m_err.GetErrMsg(ResourceExternal.loadResString("R1057"), idName), "")
                Return GetSysId
            End If
            GetSysId = rs.fields(0, 0)
        Catch ex1 As System.Runtime.InteropServices.COMException
            m_err.SetError(ex1)
        Catch ex As Exception
            m_err.SetError(10102, ex.Message, "")
        End Try
    End Function

    '得到系统ID的字符串，
    '前缀+日期(yyyyMMdd)+0补位的流水号
    Public Function GetSysId_s(ByVal dba As IDBAccessor, _
                    ByVal idName As CESENUM_SYSID) As String
        GetSysId_s = ""
        Try
            m_err.Reset()
            ' Only idName is bound; the procedure's second argument is the literal 1.
            Dim sql As String = "GetNewId_s ?,1"
            Dim Params As New cESParams
            Params.SetInt(0, "idName", idName, False, "")
            Dim rs As IESRecordset = dba.ExecQuery(sql, Params, "")
            If dba.errNumber Then
                m_err.SetError(dba, Me.ToString)
                Return GetSysId_s
            End If
            If rs.eof Then
                m_err.SetError(10100, _
                    m_err.GetErrMsg(ResourceExternal.loadResString("R1057"), idName), _
                    "")
                Return GetSysId_s
            End If
            ' Columns are read by position: 0 is the serial number, 1 the date, 2 the digit width
            ' and 3 the prefix.
            Dim n As Integer = rs.fieldsInt(0, 0)
            Dim dt As Date = rs.fieldsDate(1, Date.MinValue)
            Dim m As Integer = rs.fieldsInt(2, 0)
            Dim prefix As String = rs.fieldsText(3, "")
            If m = 0 Then
                m = 6 '流水号缺省使用6位数('000001')
            End If
            ' Example: serial 42 with width 0 (so 6) becomes "000042", and with width 4 "0042"; a
            ' serial longer than the width is not cut. The date is written as eight digits in
            ' yyyyMMdd order after the prefix.
            GetSysId_s = System.String.Concat(prefix, Format(dt, "yyyyMMdd"), Format(n, StrDup(m, "0")))
        Catch ex1 As System.Runtime.InteropServices.COMException
            m_err.SetError(ex1)
        Catch ex As Exception
            m_err.SetError(10102, ex.Message, "")
        End Try
    End Function

    '############################################################
    '   得到系统当前时间
    '############################################################
    Public Function GetSysTime(ByVal dba As IDBAccessor, ByRef serverDate As Date) As Boolean
        Try
            m_err.Reset()
            Dim Params As New cESParams
            GetSysTime = True
            ' The statement is "select " followed by the DBMS's current-time expression from
            ' SqlFuncDateTime, so the time comes from the database server, not this machine.
            Dim rs As IESRecordset = dba.ExecQuery("select " & SqlFuncDateTime(dba.DBMSType), Params, "")
            If Not m_err.CheckExecIsOk(dba, Me.ToString) Then
                Return False
            End If
            ' GetSysTime was set True before the query, so reaching this line returns True with
            ' serverDate filled.
            serverDate = rs.fieldsDate(0, Now)
        Catch ex1 As System.Runtime.InteropServices.COMException
            m_err.SetError(ex1)
            Return False
        Catch ex As Exception
            m_err.SetError(10107, ex.Message, "")
            Return False
        End Try
    End Function
    '############################################################
    '   得到ESLogin添加的缓冲表GetSysVar: 系统变量
    '   返回值: True/False
    '############################################################
    Public Function GetSysVar(ByVal sesId As String, _
                                ByVal dba As IDBAccessor, _
                              ByRef sysVar As CesSysVar, _
                    Optional ByVal userId As Integer = 0) As Boolean
        Dim rs As IESRecordset
        Try
            m_err.Reset()
            GetSysVar = True
            Dim Params As New cESParams
            Dim newUserid As Integer = 0
            '为自动登录用户取得userId
            If userId = 0 Then
                Params.SetText(0, "sesId", sesId, False, False, "")
                ' Looks up the ES_sesLog row for this sesId and takes its userId; no matching row
                ' gives error 10108 and False.
                rs = dba.SelectTable("ES_sesLog", "userId", Params, "", "ESSystem", "")
                If Not m_err.CheckExecIsOk(dba, "") Then
                    Return False
                End If
                If rs.eof Then
                    m_err.SetError(10108, ResourceExternal.loadResString("R1058"), Me.ToString)
                    Return False
                Else
                    newUserid = rs.fieldsInt(0, 0)
                End If
            Else
                newUserid = userId 'eslogin.dll中登录已设置userId(已校验过)
            End If
            ' When sysVar already holds this user, nothing is reloaded and the function returns
            ' the True set earlier.
            If sysVar.userId = newUserid Then
                Exit Function
            End If
            ' Params is reused, so it is cleared and the next value goes back to index 0.
            Params.Clear()
            Params.SetInt(0, "UserId", newUserid, False, "")
            rs = dba.SelectTable("ES_v_User", "userName,userLogin,deptNo,deptName,deptFullName,dispName", _
                                 Params, "", "", "")
            If Not m_err.CheckExecIsOk(dba, "") Then
                Return False
            End If
            If rs.eof Then
                m_err.SetError(10106, m_err.GetErrMsg(ResourceExternal.loadResString("R1059"), newUserid), Me.ToString)
                Return False
            End If

            ' sysVar is written only after the user row was found, so on any earlier failure it
            ' keeps its previous user.
            sysVar.userId = newUserid
            sysVar.userLogin = rs.fieldsText("userLogin", Nothing)
            sysVar.userName = rs.fieldsText("userName", Nothing)

            'DeptNo, deptName, deptFullName, dispName
            sysVar.DeptNo = rs.fieldsText("deptNo", Nothing)
            sysVar.deptName = rs.fieldsText("deptName", Nothing)
            sysVar.DeptDispName = ""
            sysVar.DeptFullName = rs.fieldsText("deptFullName", Nothing)
            sysVar.userDispName = rs.fieldsText("dispName", "")
            'OrgNo, orgName, orgFullName
            rs = Nothing
            Params.Clear()
            Params.SetText(0, "deptNo", sysVar.DeptNo, False, False, "")
            ' Organisation data is looked up by the department number just stored; when the view
            ' returns no rows, the Org fields keep whatever values sysVar already had.
            rs = dba.SelectTable("ES_v_DeptOrg_1", "orgNo,orgName,orgFullName", Params, "", "", "")
            If rs.rowCount > 0 Then
                sysVar.OrgNo = rs.fieldsText("orgNo", Nothing)
                sysVar.OrgName = rs.fieldsText("orgName", Nothing)
                sysVar.OrgDispName = ""
                sysVar.OrgFullName = rs.fieldsText("orgFullName", Nothing)
            End If


        Catch ex1 As System.Runtime.InteropServices.COMException
            m_err.SetError(ex1)
            Return False
        Catch ex As Exception
            m_err.SetError(10107, ex.Message, "")
            Return False
        End Try
    End Function
    Public Function SqlFuncDateTime(ByVal type As DBMSTypes) As String
        '得到系统当前时间sql语句，
        '此处的sql语句只作为演示 
        SqlFuncDateTime = "getdate()" 'ms sqlserver tsql
        ' The result is getdate() for every DBMS type except SQLite3, which gets datetime('now').
        Select Case type
            Case DBMSTypes.DBMS_TYPE_SQLITE3
                SqlFuncDateTime = "datetime('now')"
        End Select
    End Function

    ''' <summary>
    ''' Maps each of seven system-field enum values to a fixed column name, e.g. sysRcId to
    ''' ExcelServerRCID; any other value gives an empty string. Shared, so it needs no instance.
    ''' </summary>
    Public Shared Function GetSysFldName(ByVal fldName As CESEnum_SysFld) As String
        Dim rtn As String = ""
        If fldName = CESEnum_SysFld.sysRcId Then
            rtn = "ExcelServerRCID"
        ElseIf fldName = CESEnum_SysFld.sysWiId Then
            rtn = "ExcelServerWIID"
        ElseIf fldName = CESEnum_SysFld.sysRn Then
            rtn = "ExcelServerRN"
        ElseIf fldName = CESEnum_SysFld.sysCn Then
            rtn = "ExcelServerCN"
        ElseIf fldName = CESEnum_SysFld.sysRc1 Then
            rtn = "ExcelServerRC1"
        ElseIf fldName = CESEnum_SysFld.sysChanged Then
            rtn = "ExcelServerCHG"
        ElseIf fldName = CESEnum_SysFld.sysRtId Then
            rtn = "ExcelServerRTID"
        Else
            rtn = ""
        End If
        Return rtn
    End Function

End Class
#End Region
#Region "字段定义"

#Region "类：EsMbField 字段实体"
''' <summary>
''' One field definition whose Bos key is rtfId, so two fields with the same rtfId cannot be held in
''' one EsMbFields.
''' </summary>
Public Class EsMbField
    Implements IBoHasKey
    Public ReadOnly Property key() As System.Object Implements IBoHasKey.key
        Get
            Return Me.rtfId
        End Get
    End Property
    Public rtfId As Integer
    Public title As String
    Public sortNo As Integer
    Public ifHasExcelFunc As Integer
    Public r As Integer '读取权限(角色、人员等用户组群)
    Public w As Integer '修改权限(角色、人员等用户组群)
End Class
#End Region

#Region "类:EsMbFields,字段集合"
''' <summary>
''' Field collection indexed by rtfId only; name lookup is off, so FindByName throws.
''' </summary>
Public Class EsMbFields
    Inherits Bos(Of EsMbField)
    Public Sub New()
        MyBase.New(True, False) '可查询rtfId
    End Sub
    Public Sub New(ByVal connState As CESType_ConnState, Optional ByVal otherDb As String = "")
        MyBase.New(connState, otherDb, True, False) '可查询rtfId
    End Sub
    ''' <summary>
    ''' Reads forward from a recordset positioned at the first row of the wanted rttId and grouped
    ''' by RttId, stopping where RttId changes. The recordset is left on the first row of the next
    ''' group. Example: rows with RttId 5, 5, 7 and rttId 5 load two fields and stop on the 7 row;
    ''' if the first row already differs, nothing is loaded and True is returned.
    ''' </summary>
    Public Function GetAll(ByVal rttId As Integer, ByVal rs As IESRecordset) As Boolean
        Try
            ' Previous contents and the rtfId index are discarded before loading.
            Clear()
            If rs.eof Then Return True
            Dim t As EsMbField = Nothing
            While Not rs.eof
                If rs.fieldsInt("RttId", 0) <> rttId Then
                    '如果当前rs下一个记录已不是rttId指定的表单定义了，表示
                    '已取完该表单定义的所有字段定义
                    Return True
                Else
                    ' NewField adds the field before its other values are filled; a repeated RtfId
                    ' within the group makes the key table throw, which ends the load with error
                    ' 20800 and False.
                    t = NewField(rs.fieldsInt("RtfId", 0))
                    SetFieldFromRs(t, rs)
                End If
                rs.MoveNext()
            End While
            Return True
        Catch ex1 As System.Runtime.InteropServices.COMException
            m_err.SetError(ex1)
            Return False
        Catch ex As Exception
            m_err.SetError(20800, ex.Message, "")
            Return False
        End Try
    End Function
    Public Function Save(ByVal dba As IDBAccessor, ByVal rttId As Integer) As Boolean
        Dim i As Integer
        Try
            m_err.Reset()
            Dim N As Integer = count()
            Dim Params As New cESParams
            Dim t As EsMbField
            ' All fields go into one cESParams with indexes that keep climbing, seven per field:
            ' two fields use indexes 0 to 13. The whole set is passed to a single InsertTable call
            ' on ES_MbRTFS.
            Dim argi As Integer = -1
            For i = 0 To N - 1
                t = Me.item(i)
                With Params
                    argi += 1
                    .SetInt(argi, "RttId", rttId, False, "")
                    argi += 1
                    .SetInt(argi, "RtfId", t.rtfId, False, "")
                    argi += 1
                    .SetText(argi, "Title", t.title, False, False, "")
                    argi += 1
                    .SetInt(argi, "SortNo", t.sortNo, False, "")
                    argi += 1
                    .SetInt(argi, "IfHasExcelFunc", t.ifHasExcelFunc, False, "")
                    argi += 1
                    .SetInt(argi, "R", t.r, False, "")
                    argi += 1
                    .SetInt(argi, "W", t.w, False, "")
                End With
            Next
            If Not dba.InsertTable("ES_MbRTFS", Params, "", "") Then
                ' CheckExecIsOk is used only to copy the accessor's error into m_err; its result
                ' is ignored because the method already returns False.
                m_err.CheckExecIsOk(dba, "")
                Return False
            Else
                Return True
            End If
        Catch ex1 As System.Runtime.InteropServices.COMException
            m_err.SetError(ex1)
            Return False
        Catch ex As Exception
            m_err.SetError(20801, ex.Message, "")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Creates the field with only rtfId set and appends it through Add, so it is indexed by rtfId
    ''' at once.
    ''' </summary>
    Public Function NewField(ByVal rtfId As Integer) As EsMbField
        NewField = New EsMbField
        NewField.rtfId = rtfId
        Add(NewField)
    End Function

    Private Sub SetFieldFromRs(ByVal f As EsMbField, ByVal rs As IESRecordset)
        With f
            .title = rs.fieldsText("Title", "")
            .sortNo = rs.fieldsInt("SortNo", 0)
            .ifHasExcelFunc = rs.fieldsInt("IfHasExcelFunc", 0)
            .r = rs.fieldsInt("R", 0)
            .w = rs.fieldsInt("W", 0)
        End With
    End Sub
End Class
#End Region

#End Region
