' Marks the 医療福祉系 sheet by checking the row totals in column G. Rows 4 to 10 must each hold a SUM
' over columns C to F of the same row. G11 is compared against an empty formula through
' CompFormula, and every check is added to clsResult.
Option Compare Text
Imports MOS365.clsExcelQuest
Public Class Q2_21
    Inherits Q2Base
    Dim logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    Protected Overrides Function Mark() As Boolean
        Dim objResult As New clsResult        '結果用
        Dim xlObjSheet As Microsoft.Office.Interop.Excel.Worksheet    '操作するシートオブジェクト
        Dim xlObjRange As Microsoft.Office.Interop.Excel.Range    '操作するレンジオブジェクト
        Dim iLine As Integer
        Try
            logger.Info("QE01")
            Dim SheetNumber As Integer = findSheetNumber("医療福祉系")    '指定するシート名
            If SheetNumber > 0 Then
                xlObjSheet = _Excel.App.ActiveWorkbook.Sheets(SheetNumber)
                For iLine = 4 To 10
                    xlObjRange = xlObjSheet.Cells("G" & iLine)    '操作するセル
                    ' Option Compare Text makes this = comparison ignore case, so for iLine 5 both
                    ' =SUM(C5:F5) and =sum(c5:f5) pass.
                    objResult.AddResult(xlObjRange.Formula = "=SUM(C" & iLine & ":F" & iLine & ")")
                Next
                xlObjRange = xlObjSheet.Cells("G11")    '操作するセル
                objResult.AddResult(clsExcelQuest.CompFormula(xlObjRange.Formula, ""))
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
