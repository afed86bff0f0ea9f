' Marks the ランキング sheet by checking that C4 holds a SORT formula over G4:H13. The formula text is
' compared through clsExcelQuest.CompFormula against each accepted spelling, and the single
' outcome goes into clsResult. A missing sheet or an exception yields False.
Imports MOS365.clsCommon
Imports MOS365.clsExcelQuest
Public Class Q2_19
    Inherits Q2Base
    Dim logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    Protected Overrides Function Mark() As Boolean
        Dim objResult As New clsResult        '結果用
        Dim xlObjSheet As Microsoft.Office.Interop.Excel.Worksheet    '操作するシートオブジェクト
        Dim xlObjRange As Microsoft.Office.Interop.Excel.Range    '操作するレンジオブジェクト
        Try
            logger.Info("QE01")
            Dim SheetNumber As Integer = findSheetNumber("ランキング")    '指定するシート名
            If SheetNumber > 0 Then
                xlObjSheet = _Excel.App.ActiveWorkbook.Sheets(SheetNumber)
                xlObjRange = xlObjSheet.Cells("C4")    '操作するセル
                ' SORT(array, 2, -1) sorts by the second column in descending order. The fourth
                ' by_col argument means sorting by rows whether it is omitted, left empty, or
                ' given as FALSE or 0, so all four spellings are accepted.
                objResult.AddResult(clsExcelQuest.CompFormula(xlObjRange.Formula, "=SORT(G4:H13,2,-1)") OrElse clsExcelQuest.CompFormula(xlObjRange.Formula, "=SORT(G4:H13,2,-1,FALSE)") OrElse clsExcelQuest.CompFormula(xlObjRange.Formula, "=SORT(G4:H13,2,-1,0)") OrElse clsExcelQuest.CompFormula(xlObjRange.Formula, "=SORT(G4:H13,2,-1,)"))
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
