''' <summary>
''' CES常量定义*，定义数据库表的所有字段操作定义
''' </summary>
''' <remarks></remarks>
Module CESConst_mb_fldDefine

#Region "数据库表名定义"
    '菜单
    'ES_MbFunc
    Public Const ES_MBFUNC = "ES_MbFunc"
    'ES_v_MbFunc
    Public Const ES_V_MBFUNC = "ES_v_MbFunc"
    'ES_v_MbFuncUser
    Public Const ES_V_MBFUNCUSER = "ES_v_MbFuncUser"
    'ES_v_MbMenuTmpsWiTodo
    Public Const ES_V_MBMENUTMPS_WITODO = "ES_v_MbMenuTmpsWiTodo"


    '模板
    '"ES_MbTmp"
    Public Const ES_MBTMP = "ES_MbTmp"
    '"ES_MbRTTS"
    Public Const ES_MBRTTS = "ES_MbRTTS"
    '"ES_MbRTFS"
    Public Const ES_MBRTFS = "ES_MbRTFS"


#End Region

#Region "ES_MbFunc"
    ''' <summary>功能编号索引</summary>
    Public Const FLD_MB_FUNCID As [String] = "FuncId"
    ''' <summary>菜单序列号</summary>
    Public Const FLD_MB_FUNCNO As [String] = "FuncNo"
    ''' <summary>菜单名称</summary>
    Public Const FLD_MB_FUNCNAME As [String] = "FuncName"
    ''' <summary>链接到类型*:FMB_NULL:未定义;FMB_PP:项目/计划；FMB_RES:资源;FMB_COMP:组件库;FMB_DM:文档管理;FMB_RPCASE:报告</summary>
    Public Const FLD_MB_LINKTYPE As [String] = "LinkType"
    '''<summary>链接到编号</summary>
    Public Const FLD_MB_LINKID As [String] = "LinkId"
    '''<summary>操作方式*:FMB_COMMON:表示按模板进行单体操作;FMB_BATCH:表示按模板进行批量操作;FMB_ANA:表示按模板进行分析操作</summary>
    Public Const FLD_MB_OPTYPE As [String] = "OpType"
    '''<summary>版本号:1表示旧界面;2表示新界面</summary>
    Public Const FLD_MB_VERSION As [String] = "Version"
#End Region

#Region "供连表查询使用"
    '''<summary>链接到名称</summary>
    Public Const FLD_MB_LINKNAME As [String] = "LinkName"
#End Region

#Region "EsMbTmp表"
    ''' <summary>*菜单模板编号</summary>
    Public Const FLD_MB_RTID As [String] = "RtId"
#End Region

#Region "EsMbRTTS表"
    ''' <summary>*菜单模板序列号</summary>
    Public Const FLD_MB_RTTID As [String] = "RttId"
    ''' <summary>菜单模板名称</summary>
    Public Const FLD_MB_TITLE As [String] = "Title"
    ''' <summary>菜单模板访问方式</summary>
    Public Const FLD_MB_SHOWSTYLE As [String] = "ShowStyle"
    ''' <summary>*菜单模板访问方式索引描述</summary>
    Public Const FLD_MB_INDEXSPEC As [String] = "IndexSpec"
    ''' <summary>菜单模板描述</summary>
    Public Const FLD_MB_INDEXDESC As [String] = "IndexDesc"
    ''' <summary>菜单模板序列号</summary>
    Public Const FLD_MB_SORTNO As [String] = "SortNo"
    ''' <summary>读 访问标记*</summary>
    Public Const FLD_MB_R As [String] = "R"
    ''' <summary>写 访问标记*</summary>
    Public Const FLD_MB_W As [String] = "W"
#End Region

#Region "EsMbRTFS表"
    ''' <summary>*菜单模板字段Id</summary>
    Public Const FLD_MB_RTFID As [String] = "RtfId"
    ''' <summary>含有完整EXCEL功能标记</summary>
    Public Const FLD_MB_IFHAS_EXCELFUNC As [String] = "IfHasExcelFunc"
#End Region

#Region "用于取待办事宜数的等自定义字段"
    ''' <summary>编码</summary>
    Public Const FLD_ES_USER_ID As [String] = "userId"
    ''' <summary>编码</summary>
    Public Const FLD_ES_RTID As [String] = "rtId"
    ''' <summary>编码</summary>
    Public Const FLD_ES_NUM As [String] = "num"
#End Region

End Module
