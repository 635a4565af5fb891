''' <summary>
''' A field of an open workbook's template, with the standard (list, tree, dynamic) that fills it.
''' </summary>
Partial Public Class xlField
    Public m_oFldStdList As ESCore.ESFldStdList
    Public Property StdType As ESCore.CESEnum_StdType
    Public Property stdName As String
    Public Property StdFilter As String
    Public Property StdFilterSpec As String
    Public Property StdMia As Integer
    Public Property TreeSeparateFill As Boolean
    Public Property multiSelList As Boolean
    Public Property ListFill As String
    ''' <summary>The field's cells on its sheet.</summary>
    Public rng As New xlRng

    ''' <summary>The name of field fId in its table's collection and the local tables: F and the id.</summary>
    Public Shared Function MakeLocalName(ByVal fId As Long) As String
        Return "F" & fId
    End Function
End Class

''' <summary>A range of cells of a sheet: rows r1 to r2, columns c1 to c2.</summary>
Partial Public Class xlRng
    Public r1, c1, r2, c2 As Integer
End Class

''' <summary>A table of an open workbook's template: its style and its fields by local name.</summary>
Partial Public Class xlTable
    Public Style As ESCore.CESEnum_TabStyle
    Public ReadOnly Fields As New Dictionary(Of String, xlField)

    Public Shared Function MakeLocalName(ByVal tId As Long) As String
        Return "T" & tId
    End Function

    Public Function item(ByVal name As String) As xlField
        Return If(Fields.ContainsKey(name), Fields(name), Nothing)
    End Function
End Class

''' <summary>The tables of an open workbook's template by local name.</summary>
Partial Public Class xlTables
    Public ReadOnly Tables As New Dictionary(Of String, xlTable)

    Public Function item(ByVal name As String) As xlTable
        Return If(Tables.ContainsKey(name), Tables(name), Nothing)
    End Function
End Class
