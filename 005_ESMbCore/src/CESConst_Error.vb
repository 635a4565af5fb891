''' <summary>
''' 错误信息号定义
''' </summary>
''' <remarks></remarks>
Module CESConst_Error


    '//bo错误
    Public Const kCesErrBoConnNotExists As Integer = 10000
    ''' <summary>
    ''' Every code in this module is distinct and nonzero. CesError treats any nonzero errNumber as
    ''' a failure, and SetError(String) records -1, so a zero code would read as success.
    ''' </summary>
    Public Const kCesErrBoAKExists As Integer = 10003
    Public Const kCesErrBoFnCheckAKIsUnique As Integer = 10004
    Public Const kCesErrBoFnConnect As Integer = 10005
    Public Const kCesErrBoCreateDbaError As Integer = 10006
    Public Const kCesErrBoFnConnectLocal As Integer = 10007
    Public Const kCesErrBoCreateLocalDbaError As Integer = 10008
    Public Const kCesErrBoFnChangeIndex As Integer = 10009
    ''' <summary>
    ''' Inside this block the values are not in numeric order (10107 is declared after 10108), so
    ''' check the whole block before picking a new value.
    ''' </summary>
    Public Const kCesErrDBPubSysIdNotDefine As Integer = 10100
    Public Const kCesErrDBPubFnGetSysId As Integer = 10102
    Public Const kCesErrDBPubUserNotExists As Integer = 10106
    Public Const kCesErrDBPubSesNotExists As Integer = 10108
    Public Const kCesErrDBPubFnGetSysVar As Integer = 10107

    '文档管理 dmDm
    '文件夹
    Public Const kCesErrDmFolderFnSave As Integer = 20001
    ''' <summary>
    ''' In the 20000 range, each component has its own block of one hundred: folders use 200xx, the
    ''' repository 201xx, nfs 202xx, and so on up to 211xx for EsMbTmp.
    ''' </summary>
    Public Const kCesErrDmFolderFnGetOne As Integer = 20002
    Public Const kCesErrDmFolderFnDelete As Integer = 20003
    Public Const kCesErrDmFolderDeleteHasCheckedOut As Integer = 20004
    Public Const kCesErrDmFolderNameExists As Integer = 20005
    Public Const kCesErrDmFolderFnCheckNameIsUnique As Integer = 20006
    Public Const kCesErrDmFolderFnGetAuthOnDesign As Integer = 20007
    Public Const kCesErrDmFolderFnGetUseAuth As Integer = 20008
    Public Const kCesErrDmFolderFnSaveAuth As Integer = 20009
    Public Const kCesErrDmFolderNoWriteAuth As Integer = 20010
    Public Const kCesErrDmFolderNotExists As Integer = 20011
    Public Const kCesErrDmFolderFnHasCheckedOutDoc As Integer = 20012
    Public Const kCesErrDmFolderFnNewRoot As Integer = 20013
    Public Const kCesErrDmFoldersFnGetAll As Integer = 20014
    Public Const kCesErrDmFoldersFnGetAllWithAuth As Integer = 20015
    ''' <summary>
    ''' Constants whose names contain Fn are tied to one method. They are recorded when that method
    ''' catches an exception that is not a COM exception; COM exceptions keep their own ErrorCode.
    ''' </summary>
    Public Const kCesErrDmForlderCheckHasCheckOut As Integer = 20016

    '知识库
    Public Const kCesErrDmRepositoryFnSave As Integer = 20101
    ''' <summary>
    ''' Codes named NotExists are for lookups that return no row. EsMbTmp.GetOne, for example,
    ''' records kCesErrEsMbTmpNotExists when ES_MbTmp has nothing for the id.
    ''' </summary>
    Public Const kCesErrDmRepositoryGetOneNotExists As Integer = 20102
    Public Const kCesErrDmRepositoryFnGetOne As Integer = 20103
    Public Const kCesErrDmRepositoryFnSaveManager As Integer = 20104
    Public Const kCesErrDmRepositoryFnGetManager As Integer = 20105
    Public Const kCesErrDmRepositoryFnDelete As Integer = 20106
    Public Const kCesErrDmRepositoryFnCheckPhypathIsValid As Integer = 20107
    Public Const kCesErrDmRepositoryPhypathExists As Integer = 20108
    Public Const kCesErrDmRepositoryFnGetFilesInfo As Integer = 20109
    Public Const kCesErrDmRepositorysFnGetAll As Integer = 20110
    Public Const kCesErrDmRepositorysFnGetAllCanManage As Integer = 20111
    Public Const kCesErrDmRepositoryLessSpace As Integer = 20112

    'nfs
    Public Const kCesErrNfsWrapperFnConnect As Integer = 20201
    ''' <summary>
    ''' The nfs codes are kept separate from the repository and document codes, so a file-transfer
    ''' failure can be told apart from a database failure by its number.
    ''' </summary>
    Public Const kCesErrNfsWrapperFnMk As Integer = 20202
    Public Const kCesErrNfsWrapperFnUploadFile As Integer = 20203
    Public Const kCesErrNfsWrapperFnRenameFile As Integer = 20204
    Public Const kCesErrNfsWrapperFnDownFile As Integer = 20205
    Public Const kCesErrNfsWrapperFnCopyFileTo As Integer = 20206
    Public Const kCesErrNfsWrapperFnDeleteFile As Integer = 20207
    Public Const kCesErrNfsWrapperFnRenameFolder As Integer = 20208
    Public Const kCesErrNfsWrapperServerPort As Integer = 20209
    Public Const kCesErrNfsWrapperDownLoad As Integer = 20210


    'EsDmAuthList
    Public Const kCesErrDmAuthListFnGetAllOnDesign As Integer = 20300
    Public Const kCesErrDmAuthListFnFnGetFolderUseAuth As Integer = 20301
    Public Const kCesErrDmAuthListFnSave As Integer = 20302
    Public Const kCesErrDmAuthListFnSaveManager As Integer = 20303
    Public Const kCesErrDmAuthListFnGetManager As Integer = 20304

    'EsDmDoc
    Public Const kCesErrDmDocNotExists As Integer = 20401
    Public Const kCesErrDmDocFnGetOne As Integer = 20402
    Public Const kCesErrDmDocNameExists As Integer = 20403
    Public Const kCesErrDmDocFnCheckNameIsUnique As Integer = 20404
    Public Const kCesErrDmDocFnAdd As Integer = 20405
    Public Const kCesErrDmDocFnDownLoad As Integer = 20406
    Public Const kCesErrDmDocFnCheckOut As Integer = 20407
    Public Const kCesErrDmDocFnCheckIn As Integer = 20408
    Public Const kCesErrDmDocFnCanCheckOutOrCancel As Integer = 20409
    Public Const kCesErrDmDocFnCanCheckOutOrCancelNoAuth As Integer = 20410
    Public Const kCesErrDmDocFnDelete As Integer = 20411
    Public Const kCesErrDmDocFnCancelCheckOut As Integer = 20412
    Public Const kCesErrDmDocFnRename As Integer = 20413
    Public Const kCesErrDmDocNameIsEmpty As Integer = 20414
    Public Const kCesErrDmDocFileNameIsEmpty As Integer = 20415
    Public Const kCesErrDmDocNameNotChange As Integer = 20416
    Public Const kCesErrDmDocCheckedOut As Integer = 20417
    Public Const kCesErrDmDocNotCheckedOut As Integer = 20418
    Public Const kCesErrDmDocCheckedOutByNotValid As Integer = 20419
    Public Const kCesErrDmDocsFnGetAll As Integer = 20420
    Public Const kCesErrDmDocsFnGetDocLocalInfo As Integer = 20421
    ''' <summary>
    ''' This is the last value in the document block; 20423 through 20499 are still free here.
    ''' </summary>
    Public Const kCesErrDmDocsCheckOut_kk As Integer = 20422

    'EsDmBaseLine
    Public Const kCesErrDmBaseLineFnGetOne As Integer = 20500
    Public Const kCesErrDmBaseLineNotExists As Integer = 20501
    Public Const kCesErrDmBaseLineNameExists As Integer = 20502
    Public Const kCesErrDmBaseLineFnCheckAKIsUnique As Integer = 20503
    Public Const kCesErrDmBaseLineFnDelete As Integer = 20504
    Public Const kCesErrDmBaseLineFnSave As Integer = 20505
    Public Const kCesErrDmBaseLineFnGetAllDocs As Integer = 20506
    Public Const kCesErrDmBaseLineFnDownLoad As Integer = 20507
    Public Const kCesErrDmBaseLinesFnGetAll As Integer = 20508

    'EsDmSetting
    Public Const kCesErrDmSettingFnLoad As Integer = 20601
    Public Const kCesErrDmSettingFnSave As Integer = 20602

    'EsMbCore
    Public Const kCesErrEsMbCoreFnGetMenuMbTmpsWiTodo As Integer = 20700
    Public Const kCesErrEsMbCoreFnGetRepcases As Integer = 20701

    'EsMbFields
    Public Const kCesErrEsMbFieldsFnGetAll As Integer = 20800
    Public Const kCesErrEsMbFieldsFnSave As Integer = 20801

    'EsMbFunc
    Public Const kCesErrEsMbFuncFnSave As Integer = 20900
    Public Const kCesErrEsMbFuncFnGetOne As Integer = 20901
    Public Const kCesErrEsMbFuncFnDelete As Integer = 20902
    ''' <summary>
    ''' EsMbFunc and EsMbFuncs share the 209xx block; the codes for the collection are numbered
    ''' after those for the single object.
    ''' </summary>
    Public Const kCesErrEsMbFuncFnRecommandNo As Integer = 20903
    Public Const kCesErrEsMbFuncNotExists As Integer = 20904
    Public Const kCesErrEsMbFuncNameExists As Integer = 20905
    Public Const kCesErrEsMbFuncFnCheckOpAndLinkIsUnique As Integer = 20906
    Public Const kCesErrEsMbFuncsFnGetAll As Integer = 20907
    Public Const kCesErrEsMbFuncsFnGetAllOfUser As Integer = 20908

    'EsMbTables
    Public Const kCesErrEsMbTablesFnCopyFromEsXlTables As Integer = 21000
    ''' <summary>
    ''' EsMbTables records FnCopyFromEsXlTables and FnSave from their catch blocks. FnGetAll is also
    ''' set directly when a read/write flag other than R or W is rejected, before any query runs.
    ''' </summary>
    Public Const kCesErrEsMbTablesFnGetAll As Integer = 21001
    Public Const kCesErrEsMbTablesFnSave As Integer = 21002

    'EsMbTmp
    Public Const kCesErrEsMbTmpNotExists As Integer = 21100
    ''' <summary>
    ''' EsMbTmp records FnGetOne and FnSave for non-COM exceptions raised inside those methods.
    ''' </summary>
    Public Const kCesErrEsMbTmpFnGetOne As Integer = 21101
    Public Const kCesErrEsMbTmpFnSave As Integer = 21102

End Module
