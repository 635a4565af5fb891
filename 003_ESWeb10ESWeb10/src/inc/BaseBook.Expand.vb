Imports System.Xml

Namespace inc
    ''' <summary>The open workbook's table regions, its repeating tables' growth, and its formula cells.</summary>
    Partial Public Class BaseBook
        ''' <summary>
        ''' The template's table regions as WebBook writes them: &lt;ts&gt;&lt;t s&gt;&lt;f sh r1 r2 c1 c2 rules/&gt; (s: the table's style;
        ''' a field's sheet place and cells, r2 a repeating table's last row as far as its rows go now; rules: the fill rules
        ''' that a change to it applies).
        ''' </summary>
        Public ReadOnly Property moTsNode As XmlElement
            Get
                Dim ts As XmlElement = moTpRoot.SelectSingleNode("ts")
                For Each f As XmlElement In ts.SelectNodes("t[@s!='1']/f")
                    f.SetAttribute("r2", CInt(f.GetAttribute("r1")) + FieldCells(f.ParentNode, f).Count - 1)
                Next
                Return ts
            End Get
        End Property

        ''' <summary>The fill rules' input variables as the session keeps them (BookData.InputVars: &lt;allInputVars&gt;&lt;InputVars id&gt;&lt;InputVar name&gt;); Nothing: none.</summary>
        Public ReadOnly Property moRulesInputsRoot As XmlElement
            Get
                If String.IsNullOrEmpty(m_data.InputVars) Then Return Nothing
                Dim d As New XmlDocument
                d.LoadXml(m_data.InputVars)
                Return d.DocumentElement
            End Get
        End Property

        ''' <summary>
        ''' Adds n blank rows to the repeating table titem (of moTsNode) below its row tagCount + 1, each a copy of that
        ''' row's cells without their values; the rows under them move down. Only rows ("r") are added: the template
        ''' model holds no column tables.
        ''' </summary>
        Public Sub expandForm(ByVal sequence As String, ByVal n As Long, ByVal tagCount As Integer, ByVal titem As XmlElement, ByVal p5 As Boolean)
            If sequence <> "r" Then Throw New NotSupportedException("column tables")
            Dim rows As ArrayList = moArrV(CInt(CType(titem.SelectSingleNode("f"), XmlElement).GetAttribute("sh")) - 1)
            Dim last As ArrayList = rows(tagCount + 1)
            For k As Integer = 1 To CInt(n)
                Dim row As New ArrayList
                For Each cell As Hashtable In last
                    Dim h As New Hashtable
                    If cell.ContainsKey("fid") Then h("fid") = cell("fid") : h("s") = cell("s") : h("v") = "" : h("txt") = ""
                    row.Add(h)
                Next
                rows.Insert(tagCount + 2, row)
            Next
        End Sub

    End Class

End Namespace
