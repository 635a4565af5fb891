' Declares enumerations named after Excel chart, validation, conditional-format and line-style
' constants. The Public ones can appear in the assembly's public signatures, while the Friend ones
' stay inside it. Several enums reuse the same large negative numbers, so a number alone does not
' show which enum it came from.
Imports ESWeb10.ESWeb10
Namespace Global.ESWeb10.Excel
Public Enum XlAxisGroup
    xlPrimary = 1
    xlSecondary = 2
End Enum

Friend Enum XlContainsOperator
    xlContains = 0
    xlDoesNotContain = 1
    xlBeginsWith = 2
    xlEndsWith = 3
End Enum

''' <summary>
''' Codes are not ordered by position, and three are large negatives, so code must compare named
''' members and never ranges.
''' </summary>
Public Enum XlDataLabelPosition
    xlLabelPositionAbove = 0
    xlLabelPositionBelow = 1
    xlLabelPositionBestFit = 5
    xlLabelPositionCenter = -4108
    xlLabelPositionCustom = 7
    xlLabelPositionInsideBase = 4
    xlLabelPositionInsideEnd = 3
    xlLabelPositionLeft = -4131
    xlLabelPositionMixed = 6
    xlLabelPositionOutsideEnd = 2
    xlLabelPositionRight = -4152
End Enum

''' <summary>
''' Listed out of numeric order: xlNotPlotted is 1, xlZero is 2 and xlInterpolated is 3.
''' </summary>
Public Enum XlDisplayBlanksAs
    xlInterpolated = 3
    xlNotPlotted = 1
    xlZero = 2
End Enum

Friend Enum XlDVAlertStyle
    xlValidAlertNone = 0
    xlValidAlertStop = 1
    xlValidAlertWarning = 2
    xlValidAlertInformation = 3
End Enum

Friend Enum XlDVType
    xlValidateInputOnly = 0
    xlValidateWholeNumber = 1
    xlValidateDecimal = 2
    xlValidateList = 3
    xlValidateDate = 4
    xlValidateTime = 5
    xlValidateTextLength = 6
    xlValidateCustom = 7
End Enum

Friend Enum XlFormatConditionOperator
    xlBetween = 1
    xlNotBetween = 2
    xlEqual = 3
    xlNotEqual = 4
    xlGreater = 5
    xlLess = 6
    xlGreaterEqual = 7
    xlLessEqual = 8
End Enum

''' <summary>
''' Values 7, 14 and 15 have no member, so a loop over 1 to 17 would meet undefined codes.
''' </summary>
Friend Enum XlFormatConditionType
    xlCellValue = 1
    xlExpression = 2
    xlColorScale = 3
    xlDatabar = 4
    xlTop10 = 5
    xlIconSets = 6
    xlUniqueValues = 8
    xlTextString = 9
    xlBlanksCondition = 10
    xlTimePeriod = 11
    xlAboveAverageCondition = 12
    xlNoBlanksCondition = 13
    xlErrorsCondition = 16
    xlNoErrorsCondition = 17
End Enum

''' <summary>
''' xlMedium is negative, so sorting by value does not rank line thickness.
''' </summary>
Public Enum XlBorderWeight
    xlHairline = 1
    xlThin = 2
    xlThick = 4
    xlMedium = -4138
End Enum

''' <summary>
''' xlAutomaticScale is -4105, the same number as xlMarkerStyleAutomatic.
''' </summary>
Public Enum XlCategoryType
    xlCategoryScale = 2
    xlAutomaticScale = -4105
    xlTimeScale = 3
End Enum

Public Enum XlChartGroupsType
    AreaGroups = 1
    BarGroups = 2
    ColumnGroups = 3
    DoughnutGroups = 4
    LineGroups = 5
    PieGroups = 6
End Enum

