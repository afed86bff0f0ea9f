Option Compare Text

Imports System.Linq
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Core
Imports Excel = Microsoft.Office.Interop.Excel

Public Class Q2_15
    Inherits Q2Base

    ''' <summary> ログ </summary>
    Private ReadOnly logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>採点</summary>
    ''' <remarks>集計行の表示[レコード数]</remarks>
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult

        Try
            logger.Info("QE01")
            Dim sheetNumber As Integer = findSheetNumber("商品一覧")
            If sheetNumber > 0 Then
                Dim ws As Excel.Worksheet = _Excel.App.ActiveWorkbook.Sheets(sheetNumber)
                If ws.ListObjects.Count > 0 Then
                    ' Only the first table on the sheet is examined, and its Range is used just to
                    ' reach the ListObject.
                    Dim range As Excel.Range = ws.ListObjects(1).Range

                    ' The total row is expected in row 31, directly below the data. There,
                    ' SUBTOTAL 103 counts non-empty visible cells and 101 averages visible ones.
                    ' COUNTA and AVERAGE give the same numbers while no rows are hidden, which is
                    ' why they are accepted as well.
                    result.AddResult(range.ListObject.ShowTotals)
                    '数式合計＝レコード数
                    result.AddResult(CompFormula(ws("C31").Formula, "=SUBTOTAL(103,[商品名])") OrElse
                                        CompFormula(ws("C31").Formula, "=COUNTA([商品名])") OrElse
                                        CompFormula(ws("C31").Formula, "=COUNTA(C4:C30)"))
                    '数式平均
                    result.AddResult(CompFormula(ws("G31").Formula, "=SUBTOTAL(101,[入庫数（10月）])") OrElse
                                            CompFormula(ws("G31").Formula, "=AVERAGE([入庫数（10月）])") OrElse
                                            CompFormula(ws("G31").Formula, "=AVERAGE(G4:G30)"))
                    ' NumberFormat comes back as an Object, so CStr turns it into a string before
                    ' comparing. The twelve accepted codes are whole-number formats, with or
                    ' without thousands separators and with various negative styles.
                    result.AddResult(CStr(ws("G31").NumberFormat) = "0_);[Red](0)" OrElse
                                        CStr(ws("G31").NumberFormat) = "0_);(0)" OrElse
                                        CStr(ws("G31").NumberFormat) = "0;[Red]0" OrElse
                                        CStr(ws("G31").NumberFormat) = "0_ " OrElse
                                        CStr(ws("G31").NumberFormat) = "0_ ;[Red]-0 " OrElse
                                        CStr(ws("G31").NumberFormat) = "0;""△ ""0" OrElse
                                        CStr(ws("G31").NumberFormat) = "0;""▲ ""0" OrElse
                                        CStr(ws("G31").NumberFormat) = "#,##0_);[Red](#,##0)" OrElse
                                        CStr(ws("G31").NumberFormat) = "#,##0_);(#,##0)" OrElse
                                        CStr(ws("G31").NumberFormat) = "#,##0;[Red]#,##0" OrElse
                                        CStr(ws("G31").NumberFormat) = "#,##0" OrElse
                                        CStr(ws("G31").NumberFormat) = "0")
                    '数式平均
                    result.AddResult(CompFormula(ws("H31").Formula, "=SUBTOTAL(101,[出庫数（10月）])") OrElse
                                            CompFormula(ws("H31").Formula, "=AVERAGE([出庫数（10月）])") OrElse
                                            CompFormula(ws("H31").Formula, "=AVERAGE(H4:H30)"))
                    ' H31 accepts the same twelve formats as G31, and the two lists are kept
                    ' identical.
                    result.AddResult(CStr(ws("H31").NumberFormat) = "0_);[Red](0)" OrElse
                                        CStr(ws("H31").NumberFormat) = "0_);(0)" OrElse
                                        CStr(ws("H31").NumberFormat) = "0;[Red]0" OrElse
                                        CStr(ws("H31").NumberFormat) = "0_ " OrElse
                                        CStr(ws("H31").NumberFormat) = "0_ ;[Red]-0 " OrElse
                                        CStr(ws("H31").NumberFormat) = "0;""△ ""0" OrElse
                                        CStr(ws("H31").NumberFormat) = "0;""▲ ""0" OrElse
                                        CStr(ws("H31").NumberFormat) = "#,##0_);[Red](#,##0)" OrElse
                                        CStr(ws("H31").NumberFormat) = "#,##0_);(#,##0)" OrElse
                                        CStr(ws("H31").NumberFormat) = "#,##0;[Red]#,##0" OrElse
                                        CStr(ws("H31").NumberFormat) = "#,##0" OrElse
                                        CStr(ws("H31").NumberFormat) = "0")
                    '数式なし
                    result.AddResult(CompFormula(ws("J31").Formula, ""))
                    '数式なし
                    result.AddResult(CompFormula(ws("D31").Formula, ""))
                    result.AddResult(CompFormula(ws("E31").Formula, ""))
                    result.AddResult(CompFormula(ws("F31").Formula, ""))
                    result.AddResult(CompFormula(ws("I31").Formula, ""))
                End If
            Else
                ' Reached only when the 商品一覧 sheet is missing.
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
