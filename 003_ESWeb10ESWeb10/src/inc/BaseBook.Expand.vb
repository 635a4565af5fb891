Imports System.Xml

Namespace inc
    ''' <summary>The open workbook's table regions, its repeating tables' growth, and its formula cells.</summary>
    Partial Public Class BaseBook
        ''' <summary>
        ''' The template's table regions: &lt;ts&gt;&lt;t i s&gt;&lt;f sh r1 r2 c1 c2/&gt; (s: the table's style; sh: the 1-based
        ''' place of its sheet in moArrV; r1..r2, c1..c2: the cells of its fields, a repeating table's rows as far as
        ''' they go now).
        ''' </summary>
        Public ReadOnly Property moTsNode As XmlElement
            Get
                Dim d As New XmlDocument
                Dim ts As XmlElement = d.AppendChild(d.CreateElement("ts"))
                For Each t As XmlElement In moTpRoot.SelectNodes("t")
                    Dim flds As List(Of XmlElement) = t.SelectNodes("f").Cast(Of XmlElement).ToList
                    If flds.Count = 0 Then Continue For
                    Dim te As XmlElement = ts.AppendChild(d.CreateElement("t"))
                    te.SetAttribute("i", t.GetAttribute("i"))
                    te.SetAttribute("s", t.GetAttribute("style"))
                    Dim fe As XmlElement = te.AppendChild(d.CreateElement("f"))
                    Dim r1 As Integer = flds.Min(Function(f) CInt(f.GetAttribute("r")))
                    fe.SetAttribute("sh", SheetIndex(t) + 1)
                    fe.SetAttribute("r1", r1)
                    fe.SetAttribute("r2", r1 + flds.Max(Function(f) FieldCells(t, f).Count) - 1)
                    fe.SetAttribute("c1", flds.Min(Function(f) CInt(f.GetAttribute("c"))))
                    fe.SetAttribute("c2", flds.Max(Function(f) CInt(f.GetAttribute("c"))))
                Next
                Return ts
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
