''' <summary>
''' A field of an open workbook's template, with the standard (list, tree, dynamic) that fills it.
''' </summary>
Public Class xlField
    Public m_oFldStdList As ESCore.ESFldStdList
    Public Property StdType As ESCore.CESEnum_StdType
    Public Property stdName As String
    Public Property StdFilter As String
    Public Property StdFilterSpec As String
    Public Property StdMia As Integer
    Public Property TreeSeparateFill As Boolean
    Public Property multiSelList As Boolean
    Public Property ListFill As String
End Class
