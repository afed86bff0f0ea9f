' Checks the chart on the 地区別集計 sheet, which must be the first shape. It must be visible, have
' 地区別集計 as both its alternative text and its title, be a stacked column chart and have ChartStyle
' 297. A missing sheet, a sheet with no shapes or any exception records a failure.
Option Compare Text
Imports Microsoft.Office.Interop

Public Class Q4_24
    Inherits Q4Base
    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Sub New()
    End Sub

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        Try
            logger.Info("QE01")
            Dim sheetNumber As Integer = findSheetNumber("地区別集計")
            If (sheetNumber > 0) Then
                Dim wSheet As Excel.Worksheet
                wSheet = _Excel.App.ActiveWorkbook.Sheets(sheetNumber)

                ' Count is checked first because Item(1) raises an error on a sheet with no
                ' shapes.
                If wSheet.Shapes.Count > 0 Then

                    ' If the first shape is not a chart, this block adds no result at all.
                    If wSheet.Shapes.Item(1).Type = Microsoft.Office.Core.MsoShapeType.msoChart Then

                        Dim vChart As Excel.Chart = CType(wSheet.Shapes.Item(1).OLEFormat.Object, Excel.ChartObject).Chart

                        'グラフが表示されており、代替テキストが「地区別集計」であることを確認
                        result.AddResult(wSheet.Shapes.Item(1).Visible = True)
                        ' AlternativeText is compared with =, so Option Compare Text makes this
                        ' match case-insensitive.
                        result.AddResult(wSheet.Shapes.Item(1).AlternativeText = "地区別集計")


                        'グラフのタイトルが「地区別集計」であることを確認
                        result.AddResult(vChart.ChartTitle.Text = "地区別集計")
                        ' The chart type and style must equal these values exactly.
                        result.AddResult(vChart.ChartType = Excel.XlChartType.xlColumnStacked)

                        'スタイル 34が適用されていることを確認
                        result.AddResult(CDbl(vChart.ChartStyle) = 297)
                    End If


                Else
                    result.AddResult(False)
                End If
            Else
                result.AddResult(False)
            End If

        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        End Try

        logger.Info("QE02")

        Return result.IsRight
    End Function
End Class
