' Declares chart type codes, named after Office Web Components chart constants, for column, bar,
' line, pie, area, scatter, stock, doughnut, bubble and radar charts.
Option Explicit On
Imports ESWeb10.ESWeb10
Namespace Global.ESWeb10.Excel
''' <summary>
''' Members are grouped by chart family, not by value. The line types 6 to 11 interleave with their
''' marker forms, and values such as 12 to 17 and 20 have no member.
''' </summary>
Public Enum owcChartType
    chChartTypeColumnClustered = 0
    chChartTypeColumnStacked = 1
    chChartTypeColumnStacked100 = 2
    chChartTypeLine = 6
    chChartTypeLineStacked = 8
    chChartTypeLineStacked100 = 10
    chChartTypeLineMarkers = 7
    chChartTypeLineStackedMarkers = 9
    chChartTypeLineStacked100Markers = 11
    chChartTypePie = 18
    chChartTypePieExploded = 19
    chChartTypeBarClustered = 3
    chChartTypeBarStacked = 4
    chChartTypeBarStacked100 = 5
    chChartTypeArea = 29
    chChartTypeAreaStacked = 30
    chChartTypeAreaStacked100 = 31
    chChartTypeScatterMarkers = 21
    chChartTypeScatterLineMarkers = 24
    chChartTypeScatterLine = 25
    chChartTypeScatterSmoothLineMarkers = 22
    chChartTypeScatterSmoothLine = 23
    chChartTypeStockHLC = 39
    chChartTypeStockOHLC = 40
    chChartTypeDoughnut = 32
    chChartTypeDoughnutExploded = 33
    chChartTypeBubble = 27
    chChartTypeRadarLine = 34
    chChartTypeRadarLineMarkers = 35
End Enum
End Namespace