''' <summary>
''' The basic types keep small codes (xlArea 1, xlLine 4, xlPie 5, xlBubble 15), while the others
''' run from 51 to 112 or are negative, so no range test picks out one chart family.
''' </summary>
Public Enum XlChartType
    xlColumnClustered = 51
    xlColumnStacked = 52
    xlColumnStacked100 = 53
    xl3DColumnClustered = 54
    xl3DColumnStacked = 55
    xl3DColumnStacked100 = 56
    xl3DColumn = -4100
    xlCylinderColClustered = 92
    xlCylinderColStacked = 93
    xlCylinderColStacked100 = 94
    xlCylinderCol = 98
    xlConeColClustered = 99
    xlConeColStacked = 100
    xlConeColStacked100 = 101
    xlConeCol = 105
    xlPyramidColClustered = 106
    xlPyramidColStacked = 107
    xlPyramidColStacked100 = 108
    xlPyramidCol = 112
    xlLine = 4
    xlLineStacked = 63
    xlLineStacked100 = 64
    xlLineMarkers = 65
    xlLineMarkersStacked = 66
    ''' <summary>
    ''' The spelling is xlLIneMarkersStacked100. Visual Basic names are case-insensitive, so
    ''' xlLineMarkersStacked100 refers to the same member.
    ''' </summary>
    xlLIneMarkersStacked100 = 67
    xl3DLine = -4101
    xlPie = 5
    xl3Dpie = -4102
    xlPieOfPie = 68
    xlPieExploded = 69
    xl3DPieExploded = 70
    xlBarOfPie = 71
    xlBarClustered = 57
    xlBarStacked = 58
    xlBarStacked100 = 59
    xl3DBarClustered = 60
    xl3DBarStacked = 61
    xl3DBarStacked100 = 62
    xlCylinderBarClustered = 95
    xlCylinderBarStacked = 96
    xlCylinderBarStacked100 = 97
    xlConeBarClustered = 102
    xlConeBarStacked = 103
    xlConeBarStacked100 = 104
    xlPyramidBarClustered = 109
    xlPyramidBarStacked = 110
    xlPyramidBarStacked100 = 111
    xlArea = 1
    xlAreaStacked = 76
    xlAreaStacked100 = 77
    xl3DArea = -4098
    xl3DAreaStacked = 78
    xl3DAreaStacked100 = 79
    xlXYScatter = -4169
    xlXYScatterLines = 74
    xlXYScatterLinesNoMarkers = 75
    xlXYScatterSmooth = 72
    xlXYScatterSmoothNoMarkers = 73
    xlStockHLC = 88
    xlStockOHLC = 89
    xlStockVHLC = 90
    xlStockVOHLC = 91
    xlSurface = 83
    xlSurfaceWireframe = 84
    xlSurfaceTopView = 85
    xlSurfaceTopViewWireframe = 86
    xlDoughnut = -4120
    xlDoughnutExploded = 80
    xlBubble = 15
    xlBubble3DEffect = 87
    xlRadar = -4151
    xlRadarMarkers = 81
    xlRadarFilled = 82
End Enum

Friend Enum XlIMEMode
    xlIMEModeNoControl = 0
    xlIMEModeOn = 1
    xlIMEModeOff = 2
    xlIMEModeDisable = 3
    xlIMEModeHiragana = 4
    xlIMEModeKatakana = 5
    xlIMEModeKatakanaHalf = 6
    xlIMEModeAlphaFull = 7
    xlIMEModeAlpha = 8
    xlIMEModeHangulFull = 9
    xlIMEModeHangul = 10
End Enum

''' <summary>
''' xlDash, xlDot and xlLineStyleNone share -4115, -4118 and -4142 with the matching XlMarkerStyle
''' members; xlTickMarkNone also uses -4142.
''' </summary>
Public Enum XlLineStyle
    xlContinuous = 1
    xlDash = -4115
    xlDashDot = 4
    xlDashDotDot = 5
    xlDot = -4118
    xlDouble = -4119
    xlLineStyleNone = -4142
    xlSlantDashDot = 13
End Enum

Public Enum XlMarkerStyle
    xlMarkerStyleAutomatic = -4105
    xlMarkerStyleCircle = 8
    xlMarkerStyleDash = -4115
    xlMarkerStyleDiamond = 2
    xlMarkerStyleDot = -4118
    xlMarkerStyleNone = -4142
    xlMarkerStylePicture = -4147
    xlMarkerStylePlus = 9
    xlMarkerStyleSquare = 1
    xlMarkerStyleStar = 5
    xlMarkerStyleTriangle = 3
    xlMarkerStyleX = -4168
End Enum

Public Enum XlTickMark
    xlTickMarkInside = 2
    xlTickMarkOutside = 3
    xlTickMarkCross = 4
    xlTickMarkNone = -4142
End Enum

''' <summary>
''' Ordered neither by day nor by period length: xlTomorrow is 6 and xlThisMonth is 9.
''' </summary>
Friend Enum XlTimePeriods
    xlToday = 0
    xlYesterday = 1
    xlLast7Days = 2
    xlThisWeek = 3
    xlLastWeek = 4
    xlLastMonth = 5
    xlTomorrow = 6
    xlNextWeek = 7
    xlNextMonth = 8
    xlThisMonth = 9
End Enum

Public Enum XlTimeUnit
    xlDays = 0
    xlMonths = 1
    xlYears = 2
End Enum

End Namespace
