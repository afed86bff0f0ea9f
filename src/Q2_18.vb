' Marks the 売上推移 sheet by checking its single chart for a linear trendline. Mark finds the sheet
' through findSheetNumber and counts the chart shapes on it. Only when exactly one chart exists
' and it is shape 1 does Mark read that chart's first series and first trendline through interop.
' Each condition is recorded in a clsResult, whose IsRight becomes the return value. Any interop
' exception, such as a missing series or trendline, is caught and recorded as False.
Option Compare Text
Imports MOS365.clsCommon
Imports MOS365.clsExcelQuest
Public Class Q2_18
    Inherits Q2Base
    Dim logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    Protected Overrides Function Mark() As Boolean
        Dim objResult As New clsResult        '結果用
        Dim xlObjSheet As Microsoft.Office.Interop.Excel.Worksheet    '操作するシートオブジェクト
        Dim xlObjChart As Microsoft.Office.Interop.Excel.Chart    '操作するチャートオブジェクト
        Dim xlObjSeries As Microsoft.Office.Interop.Excel.Series    '操作する系列オブジェクト
        Try
            logger.Info("QE01")
            Dim SheetNumber As Integer = findSheetNumber("売上推移")    '指定するシート名
            If SheetNumber > 0 Then
                xlObjSheet = _Excel.App.ActiveWorkbook.Sheets(SheetNumber)
                Dim chartCount As Integer = 0
                ' Only shapes of chart type are counted, so pictures or text boxes on the sheet
                ' don't change the count.
                If xlObjSheet.Shapes.Count > 0 Then
                    For loop1 As Integer = 1 To xlObjSheet.Shapes.Count
                        If xlObjSheet.Shapes.Item(loop1).Type = Microsoft.Office.Core.MsoShapeType.msoChart Then
                            chartCount = chartCount + 1
                        End If
                    Next
                End If
                ' When the count isn't exactly one, no check is added here. When it is one but
                ' shape 1 is another kind of shape, the Else branch records False.
                If xlObjSheet.Shapes.Count > 0 And chartCount = 1 Then
                    If xlObjSheet.Shapes.Item(1).Type = Microsoft.Office.Core.MsoShapeType.msoChart Then
                        objResult.AddResult(xlObjSheet.Shapes.Item(1).Visible = Microsoft.Office.Core.MsoTriState.msoTrue)  '指定状況はTrue
                        xlObjChart = CType(xlObjSheet.Shapes.Item(1).OLEFormat.Object, Microsoft.Office.Interop.Excel.ChartObject).Chart
                        xlObjSeries = xlObjChart.SeriesCollection(1)
                        objResult.AddResult(xlObjSeries.Trendlines(1).type = Microsoft.Office.Interop.Excel.XlTrendlineType.xlLinear)
                        ' A Forward and a Backward of 0 mean the trendline is not extended past
                        ' the data in either direction.
                        objResult.AddResult(xlObjSeries.Trendlines(1).Forward = 0)
                        objResult.AddResult(xlObjSeries.Trendlines(1).Backward = 0)
                    Else
                        objResult.AddResult(False)
                    End If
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
