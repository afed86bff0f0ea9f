' Checks the conditional format on the 商品一覧 sheet. I4 must carry a "less than 10" rule that
' applies to I4:I30 with only a fill color set. Columns F to H in rows 4 to 30 must have no
' conditional formats and a white fill. The target sheet is activated with screen updating off,
' and the previously active sheet is activated again afterwards. Screen updating is switched back
' on in a separate Try, whatever the outcome.
Option Compare Text

Imports System.Linq
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Core
Imports Excel = Microsoft.Office.Interop.Excel

Public Class Q2_13
    Inherits Q2Base

    ''' <summary> ログ </summary>
    Private ReadOnly logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>採点</summary>
    ''' <remarks>条件付き書式設定[セル区域の選択]</remarks>
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult

        Try
            logger.Info("QE01")
            ' The user's sheet is remembered here so that it can be brought back once the checks
            ' are done.
            Dim wsOri As Excel.Worksheet = _Excel.App.ActiveSheet

            Dim sheetNumber As Integer = findSheetNumber("商品一覧")
            If sheetNumber > 0 Then
                Dim ws As Excel.Worksheet = _Excel.App.ActiveWorkbook.Sheets(sheetNumber)
                _Excel.App.ScreenUpdating = False   'アクティブにする際に画面更新が入るのを抑止する
                ws.Activate()
                If ws.Range("I4").FormatConditions.Count > 0 Then
                    Dim condition As Excel.FormatCondition
                    ' Only the first condition on I4 is inspected; any further rules on the cell
                    ' are not looked at.
                    condition = ws.Range("I4").FormatConditions(1)

                    result.AddResult(condition.Operator = Excel.XlFormatConditionOperator.xlLess)    '指定の値より小さい
                    result.AddResult(condition.Formula1 = "=10")   '値
                    result.AddResult(condition.AppliesTo.Address = "$I$4:$I$30")
                    ' A font color that was never set is read back as DBNull, so any explicit text
                    ' color fails this check.
                    result.AddResult(condition.Font.Color Is System.DBNull.Value)  '文字色=設定なし
                    ' RGB packs red + green×256 + blue×65536, so the expected fill is 255 +
                    ' 199×256 + 206×65536 = 13551615.
                    result.AddResult(condition.Interior.Color = RGB(255, 199, 206))   '背景色(フォント色）

                Else
                    result.AddResult(False)
                End If

                'F～H列に書式がないこと
                For rowNumber As Integer = 4 To 30
                    result.AddResult(Not ws.Range($"G{rowNumber}").FormatConditions.Count > 0)
                    result.AddResult(Not ws.Range($"H{rowNumber}").FormatConditions.Count > 0)
                    result.AddResult(Not ws.Range($"F{rowNumber}").FormatConditions.Count > 0)

                    result.AddResult(ws.Range($"G{rowNumber}").Interior.Color = RGB(255, 255, 255))   '背景色(白）
                    result.AddResult(ws.Range($"H{rowNumber}").Interior.Color = RGB(255, 255, 255))   '背景色(白）
                    result.AddResult(ws.Range($"F{rowNumber}").Interior.Color = RGB(255, 255, 255))   '背景色(白）
                Next


                If Not IsNothing(wsOri) Then
                    wsOri.Activate()
                End If
            Else
                result.AddResult(False)
            End If

        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        End Try

        Try
            _Excel.App.ScreenUpdating = True   '元に戻す
        Catch ex As Exception
        End Try

        logger.Info("QE02")
        Return result.IsRight()

    End Function

End Class
