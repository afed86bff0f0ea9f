' Inspects the chart on the 種類別 sheet. It must be the only chart shape and sit at Shapes index 1,
' and it must be visible. It must have a title and a legend placed at the top, keep both primary
' axes with no major gridlines, and show data labels at the outside end on every series. The chart
' is taken from the first shape before the shapes are counted, so a first shape that is not a
' chart object throws and the catch adds False. Each check goes into a clsResult whose IsRight is
' returned.
Imports Microsoft.Office.Interop

Public Class Q5_06 : Inherits Q5Base
    Dim logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>
    ''' チェック実処理
    ''' </summary>
    ''' <returns>True:OK False:NG</returns>
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        Dim idx As Integer
        Dim sheet As Excel._Worksheet
        Dim myChart As Excel.Chart
        ' shapeCount counts chart shapes only; c and j drive the loop over every shape on the
        ' sheet.
        Dim shapeCount%, c%, j%
        Try
            logger.Info("QE01")
            idx = findSheetNumber("種類別")
            If idx > 0 Then
                With _Excel.App.ActiveWorkbook
                    sheet = _Excel.App.ActiveWorkbook.Sheets(idx)
                    myChart = CType(sheet.Shapes.Item(1).OLEFormat.Object, Excel.ChartObject).Chart
                    shapeCount = 0
                    ' Only chart-type shapes are counted. A sheet with one chart plus a text box
                    ' gives shapeCount 1 and can still pass, while two charts give 2 and fail.
                    If sheet.Shapes.Count > 0 Then
                        c = sheet.Shapes.Count
                        For j = 1 To c
                            If sheet.Shapes.Item(j).Type = Microsoft.Office.Core.MsoShapeType.msoChart Then
                                shapeCount += 1
                            End If
                        Next j
                    End If
                    If sheet.Shapes.Count > 0 And shapeCount = 1 Then
                        If sheet.Shapes.Item(1).Type = Microsoft.Office.Core.MsoShapeType.msoChart Then
                            result.AddResult(sheet.Shapes.Item(1).Visible = True)
                            Dim vax As Excel.Axis = myChart.Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary)
                            Dim cax As Excel.Axis = myChart.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary)
                            Dim seriesCollection As Excel.SeriesCollection = myChart.SeriesCollection
                            result.AddResult(myChart.HasTitle)
                            result.AddResult(myChart.HasLegend)
                            result.AddResult(myChart.Legend.Position = Excel.XlLegendPosition.xlLegendPositionTop)
                            result.AddResult(Not IsNothing(myChart.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary)))
                            result.AddResult(Not IsNothing(myChart.Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary)))
                            result.AddResult(Not vax.HasMajorGridlines)
                            result.AddResult(Not cax.HasMajorGridlines)
                            ' One result is added per series, so any series without data labels
                            ' adds False, and a chart with no series adds nothing here.
                            For Each gr As Excel.Series In seriesCollection
                                Dim dLabels As Excel.DataLabels = gr.DataLabels
                                If gr.HasDataLabels Then
                                    result.AddResult(dLabels.Position = Excel.XlDataLabelPosition.xlLabelPositionOutsideEnd)
                                Else
                                    result.AddResult(False)
                                End If
                            Next
                        End If
                    Else
                        result.AddResult(False)
                    End If
                End With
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
