' Stand-in for dhRichClient3's cRecordset, the rows that cConnection.OpenRecordset reads (see cConnection.vb):
' their count, and all of them as one array.

''' <summary>The rows of a query, read when it ran.</summary>
Public Class cRecordset
    Private ReadOnly m_rows As New List(Of Object())
    Private ReadOnly m_fields As Integer

    Friend Sub New(ByVal r As SqliteDataReader)
        m_fields = r.FieldCount
        While r.Read()
            Dim v(m_fields - 1) As Object
            r.GetValues(v)
            m_rows.Add(v)
        End While
    End Sub

    Public ReadOnly Property RecordCount As Integer
        Get
            Return m_rows.Count
        End Get
    End Property

    ''' <summary>The rows as values(field, row).</summary>
    Public Function GetRows() As Object(,)
        Dim v(m_fields - 1, m_rows.Count - 1) As Object
        For i As Integer = 0 To m_rows.Count - 1
            For j As Integer = 0 To m_fields - 1
                v(j, i) = m_rows(i)(j)
            Next
        Next
        Return v
    End Function
End Class
