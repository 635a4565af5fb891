' Stand-in for the engine's ESCore library, its standard-data part: standard trees and lists with their value sets
' (es_std, es_stdval), the interfaces that the web pages cast the engine's objects to, and the rule agent that fills
' a filtered standard from a query (not held: the store keeps value sets only).
Imports ESCommon

Namespace ESCore

    ''' <summary>How GetOne finds a standard: by id, or by name.</summary>
    Public Enum CESEnum_StdTbl_ID
        CES_StdID = 1
        CES_StdTreeID = 2
    End Enum

    ''' <summary>Where a standard's items come from: its own value set, or a query.</summary>
    Public Enum CESEnum_dsType
        CES_dsValSet = 0
        CES_dsSql = 1
    End Enum

    ''' <summary>How a query's rows make a tree: a path per row, codes by length, or code/name/parent columns.</summary>
    Public Enum CESEnum_TreeStyle
        TREESTYLE_NMFirstChild = 0
        TREESTYLE_Length = 1
        TREESTYLE_CNM = 2
        ' As the older tree picker (Scratch) names them.
        ESS_TREEWEB_CTRL_LOGIC_TREE_ = 0
        ESS_TREEWEB_CTRL_LEVEL_TREE_ = 1
        ESS_TREEWEB_CTRL_GROUP_TREE_ = 2
    End Enum

    Partial Public Structure CESType_StdDs
        Public dsType As CESEnum_dsType
    End Structure

    Public Structure CESType_StdValItem
        Public key As String
        Public val As String
        Public fkey As String
    End Structure

    Public Interface _ESxlTables
        Default ReadOnly Property Item(ByVal key As String) As ESxlTable
    End Interface

    Public Interface _ESxlFields
        Default ReadOnly Property Item(ByVal key As String) As ESxlField
    End Interface

    ''' <summary>A table's fields; Item also takes "F" and the field id (Nothing when the table has no such field).</summary>
    Partial Public Class ESxlFields
        Inherits List(Of ESxlField)
        Implements _ESxlFields

        Default Public Overloads ReadOnly Property Item(ByVal key As String) As ESxlField Implements _ESxlFields.Item
            Get
                Return Find(Function(f) "F" & f.Id = key)
            End Get
        End Property
    End Class

    Partial Public Class ESxlTables
        Implements _ESxlTables

        Public Sub connect(ByVal state As CESType_ConnState, Optional ByVal localDBKey As Object = "")
            conn(state)
        End Sub

        Public Function GetAll(ByVal rtId As String) As Boolean
            Return GetAll(rtId, "", False)
        End Function

        Public Function GetAll(ByVal rtId As String, ByVal localDBKey As String) As Boolean
            Return GetAll(rtId, localDBKey, True)
        End Function

        Public Function GetEnumerator() As IEnumerator(Of ESxlTable)
            Return m_items.GetEnumerator()
        End Function

        ''' <summary>What a rule agent needs of the tables: the tables themselves.</summary>
        Public ReadOnly Property TabsProp As Object
            Get
                Return Me
            End Get
        End Property
    End Class

    Partial Public Class ESxlField
        Inherits EngineObject

        Public Sub connect(ByVal state As CESType_ConnState)
            conn(state)
        End Sub

        ''' <summary>The query spec of a filtered standard: the store holds no query-backed standards.</summary>
        Public Function UpdFilterSpec(ByVal fId As Long, ByVal filter As String, ByVal rtId As String, ByVal std As Object,
                                      Optional ByVal p5 As Boolean = False, Optional ByVal p6 As Object = Nothing, Optional ByVal p7 As Object = Nothing) As String
            NotHeld()
            Return ""
        End Function
    End Class


    ''' <summary>The items of a standard (1-based).</summary>
    Public Class _ESStdValSet
        Inherits EngineList(Of CESType_StdValItem)

        Friend Sub Load(ByVal stdName As String)
            m_items.Clear()
            For Each r As DataRow In Store.Query("select k, v, fk from es_stdval where stdName=@p0 order by rowid", stdName).Rows
                m_items.Add(New CESType_StdValItem With {.key = r("k"), .val = r("v"), .fkey = r("fk")})
            Next
        End Sub
    End Class

    Public Class ESStdValSet
        Inherits _ESStdValSet
    End Class

    ''' <summary>A standard (es_std) of one type and its value set.</summary>
    Public MustInherit Class StdBase
        Inherits EngineObject

        Public Id As Integer
        Public Name As String = ""
        Public mia, multiSelect, leafOnly As Boolean
        Public ds As CESType_StdDs
        Public valSet As New ESStdValSet
        Protected MustOverride ReadOnly Property StdType As Integer

        Public Function GetOne(ByVal keyType As CESEnum_StdTbl_ID, ByVal key As Object) As Boolean
            If Not InSession() Then Return False
            Dim r As DataRow = Store.Row("select * from es_std where stdType=@p1 and " & If(keyType = CESEnum_StdTbl_ID.CES_StdID, "id", "name") & "=@p0", key, StdType)
            If r Is Nothing Then Return Fail(24640, "No such standard: " & CStr(key))
            Id = CInt(r("id"))
            Name = r("name")
            mia = CLng(r("mia")) <> 0
            multiSelect = CLng(r("multiSelect")) <> 0
            leafOnly = CLng(r("leafOnly")) <> 0
            ds.dsType = CESEnum_dsType.CES_dsValSet
            ds.dtName = Name
            ds.dtId = Id
            valSet.Load(Name)
            Return True
        End Function

        ''' <summary>The standard's items as rows (k, v, fk).</summary>
        Public Function Execute(ByVal rtId As String, ByVal kk As String) As IRecordset
            ClearErr()
            Return New Recordset(Store.Query("select k, v, fk from es_stdval where stdName=@p0 order by rowid", Name))
        End Function
    End Class

    ''' <summary>A standard tree (es_std with stdType 2).</summary>
    Partial Public Class _ESStdTree
        Inherits StdBase

        Public style As CESEnum_TreeStyle
        Public codeLen As String = ""

        Protected Overrides ReadOnly Property StdType As Integer
            Get
                Return 2
            End Get
        End Property
    End Class

    ''' <summary>A standard list (es_std with stdType 1).</summary>
    Partial Public Class ESStdList
        Inherits StdBase

        Protected Overrides ReadOnly Property StdType As Integer
            Get
                Return 1
            End Get
        End Property
    End Class

    Public Class ESStdTree
        Inherits _ESStdTree
    End Class

End Namespace
