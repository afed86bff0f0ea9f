' Inspects the chart on the 改善ポイント sheet: its title, the orientation of the value-axis title and
' the value-axis title text. The chart is taken from the second shape on the sheet, and any
' exception while reaching it or its titles is caught and recorded as a failure.
Option Compare Text
Imports Microsoft.Office.Interop

Public Class Q4_17
    Inherits Q4Base
    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Sub New()
    End Sub

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        Try
            logger.Info("QE01")
            Dim sheetNumber As Integer = findSheetNumber("改善ポイント")
            If (sheetNumber > 0) Then
                Dim wSheet As Excel.Worksheet
                wSheet = _Excel.App.ActiveWorkbook.Sheets(sheetNumber)

                If wSheet.Shapes.Count > 0 Then

                    ' Shapes are 1-based, so Item(2) is the second shape. If that shape is not an
                    ' embedded chart, the CType to ChartObject raises an exception that the Catch
                    ' records as a failure.
                    Dim vChart As Excel.Chart = CType(wSheet.Shapes.Item(2).OLEFormat.Object, Excel.ChartObject).Chart

                    'グラフのタイトルが「必須脂肪酸の含有量」であることを確認
                    result.AddResult(vChart.ChartTitle.Text = "必須脂肪酸の含有量")


                    '縦軸の軸ラベルの文字列を縦書きで表示をすることを確認
                    Dim valueAxis As Excel.Axis = vChart.Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary)
                    ' Orientation comes back as an Object, so CInt converts it before the
                    ' comparison with the XlOrientation value.
                    result.AddResult(CInt(valueAxis.AxisTitle.Orientation) = Excel.XlOrientation.xlHorizontal)

                    '縦軸の軸ラベルが「mg」であることを確認
                    If Not IsNothing(valueAxis) Then
                        Dim axisTitle As String = valueAxis.AxisTitle.Text
                        ' String.Equals compares ordinally and ignores Option Compare Text, so
                        ' here "MG" would not equal "mg".
                        result.AddResult(axisTitle.Equals("mg"))
                    Else
                        result.AddResult(False)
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
