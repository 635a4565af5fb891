Imports System.Xml

Namespace inc
    ''' <summary>
    ''' The server-side model of an open workbook: its template (moTpRoot), its cell values (moArrV,
    ''' sheets of rows of cells) and its keys (BookProp). It is held in the session as BookData.
    ''' The template XML: &lt;tp&gt;&lt;WebContent&gt;&lt;bk&gt;&lt;sh i n no/&gt; (i: the sheet's 1-based place in moArrV, n: its
    ''' name, no: its number) and &lt;t i style sheet&gt;&lt;f i name bt r c std nn/&gt; (nn: must be filled).
    ''' </summary>
    Partial Public Class BaseBook
        Public BookProp As BookProp
        Public moArrV As ArrayList
        Public moTpRoot As XmlElement
        ''' <summary>The formatter of cell values by their field's style (ESFormat); New(thisConn, data, format, ...) in BaseBook.Fp.vb sets it.</summary>
        Public moFormat As Object
        ''' <summary>What the last failed call reports.</summary>
        Public ErrDescription As String = ""
        Private m_data As BookData
        Private m_thisConn As connInfo

        Public Sub New(ByVal thisConn As connInfo, ByVal data As BookData)
            m_thisConn = thisConn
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
            ' The template with its regions as far as they go now (moTsNode).
            If moTpRoot IsNot Nothing Then ep.TpXml = Text.Encoding.UTF8.GetBytes(moTsNode.ParentNode.OuterXml)
        End Sub

        ''' <summary>The 0-based place in moArrV of the sheet of table t.</summary>
        Private Function SheetIndex(ByVal t As XmlElement) As Integer
            Return SheetIndex(CInt(t.GetAttribute("sheet")))
        End Function

        ''' <summary>
        ''' The cells of field f of table t, one per table row: a one-row table's cell, or a repeating table's column of
        ''' cells from its first row down while they hold the field.
        ''' </summary>
        Public Function FieldCells(ByVal t As XmlElement, ByVal f As XmlElement) As List(Of Hashtable)
            Dim rows As ArrayList = moArrV(SheetIndex(t))
            Dim r As Integer = CInt(f.GetAttribute("r")), c As Integer = CInt(f.GetAttribute("c"))
            Dim cells As New List(Of Hashtable)
            Do While r < rows.Count
                Dim cell As Hashtable = CType(rows(r), ArrayList)(c)
                If CStr(PubWeb.getProp(cell, "fid", "")) <> f.GetAttribute("i") Then Exit Do
                cells.Add(cell)
                If t.GetAttribute("style") = "1" Then Exit Do
                r += 1
            Loop
            Return cells
        End Function

        ''' <summary>The rows of table t as lists of its fields' cells; the rows of a repeating table that are all blank are Nothing.</summary>
        Friend Function TableRows(ByVal t As XmlElement) As List(Of List(Of Hashtable))
            Dim cols As New List(Of List(Of Hashtable))
            For Each f As XmlElement In t.SelectNodes("f")
                cols.Add(FieldCells(t, f))
            Next
            Dim rows As New List(Of List(Of Hashtable))
            For n As Integer = 0 To If(cols.Count = 0, 0, cols.Max(Function(x) x.Count)) - 1
                Dim row As List(Of Hashtable) = cols.Select(Function(x) If(n < x.Count, x(n), New Hashtable)).ToList
                Dim blank As Boolean = row.All(Function(x) CStr(PubWeb.getProp(x, "v", "")) = "")
                rows.Add(If(blank AndAlso t.GetAttribute("style") <> "1", Nothing, row))
            Next
            Return rows
        End Function

        ''' <summary>The workbook's data XML: &lt;d&gt;&lt;t i&gt;&lt;r n [nu="1": a blank row]&gt;&lt;f i bt v/&gt; of its tables' rows.</summary>
        Private Function RcXml() As XmlElement
            Dim d As New XmlDocument
            Dim root As XmlElement = d.AppendChild(d.CreateElement("d"))
            For Each t As XmlElement In moTpRoot.SelectNodes("t")
                Dim te As XmlElement = root.AppendChild(d.CreateElement("t"))
                te.SetAttribute("i", t.GetAttribute("i"))
                Dim flds As XmlNodeList = t.SelectNodes("f")
                Dim n As Integer = 0
                For Each row As List(Of Hashtable) In TableRows(t)
                    n += 1
                    Dim re As XmlElement = te.AppendChild(d.CreateElement("r"))
                    re.SetAttribute("n", n)
                    If row Is Nothing Then re.SetAttribute("nu", "1")
                    For j As Integer = 0 To flds.Count - 1
                        Dim fe As XmlElement = re.AppendChild(d.CreateElement("f"))
                        fe.SetAttribute("i", CType(flds(j), XmlElement).GetAttribute("i"))
                        fe.SetAttribute("bt", CType(flds(j), XmlElement).GetAttribute("bt"))
                        fe.SetAttribute("v", If(row Is Nothing, "", Trim(CStr(PubWeb.getProp(row(j), "v", "")))))
                    Next
                Next
            Next
            Return root
        End Function

        ''' <summary>
        ''' Writes the cells' values into the local tables under the book's kk (as the workbook's data XML, RcXml); False
        ''' with ErrDescription when that fails.
        ''' </summary>
        Public Function xl_2_localDb() As Boolean
            Try
                Dim root As XmlElement = RcXml()
                localDB.RcXml2LocalDB(root, BookProp.RtId, BookProp.kk, m_thisConn.localDba, m_thisConn.localDBKey)
                Return True
            Catch ex As Exception
                ErrDescription = ex.Message
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Checks the filled rows' cells: a field that must be filled and is empty ("*"), a number field that holds no
        ''' number ("#"), a date field that holds no date ("d"). Each fault goes into errSpec as {t: sheet, r, c, err};
        ''' bSuc: none; sheetNo: the sheet of the first.
        ''' </summary>
        Public Function ValidNotNull_(ByRef bSuc As Boolean, ByRef sheetNo As Integer, ByRef errSpec As ArrayList) As Boolean
            bSuc = True
            For Each t As XmlElement In moTpRoot.SelectNodes("t")
                Dim flds As XmlNodeList = t.SelectNodes("f")
                Dim n As Integer = 0
                For Each row As List(Of Hashtable) In TableRows(t)
                    n += 1
                    If row Is Nothing Then Continue For
                    For j As Integer = 0 To flds.Count - 1
                        Dim f As XmlElement = flds(j)
                        Dim v As String = Trim(CStr(PubWeb.getProp(row(j), "v", "")))
                        Dim err As String = ""
                        If v = "" Then
                            If f.GetAttribute("nn") = "1" Then err = "*"
                        ElseIf f.GetAttribute("bt") = CStr(CInt(ESCommon.CESEnum_BaseType.ESBT_NUMBER)) AndAlso Not IsNumeric(v) Then
                            err = "#"
                        ElseIf f.GetAttribute("bt") = CStr(CInt(ESCommon.CESEnum_BaseType.ESBT_DATETIME)) AndAlso Not IsDate(v) Then
                            err = "d"
                        End If
                        If err = "" Then Continue For
                        If bSuc Then sheetNo = SheetIndex(t)
                        bSuc = False
                        errSpec.Add(New Hashtable From {{"t", SheetIndex(t)}, {"r", CInt(f.GetAttribute("r")) + n - 1}, {"c", CInt(f.GetAttribute("c"))}, {"err", err}})
                    Next
                Next
            Next
            Return True
        End Function
    End Class
End Namespace
