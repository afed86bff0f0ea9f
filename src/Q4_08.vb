' Grades the chart title on the 団体総合 sheet. The first shape must be a chart titled 男子団体総合 with
' automatic title position, the title at Top 2, and the plot area at one of two accepted Top
' values. Each check goes into a clsResult whose IsRight is returned, and exceptions count as
' failures.
Option Compare Text

Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Excel
Imports VBIDE = Microsoft.Vbe.Interop

Public Class Q4_08
    Inherits Q4Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger(
                             System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)


    Protected Overrides Function Mark() As Boolean
        Dim objResult as New clsResult()
        Dim objWorkbook As Workbook = _Excel.App.ActiveWorkbook
        Try
            logger.Info("QE01")

            dim iSheetNum As Integer = findSheetNumber("団体総合")
            Dim objSheet As _Worksheet = objWorkbook.Sheets(iSheetNum)
            ' The sheet and chart are fetched before the checks below, so a sheet lookup that
            ' fails or a first shape that is not a chart object throws here into the Catch.
            Dim objChart As Microsoft.Office.Interop.Excel.Chart = CType(objSheet.Shapes.Item(1).OLEFormat.Object, Microsoft.Office.Interop.Excel.ChartObject).Chart

            If iSheetNum > 0 Then
                If objSheet.Shapes.Count > 0 Then
                    ' If the first shape is some other type, no result is added in this branch.
                    If objSheet.Shapes.Item(1).Type = MsoShapeType.msoChart Then
                        objResult.AddResult(objChart.HasTitle)    'グラフタイトルはTrue
                        objResult.AddResult(objChart.ChartTitle.Text = "男子団体総合")
                        objResult.AddResult(objChart.ChartTitle.Position = XlChartElementPosition.xlChartElementPositionAutomatic)
                        objResult.AddResult(objChart.ChartTitle.Top = 2)
                        ' Either of two exact plot-area positions is accepted; Top is compared as
                        ' a Double, so any other value, however close, fails.
                        objResult.AddResult(objChart.PlotArea.Top = 42.775039370078739 OrElse objChart.PlotArea.Top = 65.650157480314959)
                    End If
                Else
                    objResult.AddResult(False)
                End If
            Else
                objResult.AddResult(False)

            End If


        Catch ex As Exception
            logger.Warn("QE03")
            objResult.AddResult(False)

        End Try

        logger.Info("QE02")
        Return objResult.IsRight

    End Function

End Class
