' Shared types for the pages: an interface that pushes cell data into a Hashtable, a set of
' edit-style codes, and serializable structures for a book's data, a connection's session details,
' per-column integers, tree-node links and style settings. The structures are value types, so code
' that changes a field on a copy taken from a collection must store the copy back.
Option Strict Off
Option Explicit On

Imports ESCore.ESCore
Imports ESCommon
Imports System.Web

''' <summary>
''' Both members take the target Hashtable ByRef, so an implementation can replace the table itself
''' and not only add to it. Cells are addressed by sheet sh, row r and column c.
''' </summary>
Public Interface IPushResult
    Sub PushV(ByRef h As Hashtable, ByVal sh As Integer, ByVal r As Integer, ByVal c As Integer, ByVal v As String, ByVal txt As String, ByVal fId As Integer)
    Sub PushCell(ByRef h As Hashtable, ByVal sh As Integer, ByVal r As Integer, ByVal c As Integer, ByVal bt As Integer, ByVal fId As Integer, ByVal v As String, ByVal txt As String, ByVal createdropdown As Boolean, ByVal s As String, ByVal sn As String, ByVal mia As Integer, ByVal src As String)
End Interface

''' <summary>
''' Negative values are the hidden or read-only states, and zero upward are editor kinds; no member
''' uses -2.
''' </summary>
Public Enum editStyle
    DisplayNone = -5
    VisibitiHidden = -4
    hiddenV = -3
    cantEdit = -1
    textbox = 0
    dropdown = 1
    tree = 2
    list = 3
    [dynamic] = 4
    k2dBarcodeUseTypeEncode = 5
    k2dBarcodeUseTypeDecode = 6
End Enum

''' <summary>
''' Serialization only works if every field type it reaches, such as BookProp and the ArrayList
''' contents, is itself serializable.
''' </summary>
<Serializable()> _
Public Structure BookData
    Public TpXml() As Byte
    Public LockArea() As Byte
    Public InputVars As String
    Public ArrV As ArrayList
    Public printProp() As Byte
    Public thisBook As BookProp
    Public rowsHidden As ArrayList
    Public rowsNotStd As ArrayList
    Public rowsStd As ArrayList
    Public colsHidden As ArrayList
End Structure

<Serializable()> _
Public Structure connInfo
    Public UserLoginName As String
    Public connCount As Integer
    Public addLogOnLogout As Boolean
    Public AcctDay As Integer
    Public HasWorkFlow As Boolean
    Public workByReplacer As Boolean
    Public replacerId As Long
    Public replacerName As String
    Public loginAppName As String
    Public loginInfoForShow As String


    ''' <summary>
    ''' Marked CLSCompliant(False), so these ESCommon-typed fields are left out of the CLS
    ''' compliance check.
    ''' </summary>
    <CLSCompliant(False)> Public m_state As ESCommon.CESType_ConnState
    <CLSCompliant(False)> Public m_login As ESCommon.CESType_LoginState
    <CLSCompliant(False)> Public localDba As ESCommon.IDBAccessor
    Public localDBKey As String
    ''' <summary>The same local database through dhRichClient3, for the older tree picker (Scratch.aspx).</summary>
    Public conn As dhRichClient3.cConnection
End Structure

<Serializable()> _
Public Structure colIndex
    Public rcId As Integer
    Public lstFiller As Integer
    Public wiId As Integer
    Public lockState As Integer
    Public dlDate As Integer
    Public state1 As Integer
    Public canUpdate As Integer
    Public CanDelete As Integer
    Public canExport As Integer
    Public canPrint As Integer
    Public isFirst As Integer
    Public noticeState As Integer
    Public canLock As Integer
    Public canUnlock As Integer
    Public lockDeleteState As Integer
End Structure

''' <summary>
''' Inside sysUsersSet, a nested structure with the same name and fields hides this one.
''' </summary>
Friend Structure nodeValue
    Public parent As String
    Public children() As String
    Public text As String
End Structure

Namespace inc

    ''' <summary>
    ''' Two parallel groups: the th* fields and the H* fields each give colours, font, size, height
    ''' and set* integer flags, and the H group adds setHWeight.
    ''' </summary>
    <Serializable()> _
    Public Structure styleInfo
        Public Server_style As String
        Public DBName_style As String

        Public thBgColor As String
        Public thbgFontColor As String
        Public thbgFontName As String
        Public thbgFontSize As Integer
        Public theight As Integer
        Public setBold As Integer
        Public setItalic As Integer
        Public setOverline As Integer
        Public setUnderline As Integer
        Public setStrikeout As Integer
        Public setClrj As Integer

        Public HbgColor As String
        Public HbgFontColor As String
        Public HbgFontName As String
        Public HbgFontSize As Integer
        Public Htheight As Integer
        Public setHBold As Integer
        Public setHItalic As Integer
        Public setHOverline As Integer
        Public setHUnderline As Integer
        Public setHStrikeout As Integer
        Public setHClrj As Integer
        Public setHWeight As Integer

        Public thselBgColor As String

        Public thoverColor As String

        Public thoutColor As String

        Public turnColor1 As String

        Public turnColor2 As String

        Public turnflag As Integer

        Public pageSize As Integer

    End Structure
End Namespace
