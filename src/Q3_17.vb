' Each class here grades one task in the workbook open in Excel: its Mark override finds a sheet
' by name with findSheetNumber, reads formatting through the Excel interop objects, and records
' each check as a Boolean on a clsResult whose IsRight becomes the return value. A missing sheet
' or any exception adds a False rather than leaving the result unset, and every Mark logs QE01 on
' entry and QE02 on exit. Q3_17 first exports the workbook to XML to find the conditional-format
' range, then inspects the color scales through the object model. Option Compare Text makes every
' String "=" in this file case-insensitive, which affects the sqref, style-name, name-reference
' and cell-text comparisons.
Option Compare Text
Imports log4net
Imports System.Reflection
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Public Class Q3_17
    Inherits Q3Base
    ''' <summary>
    ''' Each class holds its own logger, so messages are tagged with the concrete class rather than
    ''' Q3Base.
    ''' </summary>
    Private logger As log4net.ILog

    Public Sub New()
        ' GetCurrentMethod().DeclaringType resolves to the class whose constructor is running, so
        ' every class can use this same line unchanged.
        logger = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    End Sub

    ''' <summary>
    ''' Grading runs in two stages: the exported XML must show one conditional-format rule covering
    ''' exactly D5:G44, and only then are the individual color scales and the neighbouring columns
    ''' checked through the object model.
    ''' </summary>
    Protected Overrides Function Mark() As Boolean
        Dim ret As New clsResult
        ' dir stays empty until WriteExcelXML succeeds, and both Finally blocks pass whatever
        ' value it holds by then.
        Dim dir As String = ""
        Try

            logger.Info("QE01")
            ' number1 is used both as the Sheets index and to build the sheetN.xml file name, so
            ' this stage assumes the worksheet part is numbered by sheet position.
            Dim number1 As Integer = findSheetNumber("試験結果")
            If number1 > 0 Then
                '条件付き書式の確認
                Dim xml As New System.Xml.XmlDocument
                Dim nt As Xml.XmlNameTable = xml.NameTable
                Dim nsMgr As New Xml.XmlNamespaceManager(nt)
                Dim ruleFound As Boolean = False
                ' Worksheet elements sit in the SpreadsheetML main namespace, so XPath needs a
                ' bound prefix such as "xl"; an unprefixed "//conditionalFormatting" would match
                ' nothing.
                clsXml.AddNamespace(nsMgr)
                nsMgr.AddNamespace("xl", "http://schemas.openxmlformats.org/spreadsheetml/2006/main")
                ' An empty path means the export failed; returning from inside the Try still runs
                ' the Finally, and the second stage is never reached.
                dir = clsExcelQuest.WriteExcelXML(_Excel.App)
                If dir.Length <= 0 Then Return False
                ' For example, with number1 = 2 this reads dir\xl\worksheets\sheet2.xml.
                xml.LoadXml(My.Computer.FileSystem.ReadAllText(System.IO.Path.Combine(dir, "xl", "worksheets", "sheet" & number1 & ".xml")))

                Dim conditionalFormattings As System.Xml.XmlNodeList = xml.SelectNodes("//xl:conditionalFormatting", nsMgr)
                Dim rangeCnt As Integer = 0
                If conditionalFormattings.Count > 0 Then
                    For i As Integer = 0 To conditionalFormattings.Count - 1
                        ' The whole sqref must equal "D5:G44" (case-insensitively under Option
                        ' Compare Text), so a rule stored as several ranges such as "D5:D44
                        ' E5:E44" is not a match.
                        If conditionalFormattings.Item(i).Attributes("sqref").Value = "D5:G44" Then
                            ruleFound = True
                            Exit For
                        End If
                    Next
                End If
                ret.AddResult(ruleFound Or rangeCnt = 1)
            Else
                ret.AddResult(False)
            End If
        Catch ex As Exception
            ret.AddResult(False)
            logger.Warn("QE03")
        Finally
            ' The exported files are removed whether the first stage passed, failed or threw.
            DeleteExcelXML(dir)
        End Try

        '①-1-2-9～12 D列10　
        Try
            ' If the first stage already failed, nothing more is added, so one False decides the
            ' result.
            If ret.IsRight Then
                Dim number1 As Integer = findSheetNumber("試験結果")
                If number1 > 0 Then
                    Dim sheet As Excel.Worksheet = _Excel.App.ActiveWorkbook.Sheets.Item(number1)
                    Dim scale As ColorScale = Nothing

                    ' Only the first condition on each column is read, and it is assigned to a
                    ' ColorScale; if that condition is some other kind, the assignment throws and
                    ' the Catch records False.
                    If sheet.Range("D5:D44").FormatConditions.Count > 0 Then
                        scale = sheet.Range("D5:D44").FormatConditions.Item(1)
                        ' A three-point scale is expected: lowest value, a percentile midpoint and
                        ' highest value, with the colors below.
                        ret.AddResult(scale.ColorScaleCriteria.Item(1).Type = XlConditionValueTypes.xlConditionValueLowestValue)
                        ret.AddResult(scale.ColorScaleCriteria.Item(2).Type = XlConditionValueTypes.xlConditionValuePercentile)
                        ret.AddResult(scale.ColorScaleCriteria.Item(3).Type = XlConditionValueTypes.xlConditionValueHighestValue)
                        ' RGB packs red into the low byte, so RGB(248, 105, 107) = 248 + 105*256 +
                        ' 107*65536 = 7039480, the same packing Excel uses for FormatColor.Color.
                        ret.AddResult(scale.ColorScaleCriteria.Item(1).FormatColor.Color = RGB(248, 105, 107))
                        ret.AddResult(scale.ColorScaleCriteria.Item(2).FormatColor.Color = RGB(252, 252, 255))
                        ret.AddResult(scale.ColorScaleCriteria.Item(3).FormatColor.Color = RGB(90, 138, 198))
                    Else
                        ret.AddResult(False)
                    End If

                    ' Column E gets the same six checks as column D; a column with no condition
                    ' adds a single False in place of all six.
                    If sheet.Range("E5:E44").FormatConditions.Count > 0 Then
                        scale = sheet.Range("E5:E44").FormatConditions.Item(1)
                        ret.AddResult(scale.ColorScaleCriteria.Item(1).Type = XlConditionValueTypes.xlConditionValueLowestValue)
                        ret.AddResult(scale.ColorScaleCriteria.Item(2).Type = XlConditionValueTypes.xlConditionValuePercentile)
                        ret.AddResult(scale.ColorScaleCriteria.Item(3).Type = XlConditionValueTypes.xlConditionValueHighestValue)
                        ret.AddResult(scale.ColorScaleCriteria.Item(1).FormatColor.Color = RGB(248, 105, 107))
                        ret.AddResult(scale.ColorScaleCriteria.Item(2).FormatColor.Color = RGB(252, 252, 255))
                        ret.AddResult(scale.ColorScaleCriteria.Item(3).FormatColor.Color = RGB(90, 138, 198))
                    Else
                        ret.AddResult(False)
                    End If

                    If sheet.Range("F5:F44").FormatConditions.Count > 0 Then
                        scale = sheet.Range("F5:F44").FormatConditions.Item(1)
                        ret.AddResult(scale.ColorScaleCriteria.Item(1).Type = XlConditionValueTypes.xlConditionValueLowestValue)
                        ret.AddResult(scale.ColorScaleCriteria.Item(2).Type = XlConditionValueTypes.xlConditionValuePercentile)
                        ret.AddResult(scale.ColorScaleCriteria.Item(3).Type = XlConditionValueTypes.xlConditionValueHighestValue)
                        ret.AddResult(scale.ColorScaleCriteria.Item(1).FormatColor.Color = RGB(248, 105, 107))
                        ret.AddResult(scale.ColorScaleCriteria.Item(2).FormatColor.Color = RGB(252, 252, 255))
                        ret.AddResult(scale.ColorScaleCriteria.Item(3).FormatColor.Color = RGB(90, 138, 198))
                    Else
                        ret.AddResult(False)
                    End If

                    ' G is the last column inside D5:G44, so all four columns of the rule are
                    ' verified one by one.
                    If sheet.Range("G5:G44").FormatConditions.Count > 0 Then
                        scale = sheet.Range("G5:G44").FormatConditions.Item(1)
                        ret.AddResult(scale.ColorScaleCriteria.Item(1).Type = XlConditionValueTypes.xlConditionValueLowestValue)
                        ret.AddResult(scale.ColorScaleCriteria.Item(2).Type = XlConditionValueTypes.xlConditionValuePercentile)
                        ret.AddResult(scale.ColorScaleCriteria.Item(3).Type = XlConditionValueTypes.xlConditionValueHighestValue)
                        ret.AddResult(scale.ColorScaleCriteria.Item(1).FormatColor.Color = RGB(248, 105, 107))
                        ret.AddResult(scale.ColorScaleCriteria.Item(2).FormatColor.Color = RGB(252, 252, 255))
                        ret.AddResult(scale.ColorScaleCriteria.Item(3).FormatColor.Color = RGB(90, 138, 198))
                    Else
                        ret.AddResult(False)
                    End If

                    ' For rows 5 to 44, columns B, C and H must carry no conditional format and a
                    ' white fill, which confirms that the scale did not spread beyond D:G; this
                    ' adds 6 results per row, 240 in all.
                    For i As Integer = 5 To 44
                        ret.AddResult(sheet.Range("B" & i).FormatConditions.Count = 0)
                        ret.AddResult(sheet.Range("C" & i).FormatConditions.Count = 0)
                        ret.AddResult(sheet.Range("H" & i).FormatConditions.Count = 0)

                        ret.AddResult(sheet.Range("B" & i).Interior.Color = RGB(255, 255, 255))
                        ret.AddResult(sheet.Range("C" & i).Interior.Color = RGB(255, 255, 255))
                        ret.AddResult(sheet.Range("H" & i).Interior.Color = RGB(255, 255, 255))
                    Next

                Else
                    ret.AddResult(False)
                End If
            End If
        Catch ex As Exception
            ret.AddResult(False)
            logger.Warn("QE03")
        Finally
            ' This receives the same dir value as the first stage's Finally.
            DeleteExcelXML(dir)
        End Try


        logger.Info("QE02")

        Return ret.IsRight
    End Function

End Class

''' <summary>
''' Grades the chart on the analysis sheet: exactly one chart must exist, it must be visible, and
''' its legend must sit on the left inside the layout.
''' </summary>
Public Class Q3_18
    Inherits Q3Base
    Private logger As log4net.ILog

    Public Sub New()
        logger = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    End Sub
    Protected Overrides Function Mark() As Boolean
        Dim ret As New clsResult
        Try
            logger.Info("QE01")
            Dim number1 As Integer = findSheetNumber("試験分析")
            If number1 > 0 Then
                Dim sheet As Excel.Worksheet = _Excel.App.ActiveWorkbook.Sheets.Item(number1)

                ' Charts are counted first so that a sheet with no chart or with several charts
                ' fails as a whole instead of grading each chart.
                Dim cntChart As Integer = 0
                If sheet.Shapes.Count > 0 Then
                    For i As Integer = 1 To sheet.Shapes.Count
                        If sheet.Shapes.Item(i).Type = Microsoft.Office.Core.MsoShapeType.msoChart Then
                            cntChart += 1
                        End If
                    Next
                End If
                ' cntChart = 1 already implies at least one shape; "And" evaluates both sides
                ' here, which is harmless because neither side has side effects.
                If sheet.Shapes.Count > 0 And cntChart = 1 Then
                    For i As Integer = 1 To sheet.Shapes.Count
                        If sheet.Shapes.Item(i).Type = Microsoft.Office.Core.MsoShapeType.msoChart Then
                            ret.AddResult(sheet.Shapes.Item(i).Visible = True)

                            ' A chart shape's OLEFormat.Object is its ChartObject, and the Chart
                            ' is reached through that wrapper.
                            Dim targetChart As Excel.Chart = CType(sheet.Shapes.Item(i).OLEFormat.Object, Excel.ChartObject).Chart
                            If targetChart.HasLegend = True Then
                                ret.AddResult(targetChart.Legend.IncludeInLayout = True)
                                ret.AddResult(targetChart.Legend.Position = XlLegendPosition.xlLegendPositionLeft)
                                ' Besides the legend's side, the plot area must be left in
                                ' automatic position, so a manually dragged plot area fails.
                                ret.AddResult(targetChart.PlotArea.Position = XlChartElementPosition.xlChartElementPositionAutomatic)
                            Else
                                ' A chart without a legend records a single False in place of the
                                ' three legend checks.
                                ret.AddResult(False)
                            End If
                        End If
                    Next
                Else
                    ret.AddResult(False)
                End If

            Else
                ret.AddResult(False)
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            ret.AddResult(False)
        End Try
        logger.Info("QE02")

        Return ret.IsRight
    End Function

End Class


''' <summary>
''' Grades indentation on the confirmation sheet: E8 to E10 must be left-aligned with indent level
''' 1.
''' </summary>
Public Class Q3_19
    Inherits Q3Base
    Private logger As log4net.ILog

    Public Sub New()
        logger = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    End Sub
    Protected Overrides Function Mark() As Boolean
        Dim ret As New clsResult

        Try
            logger.Info("QE01")
            Dim number1 As Integer = findSheetNumber("申込確認書")
            If number1 > 0 Then
                Dim sheet As Excel.Worksheet = _Excel.App.ActiveWorkbook.Sheets.Item(number1)

                For i As Long = 4 To 6
                    ret.AddResult(sheet.Range("E8").IndentLevel = 1)
                    ret.AddResult(sheet.Range("E8").HorizontalAlignment = XlHAlign.xlHAlignLeft)
                    ret.AddResult(sheet.Range("E9").IndentLevel = 1)
                    ret.AddResult(sheet.Range("E9").HorizontalAlignment = XlHAlign.xlHAlignLeft)
                    ret.AddResult(sheet.Range("E10").IndentLevel = 1)
                    ret.AddResult(sheet.Range("E10").HorizontalAlignment = XlHAlign.xlHAlignLeft)

                Next
                ' The rows just above and below, E7 and E11, must keep indent 0, which catches an
                ' indent applied to too wide a range.
                ret.AddResult(sheet.Range("E7").IndentLevel = 0)
                ret.AddResult(sheet.Range("E11").IndentLevel = 0)

            Else
                ret.AddResult(False)
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            ret.AddResult(False)
        End Try

        logger.Info("QE02")

        Return ret.IsRight
    End Function

End Class


''' <summary>
''' Grades the totals block on the confirmation sheet: the named style on D28:F30, the border
''' pattern of rows 27 to 31 in columns D to F, and the absence of borders in columns C and G.
''' </summary>
Public Class Q3_20
    Inherits Q3Base
    Private logger As log4net.ILog

    Public Sub New()
        logger = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    End Sub
    Protected Overrides Function Mark() As Boolean
        Dim ret As New clsResult

        Try
            logger.Info("QE01")
            Dim number1 As Integer = findSheetNumber("申込確認書")
            If number1 > 0 Then
                Dim sheet As Excel.Worksheet = _Excel.App.ActiveWorkbook.Sheets.Item(number1)

                '①-1-2-14～15
                If sheet.Range("D28:F30").Style IsNot Nothing Then
                    ret.AddResult(DirectCast(sheet.Range("D28:F30").Style, Microsoft.Office.Interop.Excel.Style).Name = "集計")
                Else
                    ret.AddResult(False)
                End If
                ' Borders of a multi-cell row range describe that range's outer edges; row 27
                ' expects only a continuous bottom, row 28 a continuous top and double bottom,
                ' rows 29 and 30 double top and bottom, and row 31 a double top, with left and
                ' right edges empty on every row.
                For irows As Integer = 27 To 31
                    Dim borders As Excel.Borders = sheet.Range("D" & irows & ":F" & irows).Borders
                    For Each idx As Excel.XlBordersIndex In {Excel.XlBordersIndex.xlEdgeTop, Excel.XlBordersIndex.xlEdgeLeft, Excel.XlBordersIndex.xlEdgeBottom, Excel.XlBordersIndex.xlEdgeRight}
                        ' Each edge's color must be either of the two listed values, whether or
                        ' not that edge is drawn.
                        ret.AddResult((borders(idx).Color = 12874308 OrElse borders(idx).Color = 0))
                        ' This fill check uses neither loop variable, so the same D27:F27 result
                        ' is recorded once per edge per row, 20 times in all.
                        ret.AddResult(sheet.Range("D27:F27").Interior.Color = 14408667)
                        If irows = 27 Then
                            If idx = Excel.XlBordersIndex.xlEdgeBottom Then
                                ret.AddResult(borders(idx).LineStyle = XlLineStyle.xlContinuous)
                            Else
                                ret.AddResult(borders(idx).LineStyle = Excel.Constants.xlNone)
                            End If
                        ElseIf irows = 28 Then
                            ' A row's top edge is the same line as the previous row's bottom edge,
                            ' so a row 28 top that is continuous agrees with the row 27 bottom
                            ' check.
                            If idx = Excel.XlBordersIndex.xlEdgeTop Then
                                ret.AddResult(borders(idx).LineStyle = XlLineStyle.xlContinuous)
                            ElseIf idx = Excel.XlBordersIndex.xlEdgeBottom Then
                                ret.AddResult(borders(idx).LineStyle = XlLineStyle.xlDouble)
                            Else
                                ret.AddResult(borders(idx).LineStyle = Excel.Constants.xlNone)
                            End If
                        ElseIf irows = 31 Then
                            If idx = Excel.XlBordersIndex.xlEdgeTop Then
                                ret.AddResult(borders(idx).LineStyle = XlLineStyle.xlDouble)
                            Else
                                ret.AddResult(borders(idx).LineStyle = Excel.Constants.xlNone)
                            End If
                        Else
                            If idx = Excel.XlBordersIndex.xlEdgeTop OrElse idx = Excel.XlBordersIndex.xlEdgeBottom Then
                                ret.AddResult(borders(idx).LineStyle = XlLineStyle.xlDouble)
                            Else
                                ret.AddResult(borders(idx).LineStyle = Excel.Constants.xlNone)
                            End If
                        End If
                    Next idx
                Next irows
                '①-1-2-16～17
                For i As Integer = 28 To 30
                    ' Each C28 to C30 cell adds four results, one per edge, and each must report
                    ' xlNone.
                    Dim borders As Excel.Borders = sheet.Range("C" & i).Borders
                    For Each idx As Excel.XlBordersIndex In {Excel.XlBordersIndex.xlEdgeTop, Excel.XlBordersIndex.xlEdgeLeft, Excel.XlBordersIndex.xlEdgeBottom, Excel.XlBordersIndex.xlEdgeRight}
                        If idx = Excel.XlBordersIndex.xlEdgeTop OrElse idx = Excel.XlBordersIndex.xlEdgeLeft OrElse idx = Excel.XlBordersIndex.xlEdgeBottom OrElse idx = Excel.XlBordersIndex.xlEdgeRight Then
                            If borders(idx).LineStyle = Excel.Constants.xlNone Then
                                ret.AddResult(True)
                            Else
                                ret.AddResult(False)
                            End If
                        End If
                    Next idx
                Next
                '①-1-2-18～20
                For i As Integer = 28 To 30
                    Dim borders As Excel.Borders = sheet.Range("G" & i).Borders
                    For Each idx In {Excel.XlBordersIndex.xlEdgeTop, Excel.XlBordersIndex.xlEdgeLeft, Excel.XlBordersIndex.xlEdgeBottom, Excel.XlBordersIndex.xlEdgeRight}
                        If idx = Excel.XlBordersIndex.xlEdgeTop OrElse idx = Excel.XlBordersIndex.xlEdgeLeft OrElse idx = Excel.XlBordersIndex.xlEdgeBottom OrElse idx = Excel.XlBordersIndex.xlEdgeRight Then
                            If borders(idx).LineStyle = Excel.Constants.xlNone Then
                                ret.AddResult(True)
                            Else
                                ret.AddResult(False)
                            End If
                        End If
                    Next idx
                Next
            Else
                ret.AddResult(False)
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            ret.AddResult(False)
        End Try

        logger.Info("QE02")

        Return ret.IsRight
    End Function

End Class


Public Class Q3_21
    Inherits Q3Base
    Private logger As log4net.ILog

    Public Sub New()
        logger = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    End Sub
    Protected Overrides Function Mark() As Boolean
        Dim ret As New clsResult

        Try
            logger.Info("QE01")
            Dim number1 As Integer = findSheetNumber("申込確認書")
            If number1 > 0 Then
                Dim book As Excel.Workbook = _Excel.App.ActiveWorkbook
                Dim sheet As Excel.Worksheet = _Excel.App.ActiveWorkbook.Sheets.Item(number1)

                '①-1-2-21～23 名前
                Dim count As Integer = book.Names.Count
                For i As Integer = 1 To count
                    ' The reference is compared as text, so it must match this exact absolute
                    ' form, case-insensitively under Option Compare Text.
                    If book.Names.Item(i).Value = "=申込確認書!$F$30" Then
                        ret.AddResult(book.Names.Item(i).NameLocal = "開講コース!合計金額" OrElse book.Names.Item(i).NameLocal = "申込確認書!合計金額" OrElse book.Names.Item(i).NameLocal = "合計金額")
                        ' Only the first name referring to that cell is judged; if no name refers
                        ' to it, no result is added here at all.
                        Exit For
                    End If
                Next
            Else
                ret.AddResult(False)
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            ret.AddResult(False)
        End Try

        logger.Info("QE02")

        Return ret.IsRight
    End Function

End Class

Public Class Q3_22
    Inherits Q3Base
    Private logger As log4net.ILog

    Public Sub New()
        logger = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    End Sub

    Protected Overrides Function Mark() As Boolean
        Dim ret As New clsResult
        Try
            logger.Info("QE01")
            Dim number1 As Integer = findSheetNumber("申込確認書")
            If number1 > 0 Then
                Dim sheet As Excel.Worksheet = _Excel.App.ActiveWorkbook.Sheets.Item(number1)

                '課題3-1-1-24～26 D38
                ret.AddResult(sheet.Range("D38").Text = "100%")
            Else
                ret.AddResult(False)
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            ret.AddResult(False)
        End Try

        logger.Info("QE02")

        Return ret.IsRight
    End Function
End Class
