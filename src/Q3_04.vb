' Grades moving a chart to its own sheet. The chart sheet found by name must have the expected
' title and be a clustered column chart, and the named worksheet must no longer hold an embedded
' chart. A missing chart sheet or an exception adds False, and result.IsRight is returned.
Option Compare Text
Imports log4net
Imports Excel = Microsoft.Office.Interop.Excel

Public Class Q3_04
    Inherits Q3Base

    Private logger As ILog
    Sub New()
        logger = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType)
    End Sub

    Protected Overrides Function Mark() As Boolean
        Dim result As clsResult = New clsResult
        Try
            logger.Info("QE01")
            Dim chartSheetNumber = findChartSheetNumber("売上比較")
            If (chartSheetNumber > 0) Then
                Dim chartSheet As Excel.Chart
                chartSheet = _Excel.App.ActiveWorkbook.Sheets(chartSheetNumber)
                result.AddResult(chartSheet.ChartTitle.Text = "営業所別売上比較")
                result.AddResult(chartSheet.ChartType = Excel.XlChartType.xlColumnClustered)
            Else
                result.AddResult(False)
            End If
            Dim workSheetNumber = findSheetNumber("営業所別売上")
            If (workSheetNumber > 0) Then
                Dim workSheet As Excel.Worksheet
                workSheet = _Excel.App.ActiveWorkbook.Sheets(workSheetNumber)
                ' Adds one False for each chart shape found, so a chart that was copied rather
                ' than moved fails. A worksheet with no charts adds nothing here.
                For shapeNum As Integer = 1 To workSheet.Shapes.Count Step 1
                    If workSheet.Shapes.Item(shapeNum).Type = Microsoft.Office.Core.MsoShapeType.msoChart Then
                        result.AddResult(False)
                    End If
                Next
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        End Try
        logger.Info("QE02")
        Return result.IsRight
    End Function

End Class
