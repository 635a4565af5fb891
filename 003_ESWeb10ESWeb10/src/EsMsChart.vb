Imports System.Drawing
Imports System.Xml

''' <summary>
''' The charts of an open workbook: the template's charts in its XML (&lt;charts&gt;&lt;chart i t sh name fileName ChartType
''' r1 c1 r2 c2&gt;&lt;series name c ChartType/&gt;: t the sheet's place in the book's cells, sh its number; the cells r1..r2,
''' c1..c2 hold the data, the first row the series' names, the first column the categories), drawn as PNG files in the
''' application's chart folder with System.Drawing.
''' </summary>
Public Module EsMsChart
    ''' <summary>The Excel chart type of a chart type code of the web form's chart menu (owcChInChartType); a column chart for an unknown code.</summary>
    Public Function owcType2xlType(ByVal chartType As Integer) As Integer
        Dim map As Integer() = {51, 57, 52, 58, 53, 59, 54, 51, 55, 52, 56, 53, 57, 4, 59, 76, 60, 77, 61, 5, 65, -4169, 66, 74, 67, 75,
            501, 51, 503, 1, 509, -4120, 515, 15, 524, 74, 526, 73, 801, 102, 802, 103, 803, 104, 807, 95, 808, 96, 809, 97,
            813, 109, 814, 110, 815, 111, 817, 99, 818, 100, 819, 101, 823, 92, 824, 93, 825, 94, 829, 106, 830, 107, 831, 108,
            833, -4101, 835, 78, 836, 79, 837, 60, 838, 61, 839, 62, 840, 54, 841, 55, 842, 56, 845, -4102, 1185, 63, 1186, 64}
        For i As Integer = 0 To map.Length - 1 Step 2
            If map(i) = chartType Then Return map(i + 1)
        Next
        Return 51
    End Function

    ''' <summary>Puts template tmp's charts into its XML root, each with a new image file in folder (and an empty WebContent/sts).</summary>
    Public Sub AddCharts(ByVal root As XmlElement, ByVal tmp As ESCore.ESTmp, ByVal folder As String)
        Dim d As XmlDocument = root.OwnerDocument
        If root.SelectSingleNode("WebContent/sts") Is Nothing Then root.SelectSingleNode("WebContent").AppendChild(d.CreateElement("sts"))
        Dim charts As XmlElement = root.AppendChild(d.CreateElement("charts"))
        For Each r As DataRow In tmp.GetCharts().Rows
            Dim sh As XmlElement = root.SelectSingleNode("WebContent/bk/sh[@no='" & r("sheet") & "']")
            If sh Is Nothing Then Continue For
            Dim e As XmlElement = charts.AppendChild(d.CreateElement("chart"))
            e.SetAttribute("i", r("id"))
            e.SetAttribute("t", CInt(sh.GetAttribute("i")) - 1)
            e.SetAttribute("sh", r("sheet"))
            e.SetAttribute("name", r("name"))
            e.SetAttribute("fileName", folder & Guid.NewGuid().ToString("N") & ".png")
            e.SetAttribute("ChartType", r("chartType"))
            For Each a As String In {"r1", "c1", "r2", "c2"}
                e.SetAttribute(a, r(a))
            Next
            For c As Integer = CInt(r("c1")) + 1 To CInt(r("c2"))
                Dim s As XmlElement = e.AppendChild(d.CreateElement("series"))
                s.SetAttribute("c", c)
                s.SetAttribute("ChartType", r("chartType"))
            Next
        Next
    End Sub

    ''' <summary>The chart-type menu under a chart: its codes (see owcType2xlType) go to getChart.aspx, which draws the chart again.</summary>
    Private Const ChartMenu As String = "<br /><select class=""chartType"" onchange=""esChart(this)""><option value="""">图表类型</option><option value=""54"">簇状柱形图</option>" &
        "<option value=""55"">堆积柱形图</option><option value=""56"">百分比堆积柱形图</option><option value=""51"">簇状条形图</option><option value=""52"">堆积条形图</option>" &
        "<option value=""57"">折线图</option><option value=""503"">面积图</option><option value=""59"">堆积面积图</option><option value=""61"">饼图</option>" &
        "<option value=""509"">圆环图</option><option value=""65"">散点图</option></select>"

    ''' <summary>
    ''' The images of the charts of sheet number sh of the open book k (each drawn from the book's cells when it has no file
    ''' yet), each in a block of its own with its chart-type menu under it.
    ''' </summary>
    Public Function ChartImgs(ByVal session As SessionState.HttpSessionState, ByVal k As String, ByVal sh As Integer) As String
        Dim bd As BookData = CType(session("bookDatas"), Hashtable)(k)
        Dim doc As New XmlDocument
        doc.LoadXml(PubWeb.Decrypt(bd.TpXml, PubWeb.esSec_op.Tpxml))
        Dim sb As New System.Text.StringBuilder
        For Each e As XmlElement In doc.DocumentElement.SelectNodes("charts/chart[@sh='" & sh & "']")
            If Not IO.File.Exists(e.GetAttribute("fileName")) Then ExprotOneChartImage(e, bd.ArrV, New ESFormat(doc.DocumentElement.SelectSingleNode("WebContent/sts")), doc.DocumentElement)
            sb.AppendFormat("<div><img class=""chart"" alt=""{0}"" src=""../chart/{1}"" />", HttpUtility.HtmlAttributeEncode(e.GetAttribute("name")), IO.Path.GetFileName(e.GetAttribute("fileName")))
            sb.Append(ChartMenu & "</div>")
        Next
        Return sb.ToString
    End Function

    ''' <summary>Draws chart eChart from the book's cells arrV into its file (PNG): columns, bars, lines, areas, pies and doughnuts, or points, stacked or to 100% as its type says.</summary>
    Public Sub ExprotOneChartImage(ByVal eChart As XmlElement, ByVal arrV As ArrayList, ByVal formatObj As ESFormat, ByVal tpRoot As XmlElement)
        Dim rows As ArrayList = arrV(CInt(eChart.GetAttribute("t")))
        Dim r1 As Integer = eChart.GetAttribute("r1"), r2 As Integer = eChart.GetAttribute("r2"), c1 As Integer = eChart.GetAttribute("c1")
        Dim cell = Function(r As Integer, c As Integer) As String
                       If r >= rows.Count OrElse c >= CType(rows(r), ArrayList).Count Then Return ""
                       Dim h As Hashtable = CType(rows(r), ArrayList)(c)
                       Return CStr(If(h.ContainsKey("v"), h("v"), PubWeb.getProp(h, "txt", "")))
                   End Function
        Dim cats As New List(Of String), series As New List(Of Double()), names As New List(Of String)
        For r As Integer = r1 + 1 To r2
            cats.Add(cell(r, c1))
        Next
        For Each s As XmlElement In eChart.SelectNodes("series")
            Dim c As Integer = s.GetAttribute("c")
            names.Add(cell(r1, c))
            series.Add(Enumerable.Range(r1 + 1, cats.Count).Select(Function(r) Val(cell(r, c))).ToArray)
        Next
        Dim t As Integer = eChart.GetAttribute("ChartType")
        Dim kind As String = If({5, -4102, -4120}.Contains(t), "pie", If({57, 58, 59, 60, 61, 62, 95, 96, 97, 102, 103, 104, 109, 110, 111}.Contains(t), "bar",
            If({4, 63, 64, 65, -4101}.Contains(t), "line", If({1, 76, 77, -4098, 78, 79}.Contains(t), "area", If({-4169, 72, 73, 74, 75, 15}.Contains(t), "xy", "col")))))
        Dim full As Boolean = {53, 59, 64, 77, 56, 62, 94, 97, 101, 104, 108, 111, 79}.Contains(t)
        Dim stacked As Boolean = full OrElse {52, 58, 63, 76, 55, 61, 93, 96, 100, 103, 107, 110, 78}.Contains(t)
        Dim colors As Color() = {Color.SteelBlue, Color.IndianRed, Color.OliveDrab, Color.MediumPurple, Color.Teal, Color.DarkOrange}
        Using bmp As New Bitmap(480, 320), g As Graphics = Graphics.FromImage(bmp), font As New Font(FontFamily.GenericSansSerif, 8)
            g.Clear(Color.White)
            g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            g.DrawString(eChart.GetAttribute("name"), font, Brushes.Black, 4, 2)
            Dim legend As List(Of String) = If(kind = "pie", cats, names)
            For i As Integer = 0 To legend.Count - 1
                g.FillRectangle(New SolidBrush(colors(i Mod colors.Length)), 380, 20 + i * 14, 10, 10)
                g.DrawString(legend(i), font, Brushes.Black, 394, 18 + i * 14)
            Next
            Dim area As New RectangleF(40, 20, 330, 270)
            If kind = "pie" AndAlso series.Count > 0 Then
                Dim total As Double = series(0).Sum(Function(v) Math.Abs(v)), start As Single = -90
                For i As Integer = 0 To cats.Count - 1
                    Dim sweep As Single = If(total = 0, 0, CSng(360 * Math.Abs(series(0)(i)) / total))
                    g.FillPie(New SolidBrush(colors(i Mod colors.Length)), 60, 30, 250, 250, start, sweep)
                    start += sweep
                Next
                If t = -4120 Then g.FillEllipse(Brushes.White, 125, 95, 120, 120)
            ElseIf cats.Count > 0 AndAlso series.Count > 0 Then
                ' The value of series j at category i as drawn: summed over the series below it when stacked, as a share when to 100%.
                Dim shown = Function(j As Integer, i As Integer) As Double
                                Dim v As Double = If(stacked, Enumerable.Range(0, j + 1).Sum(Function(x) series(x)(i)), series(j)(i))
                                Dim sum As Double = Enumerable.Range(0, series.Count).Sum(Function(x) series(x)(i))
                                Return If(full, If(sum = 0, 0, v / sum), v)
                            End Function
                Dim max As Double = 0, min As Double = 0
                For j As Integer = 0 To series.Count - 1
                    For i As Integer = 0 To cats.Count - 1
                        max = Math.Max(max, shown(j, i)) : min = Math.Min(min, shown(j, i))
                    Next
                Next
                If max = min Then max = min + 1
                Dim across As Boolean = kind = "bar"
                Dim len As Single = If(across, area.Width, area.Height), slot As Single = If(across, area.Height, area.Width) / cats.Count
                Dim pos = Function(v As Double) CSng(len * (v - min) / (max - min))
                g.DrawString(formatObj.Text(eChart.GetAttribute("st"), max), font, Brushes.Gray, 0, 20)
                g.DrawString(formatObj.Text(eChart.GetAttribute("st"), min), font, Brushes.Gray, 0, area.Bottom - 10)
                For i As Integer = 0 To cats.Count - 1
                    g.DrawString(cats(i), font, Brushes.Black, If(across, 0, area.Left + i * slot), If(across, area.Top + i * slot, area.Bottom + 2))
                Next
                For j As Integer = series.Count - 1 To 0 Step -1
                    Dim brush As New SolidBrush(colors(j Mod colors.Length)), pts As New List(Of PointF)
                    For i As Integer = 0 To cats.Count - 1
                        Dim a As Single = pos(shown(j, i)), z As Single = pos(0)
                        If kind = "col" OrElse kind = "bar" Then
                            Dim w As Single = slot * 0.8F / If(stacked, 1, series.Count), o As Single = i * slot + slot * 0.1F + If(stacked, 0, j * w)
                            If across Then g.FillRectangle(brush, area.Left + Math.Min(a, z), area.Top + o, Math.Abs(a - z), w) Else g.FillRectangle(brush, area.Left + o, area.Bottom - Math.Max(a, z), w, Math.Abs(a - z))
                        Else
                            pts.Add(New PointF(area.Left + i * slot + slot / 2, area.Bottom - a))
                        End If
                    Next
                    If kind = "area" Then
                        pts.Insert(0, New PointF(pts(0).X, area.Bottom - pos(0))) : pts.Add(New PointF(pts.Last.X, area.Bottom - pos(0)))
                        g.FillPolygon(brush, pts.ToArray)
                    ElseIf kind = "line" AndAlso pts.Count > 1 OrElse kind = "xy" AndAlso t <> -4169 AndAlso pts.Count > 1 Then
                        g.DrawLines(New Pen(brush.Color, 2), pts.ToArray)
                    End If
                    If kind = "xy" OrElse t = 65 Then pts.ForEach(Sub(p) g.FillEllipse(brush, p.X - 3, p.Y - 3, 6, 6))
                Next
                g.DrawLine(Pens.Black, area.Left, area.Top, area.Left, area.Bottom)
                g.DrawLine(Pens.Black, area.Left, area.Bottom, area.Right, area.Bottom)
            End If
            bmp.Save(eChart.GetAttribute("fileName"), Imaging.ImageFormat.Png)
        End Using
    End Sub
End Module
