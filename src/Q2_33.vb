' Grades a chart sheet: it must be a pie chart with style 201, show the fixed title, have no
' legend and no axes, and label every series at best fit with percentages. The sheet is found with
' findChartSheetNumber rather than findSheetNumber. Screen updating is off while the chart is read
' and is restored in Finally.
Option Compare Text

Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Excel

Public Class Q2_33
    Inherits Q2Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim retv As New clsResult

        Try
            logger.Info("QE01")

            Dim sn As Integer = findChartSheetNumber("支店別売上グラフ")
            If sn > 0 Then

                Dim chart As _Chart
                chart = _Excel.App.ActiveWorkbook.Sheets.Item(sn)

                _Excel.App.ScreenUpdating = False

                retv.AddResult(chart.ChartType = XlChartType.xlPie)
                retv.AddResult(chart.ChartStyle = 201)

                Dim series As SeriesCollection = chart.SeriesCollection
                ' Reading ChartTitle on a chart with no title raises an error, which the Catch
                ' turns into a failing result.
                retv.AddResult(chart.ChartTitle.Text = "支店別売上")
                retv.AddResult(chart.HasTitle)
                retv.AddResult(Not chart.HasLegend)

                ' A pie chart has no axes (asking for one throws).
                retv.AddResult(chart.Axes.Count = 0)

                ' A series without data labels adds False; a chart with no series adds nothing in
                ' this loop.
                For Each mitem As Series In series
                    Dim lbl As DataLabels = mitem.DataLabels
                    If mitem.HasDataLabels Then
                        retv.AddResult(lbl.Position = XlDataLabelPosition.xlLabelPositionBestFit)
                        retv.AddResult(lbl.ShowPercentage)

                    Else
                        retv.AddResult(False)
                    End If

                Next

            Else
                retv.AddResult(False)
            End If

        Catch ex As Exception
            logger.Warn("QE03")
            retv.AddResult(False)
        Finally
            Try
                _Excel.App.ScreenUpdating = True
            Catch ex As Exception

            End Try
        End Try

        logger.Info("QE02")
        Return retv.IsRight
    End Function

End Class
