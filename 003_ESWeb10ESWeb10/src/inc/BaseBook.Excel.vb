Imports System.Xml

Namespace inc
    ' What the Excel client's pages (ImportExcel, newCaseByXl, preSaveByXl) read of an open workbook.
    Partial Public Class BaseBook
        ''' <summary>The template as it was when the book was opened (ImportExcel sets it for a book already open).</summary>
        Public moTpRootOld As XmlElement

        ''' <summary>The cells: sheet, row, column (moArrV).</summary>
        Public ReadOnly Property ArrV As ArrayList
            Get
                Return moArrV
            End Get
        End Property

        ''' <summary>Fills the cells again from the local tables, which hold the book's data under its kk (WebBook.FillCells).</summary>
        Public Sub showDataOnOpenCase_(ByVal p1 As Boolean)
            Dim wb As New WebBook(m_thisConn, m_thisConn.localDba)
            If Not wb.Tables.GetAll(BookProp.RtId, m_thisConn.localDBKey, False) Then Throw New Exception(wb.Tables.errDescription)
            m_data.thisBook = BookProp
            wb.FillCells(m_data)
            moArrV = m_data.ArrV
        End Sub

        ''' <summary>The workbook's data XML (RcXml) as text; the arguments choose parts that this model always writes whole.</summary>
        Public Function makeRcXml(ByVal p1 As Object, ByVal p2 As Boolean, ByVal p3 As Boolean, ByVal p4 As Boolean, ByVal p5 As Boolean,
                                  ByVal p6 As Integer, ByVal p7 As Object, ByVal p8 As Boolean, ByVal p9 As Integer, ByVal p10 As Object) As String
            Return RcXml().OuterXml
        End Function
    End Class
End Namespace
