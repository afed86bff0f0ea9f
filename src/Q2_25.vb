''' <summary>
''' Marks the chart style of every chart on the ご提案 sheet. Mark walks all the shapes, and for each
''' chart it casts the OLE object to a ChartObject and adds one check that ChartStyle is 300. A
''' sheet without shapes records False.
''' </summary>
Public Class Q2_25
    Inherits Q2Base
    Dim logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    Protected Overrides Function Mark() As Boolean
        Dim objResult As New clsResult        '結果用
        Dim xlObjSheet As Microsoft.Office.Interop.Excel.Worksheet    '操作するシートオブジェクト
        Dim xlObjChart As Microsoft.Office.Interop.Excel.Chart    '操作するチャートオブジェクト
        Try
            logger.Info("QE01")
            Dim SheetNumber As Integer = findSheetNumber("ご提案")    '指定するシート名
            If SheetNumber > 0 Then
                xlObjSheet = _Excel.App.ActiveWorkbook.Sheets(SheetNumber)
                If xlObjSheet.Shapes.Count > 0 Then
                    For ishpfor As Integer = 1 To xlObjSheet.Shapes.Count
                        ' Shapes that aren't charts add no result, so the number of checks equals
                        ' the number of charts found.
                        If xlObjSheet.Shapes.Item(ishpfor).Type = Microsoft.Office.Core.MsoShapeType.msoChart Then
                            xlObjChart = CType(xlObjSheet.Shapes.Item(ishpfor).OLEFormat.Object, Microsoft.Office.Interop.Excel.ChartObject).Chart
                            ' ChartStyle comes back as an Object, so CInt converts it before the
                            ' comparison with 300.
                            objResult.AddResult(CInt(xlObjChart.ChartStyle) = 300)    'グラフスタイル「300番代のスタイル」ON
                        End If
                    Next
                Else
                    objResult.AddResult(False)
                End If
            Else
                objResult.AddResult(False)
            End If
        Catch ex As Exception
            objResult.AddResult(False)
            logger.Warn("QE03")
        End Try
        logger.Info("QE02")
        Return objResult.IsRight
    End Function
End Class
