Imports System.Text.RegularExpressions
Imports System.Xml

Namespace inc
    ''' <summary>The open workbook's formula cells: fields whose template cell carries a formula (f@fx).</summary>
    Partial Public Class BaseBook
        Private m_formulaCells As Hashtable
        ''' <summary>The cells that the last calculation changed, each {t, r, c, v}.</summary>
        Public ReadOnly ArrVResult As New ArrayList
        ''' <summary>The formats and validations that the calculation sets on cells; the template model holds neither.</summary>
        Public ReadOnly mhResult As New Hashtable
        ''' <summary>Finds the formula cells that changed cells feed.</summary>
        Public ReadOnly moCalculator As New BookCalculator

        ''' <summary>The template's conditional formats and data validations: it holds none.</summary>
        Public ReadOnly Property moFcsAllRoot As XmlElement
            Get
                Return Nothing
            End Get
        End Property
        Public ReadOnly Property moDvsAllRoot As XmlElement
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>The formula cells, "t_r_c" → FormulaCell (its formula and the keys of the cells it reads).</summary>
        Public ReadOnly Property mhFormulaCells As Hashtable
            Get
                If m_formulaCells IsNot Nothing Then Return m_formulaCells
                m_formulaCells = New Hashtable
                For Each t As XmlElement In moTpRoot.SelectNodes("t[f/@fx]")
                    For Each f As XmlElement In t.SelectNodes("f[@fx]")
                        Dim fx As String = f.GetAttribute("fx"), cells As List(Of Hashtable) = FieldCells(t, f)
                        For n As Integer = 0 To cells.Count - 1
                            Dim fc As New FormulaCell With {.Table = t, .Field = f, .Row = n}
                            For Each m As Match In Regex.Matches(fx, "F(\d+)")
                                Dim src As XmlElement = moTpRoot.SelectSingleNode("t/f[@i='" & m.Groups(1).Value & "']")
                                Dim st As XmlElement = src.ParentNode
                                For k As Integer = 0 To FieldCells(st, src).Count - 1
                                    fc.Inputs.Add(SheetIndex(st) & "_" & (CInt(src.GetAttribute("r")) + k) & "_" & src.GetAttribute("c"))
                                Next
                            Next
                            m_formulaCells(SheetIndex(t) & "_" & (CInt(f.GetAttribute("r")) + n) & "_" & f.GetAttribute("c")) = fc
                        Next
                    Next
                Next
                Return m_formulaCells
            End Get
        End Property

        Public ReadOnly Property NeedCalFormulas As Boolean
            Get
                Return moCalculator.NeedCal.Count > 0
            End Get
        End Property

        ''' <summary>
        ''' Calculates the formula cells that moCalculator found: SUM(F&lt;id&gt;) is the total of the field's numbers, F&lt;id&gt;
        ''' the field's value in the cell's row (its first cell when it has no such row); each result goes into its cell
        ''' and into ArrVResult.
        ''' </summary>
        Public Sub CalFormulas()
            For Each key As String In moCalculator.NeedCal
                Dim fc As FormulaCell = mhFormulaCells(key)
                Dim values = Function(id As String) As List(Of Hashtable)
                                 Dim src As XmlElement = moTpRoot.SelectSingleNode("t/f[@i='" & id & "']")
                                 Return FieldCells(src.ParentNode, src)
                             End Function
                Dim expr As String = Regex.Replace(fc.Field.GetAttribute("fx"), "SUM\(F(\d+)\)", Function(m) values(m.Groups(1).Value).Sum(Function(x) Val(CStr(PubWeb.getProp(x, "v", "")))).ToString(Globalization.CultureInfo.InvariantCulture), RegexOptions.IgnoreCase)
                expr = Regex.Replace(expr, "F(\d+)", Function(m)
                                                         Dim cells As List(Of Hashtable) = values(m.Groups(1).Value)
                                                         Return Val(CStr(PubWeb.getProp(cells(If(fc.Row < cells.Count, fc.Row, 0)), "v", ""))).ToString(Globalization.CultureInfo.InvariantCulture)
                                                     End Function)
                Dim v As String = Convert.ToString(New DataTable().Compute(expr, ""), Globalization.CultureInfo.InvariantCulture)
                Dim p() As String = key.Split("_"c)
                Dim cell As Hashtable = CType(CType(moArrV(CInt(p(0))), ArrayList)(CInt(p(1))), ArrayList)(CInt(p(2)))
                cell("v") = v : cell("txt") = v
                ArrVResult.Add(New Hashtable From {{"t", CInt(p(0))}, {"r", CInt(p(1))}, {"c", CInt(p(2))}, {"v", v}})
            Next
            moCalculator.NeedCal.Clear()
        End Sub
    End Class

    ''' <summary>A formula cell of a book: its table, field and row (0: the field's first cell), and the cells it reads.</summary>
    Public Class FormulaCell
        Public Table, Field As XmlElement
        Public Row As Integer
        Public ReadOnly Inputs As New List(Of String)
    End Class

    ''' <summary>Which formula cells of a book need calculating after some of its cells changed.</summary>
    Public Class BookCalculator
        ''' <summary>The keys ("t_r_c") of the formula cells to calculate.</summary>
        Public ReadOnly NeedCal As New List(Of String)

        ''' <summary>Adds the formula cells that read one of cells ({t, r, c}: t the 0-based sheet).</summary>
        Public Sub getNeedCalCellsByArrParam(ByVal cells As ArrayList, ByVal formulaCells As Hashtable)
            If cells Is Nothing Then Return
            For Each one As Hashtable In cells
                getNeedCalCellsByParam(CInt(one("t")) + 1, CInt(one("r")), CInt(one("c")), formulaCells)
            Next
        End Sub

        ''' <summary>Adds the formula cells that read the cell (sh: the 1-based sheet, r, c).</summary>
        Public Sub getNeedCalCellsByParam(ByVal sh As Integer, ByVal r As Integer, ByVal c As Integer, ByVal formulaCells As Hashtable)
            Dim key As String = (sh - 1) & "_" & r & "_" & c
            For Each fc As DictionaryEntry In formulaCells
                If CType(fc.Value, FormulaCell).Inputs.Contains(key) AndAlso Not NeedCal.Contains(fc.Key) Then NeedCal.Add(fc.Key)
            Next
        End Sub

        ' Conditional formats and data validations: the template model holds none (BaseBook.moFcsAllRoot and
        ' moDvsAllRoot are Nothing), so requestCal never reaches these.
        Public Sub getFmtConditionByParam(ByVal root As XmlElement, ByVal sh As Integer, ByVal r As Integer, ByVal c As Integer, ByVal fcs As Hashtable)
            Throw New NotSupportedException("conditional formats")
        End Sub
        Public Sub appFmtCondition(ByVal fcs As Hashtable, ByVal result As Hashtable)
            Throw New NotSupportedException("conditional formats")
        End Sub
        Public Sub getDataValidationByParam(ByVal root As XmlElement, ByVal sh As Integer, ByVal r As Integer, ByVal c As Integer, ByVal result As Hashtable)
            Throw New NotSupportedException("data validations")
        End Sub
        Public Sub appDataValidation(ByVal result As Hashtable, ByVal mhResult As Hashtable)
            Throw New NotSupportedException("data validations")
        End Sub
    End Class
End Namespace
