' Marks a workbook by checking that the sheet named 売上分析 holds no drawn shapes and that the chart
' sheet found under the name 構成比 is a doughnut chart. Each check is appended to a clsResult, and
' the method returns that result's IsRight. A missing 売上分析 sheet or any exception records a
' failure instead.
Imports System.Linq
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Core
Imports Excel = Microsoft.Office.Interop.Excel


Public Class Q2_10
    Inherits Q2Base

    ''' <summary> ログ </summary>
    Private ReadOnly logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)


    ''' <summary>採点</summary>
    ''' <remarks>内訳（構成比）グラフの確認</remarks>
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult

        Try
            logger.Info("QE01")

            Dim sheetNumber As Integer = findSheetNumber("売上分析")
            If sheetNumber > 0 Then
                Dim wb As Excel.Workbook = _Excel.App.ActiveWorkbook

                '図形が無いことを確認
                Dim ws As Excel.Worksheet = wb.Sheets(sheetNumber)
                ' Any shape on the data sheet fails the mark, including an embedded chart, so the
                ' chart is expected only as a separate chart sheet.
                If ws.Shapes.Count > 0 Then
                    result.AddResult(False)
                End If

                sheetNumber = findChartSheetNumber("構成比")

                Dim Chart As Excel.Chart = wb.Sheets(sheetNumber)
                If sheetNumber > 0 Then
                    result.AddResult(Chart.ChartType = Excel.XlChartType.xlDoughnut)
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
        Return result.IsRight()

    End Function
End Class
