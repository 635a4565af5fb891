' Stand-in for ESCore11, the older-version workbook library (COM) that 005_ESMbCore imports and that
' cannot be had here. It holds what 005 calls on a workbook's sheets (found by name, walked with
' For Each, their style, their fields by name) and Add, by which a caller fills them.
Namespace Global.ESCore11

    Public Class ESxlItems(Of T As New)
        Implements IEnumerable
        Private ReadOnly m_oItems As New Dictionary(Of String, T)(StringComparer.OrdinalIgnoreCase)

        ''' <summary>Nothing when no item has that name.</summary>
        Default Public ReadOnly Property Item(ByVal name As String) As T
            Get
                Dim o As T = Nothing
                m_oItems.TryGetValue(name, o)
                Return o
            End Get
        End Property

        Public Function Add(ByVal name As String) As T
            Add = New T
            m_oItems.Add(name, Add)
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_oItems.Values.GetEnumerator()
        End Function
    End Class

    Public Class ESxlTables
        Inherits ESxlItems(Of ESxlTable)
    End Class

    Public Class ESxlFields
        Inherits ESxlItems(Of ESxlField)
    End Class

    Public Class ESxlTable
        Public style As Integer
        Public ReadOnly Fields As New ESxlFields
    End Class

    Public Class ESxlField
    End Class
End Namespace
