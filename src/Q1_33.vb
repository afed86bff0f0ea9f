' Checks the chart on the branch sales sheet. It must be the sheet's only chart and its first
' shape, visible and titled, with a legend on the right and no axes. Data labels on every series
' must be placed best-fit, showing percentages but not category names. Each property adds one
' result to the clsResult, whose IsRight gives the mark. A missing sheet, a first shape that is
' not a chart, or an exception adds False.
Imports log4net
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports Office = Microsoft.Office.Core

Public Class Q1_33
    Inherits Q1Base
    Private logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ' オフィスプロジェクト　(R5.3.10, R3.3.23)
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        Try
            logger.Info("QE01")

            Dim intSheetNum As Integer = findSheetNumber("支店別売上")
            If intSheetNum > 0 Then
                Dim ws As Excel._Worksheet = _Excel.App.ActiveWorkbook.Sheets(intSheetNum)
                Dim count As Integer = 0
                If ws.Shapes.Count > 0 Then
                    ' Shapes is indexed from 1, and only chart-type shapes are counted, so
                    ' pictures or text boxes do not change the count.
                    For loop1 As Integer = 1 To ws.Shapes.Count Step 1
                        If ws.Shapes.Item(loop1).Type = Office.MsoShapeType.msoChart Then
                            count += 1
                        End If
                    Next

                End If

                ' The chart must also be shape 1, so a single chart placed after another shape
                ' still fails.
                If ws.Shapes.Count > 0 And count = 1 Then
                    If ws.Shapes.Item(1).Type = Office.MsoShapeType.msoChart Then
                        result.AddResult(ws.Shapes.Item(1).Visible = Office.MsoTriState.msoTrue)
                        ' The shape's OLE object is the ChartObject wrapper, and its Chart holds
                        ' the title, legend, axes and series read below.
                        Dim objChartObj As ChartObject = ws.Shapes.Item(1).OLEFormat.Object
                        Dim objChart As Excel.Chart = objChartObj.Chart
                        Dim colSeries As SeriesCollection = objChart.SeriesCollection
                        result.AddResult(objChart.HasTitle) 'HasTitle
                        result.AddResult(objChart.HasLegend) 'HasLegend
                        result.AddResult(objChart.Legend.Position = XlLegendPosition.xlLegendPositionRight) 'Legend.Position

                        ' A pie chart has no axes (asking for one throws).
                        result.AddResult(objChart.Axes.Count = 0)

                        'ShowCategoryName false, ShowPercentage true
                        For Each objSeries As Series In colSeries
                            Dim objDataLabels As DataLabels = objSeries.DataLabels()
                            ' A series without data labels adds one False in place of the three
                            ' label checks.
                            If objSeries.HasDataLabels Then
                                result.AddResult(objDataLabels.Position = XlDataLabelPosition.xlLabelPositionBestFit) 'ラベルオプション？
                                result.AddResult(objDataLabels.ShowPercentage)
                                result.AddResult(Not objDataLabels.ShowCategoryName)
                            Else
                                result.AddResult(False)
                            End If
                        Next
                    Else
                        result.AddResult(False)
                    End If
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
