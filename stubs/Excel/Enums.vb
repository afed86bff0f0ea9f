' Stand-in for Excel (Microsoft.Office.Interop.Excel), a host program these machines lack: the
' enumerations the program uses, with Excel's values (plus the few a caller needs to stage a workbook).
Namespace Microsoft.Office.Interop.Excel

    ''' <summary>
    ''' Each enumeration holds only some of Excel's members, so a member of Excel's enumeration that
    ''' is not listed here fails to compile against this stub rather than giving Excel's value.
    ''' </summary>
    Public Enum Constants
        xlSolid = 1
        xlCenterAcrossSelection = 7
        xlCenter = -4108
        xlLeft = -4131
        xlNone = -4142
    End Enum

    Public Enum XlAboveBelow
        xlAboveAverage = 0
        xlBelowAverage = 1
    End Enum

    Public Enum XlAutoFilterOperator
        xlAnd = 1
        xlOr = 2
    End Enum

    Public Enum XlAxisGroup
        xlPrimary = 1
        xlSecondary = 2
    End Enum

    Public Enum XlAxisType
        xlCategory = 1
        xlValue = 2
    End Enum

    Public Enum XlBorderWeight
        xlThin = 2
        xlMedium = -4138
        xlThick = 4
    End Enum

    Public Enum XlBordersIndex
        xlDiagonalDown = 5
        xlDiagonalUp = 6
        xlEdgeLeft = 7
        xlEdgeTop = 8
        xlEdgeBottom = 9
        xlEdgeRight = 10
        xlInsideVertical = 11
        xlInsideHorizontal = 12
    End Enum

    Public Enum XlChartElementPosition
        xlChartElementPositionAutomatic = -4105
        xlChartElementPositionCustom = -4114
    End Enum

    Public Enum XlChartType
        xlLine = 4
        xlPie = 5
        xlColumnClustered = 51
        xlColumnStacked = 52
        xl3DColumnClustered = 54
        xlBarClustered = 57
        xlBarStacked = 58
        xlBarStacked100 = 59
        xl3DBarStacked = 61
        xl3DBarStacked100 = 62
        xlTreemap = 117
        xlDoughnut = -4120
    End Enum

    Public Enum XlColorIndex
        xlColorIndexNone = -4142
    End Enum

    Public Enum XlConditionValueTypes
        xlConditionValueLowestValue = 1
        xlConditionValueHighestValue = 2
        xlConditionValuePercentile = 5
    End Enum

    Public Enum XlDataLabelPosition
        xlLabelPositionOutsideEnd = 2
        xlLabelPositionInsideEnd = 3
        xlLabelPositionBestFit = 5
        xlLabelPositionRight = -4152
    End Enum

    Public Enum XlDataLabelsType
        xlDataLabelsShowValue = 2
        xlDataLabelsShowPercent = 3
    End Enum

    Public Enum XlFormatConditionOperator
        xlLess = 6
    End Enum

    Public Enum XlFormatConditionType
        xlCellValue = 1
        xlExpression = 2
        xlIconSets = 6
    End Enum

    Public Enum XlHAlign
        xlHAlignGeneral = 1
        xlHAlignCenter = -4108
        xlHAlignLeft = -4131
        xlHAlignRight = -4152
    End Enum

    Public Enum XlIconSet
        xl3Arrows = 1
        xl3Flags = 3
    End Enum

    Public Enum XlLegendPosition
        xlLegendPositionBottom = -4107
        xlLegendPositionLeft = -4131
        xlLegendPositionRight = -4152
        xlLegendPositionTop = -4160
    End Enum

    Public Enum XlLineStyle
        xlContinuous = 1
        xlDot = -4118
        xlDouble = -4119
        xlLineStyleNone = -4142
    End Enum

    Public Enum XlOrientation
        xlHorizontal = -4128
    End Enum

    Public Enum XlPageOrientation
        xlPortrait = 1
        xlLandscape = 2
    End Enum

    Public Enum XlPaperSize
        xlPaperA4 = 9
    End Enum

    ''' <summary>xlSolid is not in Excel's XlPattern (it is Constants.xlSolid = xlPatternSolid = 1); the code uses it here.</summary>
    Public Enum XlPattern
        xlSolid = 1
        xlPatternNone = -4142
    End Enum

    Public Enum XlReferenceStyle
        xlA1 = 1
    End Enum

    Public Enum XlRowCol
        xlRows = 1
        xlColumns = 2
    End Enum

    Public Enum XlSheetType
        xlWorksheet = -4167
        xlChart = -4109
    End Enum

    Public Enum XlSortOn
        xlSortOnValues = 0
    End Enum

    Public Enum XlSortOrder
        xlAscending = 1
        xlDescending = 2
    End Enum

    Public Enum XlSparkScale
        xlSparkScaleGroup = 1
        xlSparkScaleSingle = 2
        xlSparkScaleCustom = 3
    End Enum

    Public Enum XlSparkType
        xlSparkLine = 1
        xlSparkColumn = 2
    End Enum

    Public Enum XlTrendlineType
        xlLinear = -4132
    End Enum

    Public Enum XlVAlign
        xlVAlignCenter = -4108
    End Enum

    Public Enum XlWindowView
        xlNormalView = 1
        xlPageBreakPreview = 2
    End Enum

    Public Enum XlYesNoGuess
        xlGuess = 0
        xlYes = 1
        xlNo = 2
    End Enum

End Namespace
