' Declares shared data types: a structure bundling the current date and time with department,
' organization and user identity fields, and two integer enums with fixed values.
#Region "CesSysVar"
Public Structure CesSysVar
    Public CurrentDate As Date
    Public CurrentTime As Date

    Public DeptNo As String
    Public deptName As String
    Public DeptDispName As String
    Public DeptFullName As String

    Public OrgNo As String
    Public OrgName As String
    Public OrgDispName As String
    Public OrgFullName As String

    Public userId As Long
    Public userLogin As String
    Public userName As String
    Public userDispName As String
End Structure
#End Region
''' <summary>
''' Values are explicit and not contiguous, so changing a number alters every comparison against
''' that member.
''' </summary>
Public Enum CESENUM_SYSID As Integer
    kSysIdLogId = 15
    kSysIdAuthId = 22
    kSysIdDmRepoId = 44
    kSysIdDmDocId = 45
    kSysIdDmFileId = 46
    kSysIdDmBaseLineId = 47
    kSysIdDmFolderId = 48
    kSysIdMbFuncId = 49
End Enum

''' <summary>
''' Values run 0 through 6 without gaps, so they can serve as zero-based positions.
''' </summary>
Public Enum CESEnum_SysFld As Integer
    sysRcId = 0
    sysWiId = 1
    sysRn = 2
    sysCn = 3
    sysRc1 = 4
    sysChanged = 5
    sysRtId = 6
End Enum
