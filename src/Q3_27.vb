' Grades the chart on the sheet named 4Q. The sheet must hold exactly one chart among its shapes,
' and that chart must be the first shape. The chart is then checked for visibility, for series
' taken from rows and for a stacked bar type, flat or 3-D, plain or 100 percent. Every other
' outcome adds False.
Imports log4net
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Excel

Public Class Q3_27
    Inherits Q3Base
    Private logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim res As New clsResult

        Try
            logger.Info("QE01")
            Dim diagramSheetNumber As Integer = findSheetNumber("4Q")
            If diagramSheetNumber > 0 Then

                Dim ws As _Worksheet = _Excel.App.ActiveWorkbook.Sheets(diagramSheetNumber)
                Dim cnt As Integer = 0

                If ws.Shapes.Count > 0 Then
                    For i As Integer = 1 To ws.Shapes.Count
                        If ws.Shapes.Item(i).Type = Microsoft.Office.Core.MsoShapeType.msoChart Then
                            cnt += 1
                        End If
                    Next
                End If
                ' cnt = 1 means exactly one chart; other shapes may sit beside it.
                If ws.Shapes.Count > 0 And cnt = 1 Then

                    ' A sheet whose first shape is a text box and whose second shape is the chart
                    ' fails here.
                    If ws.Shapes.Item(1).Type = Microsoft.Office.Core.MsoShapeType.msoChart Then

                        ' Visible is an MsoTriState, cast to Integer so it can be compared with
                        ' msoTrue.
                        res.AddResult(CType(ws.Shapes.Item(1).Visible, Integer) = MsoTriState.msoTrue)

                        ' The OLE object of an embedded chart shape is its ChartObject, whose
                        ' Chart carries the plot settings.
                        Dim targetChart As Chart = CType(ws.Shapes.Item(1).OLEFormat.Object, ChartObject).Chart

                        res.AddResult(targetChart.PlotBy = XlRowCol.xlRows)
                        res.AddResult(targetChart.ChartType = XlChartType.xlBarStacked _
                             OrElse targetChart.ChartType = XlChartType.xlBarStacked100 _
                             OrElse targetChart.ChartType = XlChartType.xl3DBarStacked _
                             OrElse targetChart.ChartType = XlChartType.xl3DBarStacked100)
                    Else
                        res.AddResult(False)
                    End If
                Else
                    res.AddResult(False)
                End If

            Else
                res.AddResult(False)
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            res.AddResult(False)
        End Try
        logger.Info("QE02")
        Return res.IsRight
    End Function
End Class
