' Checks the first table on the 商品別集計 sheet. Its totals row must be shown, and C16 must count 商品名
' through SUBTOTAL 103, COUNTA of the column, or COUNTA over C4:C15. D16 and E16 must hold no
' formula. A missing sheet, a sheet without tables or any exception records a failure.
Imports Microsoft.Office.Interop

Public Class Q4_22
    Inherits Q4Base
    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Sub New()
    End Sub

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        Try
            logger.Info("QE01")
            Dim sheetNumber As Integer = findSheetNumber("商品別集計")
            If (sheetNumber > 0) Then
                Dim wSheet As Excel.Worksheet
                wSheet = _Excel.App.ActiveWorkbook.Sheets(sheetNumber)

                If wSheet.ListObjects.Count > 0 Then
                    'テーブルに集計行を追加したことを確認
                    Dim range As Excel.Range = wSheet.ListObjects(1).Range
                    ' Taking ListObject from the table's range returns the table itself; its
                    ' ShowTotals is True while the total row is displayed.
                    result.AddResult(range.ListObject.ShowTotals)

                    '商品名の集計方法が「個数」であることを確認
                    result.AddResult(clsExcelQuest.CompFormula(wSheet.Range("C16").Formula, "=SUBTOTAL(103,[商品名])") OrElse
                                     clsExcelQuest.CompFormula(wSheet.Range("C16").Formula, "=COUNTA([商品名])") OrElse
                                     clsExcelQuest.CompFormula(wSheet.Range("C16").Formula, "=COUNTA(C4:C15)"))

                    'E16とD16に数式が設定されていないことを確認
                    result.AddResult(clsExcelQuest.CompFormula(wSheet.Range("E16").Formula, ""))
                    ' A blank cell's Formula is an empty string, so both totals cells are compared
                    ' against empty text.
                    result.AddResult(clsExcelQuest.CompFormula(wSheet.Range("D16").Formula, ""))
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
