Imports System.Xml

Namespace inc
    ''' <summary>
    ''' The server-side model of an open workbook: its template (moTpRoot), its cell values (moArrV,
    ''' sheets of rows of cells) and its keys (BookProp). It is held in the session as BookData.
    ''' </summary>
    Public Class BaseBook
        Public BookProp As BookProp
        Public moArrV As ArrayList
        Public moTpRoot As XmlElement
        ''' <summary>The formatter of cell values by their field's style (ESFormat); the issue that opens workbooks sets it.</summary>
        Public moFormat As Object
        Private m_data As BookData

        Public Sub New(ByVal thisConn As connInfo, ByVal data As BookData)
            m_data = data
            BookProp = data.thisBook
            moArrV = data.ArrV
            If data.TpXml IsNot Nothing Then
                Dim doc As New XmlDocument
                doc.LoadXml(Text.Encoding.UTF8.GetString(data.TpXml))
                moTpRoot = doc.DocumentElement
            End If
        End Sub

        ''' <summary>Writes the book's current state into ep, to be kept in the session.</summary>
        Public Sub toSession(ByRef ep As BookData)
            ep = m_data
            ep.thisBook = BookProp
            ep.ArrV = moArrV
        End Sub
    End Class
End Namespace
