' Declares integer codes for custom-search comparison operators, for how to-do and done work items
' are shown, and for the key or mode used when fetching items. The show-done enum exists both at
' the root and inside inc, with the same values.
Option Explicit On
#Region "CESViewType"

'自定制搜索的条件比较操作符的类型定义
Public Enum CESEnum_CompOp
    opEqual = 1
    opNotEqual = 2
    opGT = 3
    opGE = 4
    opLT = 5
    opLE = 6
    opBetween = 7
    opLike = 8
    opNotNull = 9
    opNull = 10
End Enum

'待办和已办的显示方式
Public Enum CesEnum_ShowDoneWiType
    CesShowDoneWiAll = 0
    CesShowDoneWiNo = 1
    CesShowDoneWiFilter = 2
End Enum

#End Region

Namespace inc
    Public Enum CesEnum_ShowDoneWiType
        CesShowDoneWiAll = 0
        CesShowDoneWiNo = 1
        CesShowDoneWiFilter = 2
    End Enum

    ''' <summary>
    ''' Names from different groups share values. For example, esByNo, esByPattern and esByLogin are
    ''' all 3, so a value alone cannot tell them apart.
    ''' </summary>
    Public Enum esKeyNameForGet
        esById = 1
        esByName = 2
        esByNo = 3
        esByRt = 4
        esByPattern = 3
        esByLogin = 3
        esByRepName = 5
        esACWrite = 1
        esACRead = 2
        esACCreate = 3
        esACDesign = 4
        esACTabRead = 5
        esACTabWrite = 6
        esACTabMap = 7
        esGiveTo = 1
        esGetFrom = 2
    End Enum

    Public Enum esOuterLinkPara
        loginName = 1
    End Enum
End Namespace
