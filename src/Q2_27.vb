' Marks the 会場リスト sheet by checking that B14 holds a SEQUENCE formula and that its results spill
' without error. Both checks go into clsResult, and a missing sheet or an exception records False.
Option Compare Text
Imports MOS365.clsExcelQuest
Public Class Q2_27
    Inherits Q2Base
    Dim logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    Protected Overrides Function Mark() As Boolean
        Dim objResult As New clsResult        '結果用
        Dim xlObjSheet As Microsoft.Office.Interop.Excel.Worksheet    '操作するシートオブジェクト
        Dim xlObjRange As Microsoft.Office.Interop.Excel.Range    '操作するレンジオブジェクト
        Try
            logger.Info("QE01")
            Dim SheetNumber As Integer = findSheetNumber("会場リスト")    '指定するシート名
            If SheetNumber > 0 Then
                xlObjSheet = _Excel.App.ActiveWorkbook.Sheets(SheetNumber)
                xlObjRange = xlObjSheet.Cells("B14")    '操作するセル
                ' An omitted columns argument defaults to 1, so both forms produce six rows in one
                ' column, starting at 20 with a step of 50: 20, 70, 120, 170, 220, 270.
                objResult.AddResult(clsExcelQuest.CompFormula(xlObjRange.Formula, "=SEQUENCE(6,,20,50)") OrElse clsExcelQuest.CompFormula(xlObjRange.Formula, "=SEQUENCE(6,1,20,50)"))
                ' The displayed text is compared with the Japanese spill error text, so a blocked
                ' spill range fails this check.
                objResult.AddResult(xlObjRange.Text <> "#スピル!")  'エラー「スピル」が含まれないこと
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
