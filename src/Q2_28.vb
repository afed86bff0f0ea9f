' Marks the 相談会予約状況 sheet by checking that L4 counts blank member numbers with COUNTBLANK. Either
' the structured-reference form or the address form of the formula is accepted.
Option Compare Text
Public Class Q2_28
    Inherits Q2Base
    Dim logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    Protected Overrides Function Mark() As Boolean
        Dim objResult As New clsResult        '結果用
        Dim xlObjSheet As Microsoft.Office.Interop.Excel.Worksheet    '操作するシートオブジェクト
        Dim xlObjRange As Microsoft.Office.Interop.Excel.Range    '操作するレンジオブジェクト
        Try
            logger.Info("QE01")
            Dim SheetNumber As Integer = findSheetNumber("相談会予約状況")    '指定するシート名
            If SheetNumber > 0 Then
                xlObjSheet = _Excel.App.ActiveWorkbook.Sheets(SheetNumber)
                xlObjRange = xlObjSheet.Cells("L4")    '操作するセル
                ' Option Compare Text makes these = comparisons ignore case, so
                ' =countblank(e4:e22) passes. Extra spaces or a different range make the text
                ' differ and fail.
                objResult.AddResult(xlObjRange.Formula = "=COUNTBLANK(相談会予約状況[会員番号])" OrElse xlObjRange.Formula = "=COUNTBLANK(E4:E22)")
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
