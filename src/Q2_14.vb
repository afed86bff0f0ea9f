' Checks cell fills on the 商品一覧 sheet. C21 and C29 must have palette color index 43, the header
' row B3:J3 must have index 12, and every other cell from B1 to J30 must have no fill. Each block
' is checked with a single read, and a missing sheet or an exception records a failure.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Core
Imports Excel = Microsoft.Office.Interop.Excel

Public Class Q2_14
    Inherits Q2Base

    ''' <summary> ログ </summary>
    Private ReadOnly logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>採点</summary>
    ''' <remarks>条件付き書式の変更[セル区域の選択]</remarks>
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult

        Try
            logger.Info("QE01")
            Dim sheetNumber As Integer = findSheetNumber("商品一覧")
            If sheetNumber > 0 Then
                Dim ws As Excel.Worksheet = _Excel.App.ActiveWorkbook.Sheets(sheetNumber)
                result.AddResult(ws.Range("C21").Interior.ColorIndex = 43)   '薄黄色
                result.AddResult(ws.Range("C29").Interior.ColorIndex = 43)   '薄黄色

                ' Excel reports one ColorIndex for a multi-cell range only when all its cells
                ' share it. C4:C20 and C22:C28, together with C30, cover column C around the two
                ' highlighted cells.
                result.AddResult(ws.Range("C4:C20").Interior.ColorIndex = Excel.XlColorIndex.xlColorIndexNone)   '色なし
                result.AddResult(ws.Range("C22:C28").Interior.ColorIndex = Excel.XlColorIndex.xlColorIndexNone)   '色なし
                result.AddResult(ws.Range("C30").Interior.ColorIndex = Excel.XlColorIndex.xlColorIndexNone)   'C30色なし
                result.AddResult(ws.Range("D4:J30").Interior.ColorIndex = Excel.XlColorIndex.xlColorIndexNone)   '色なし
                result.AddResult(ws.Range("B4:B30").Interior.ColorIndex = Excel.XlColorIndex.xlColorIndexNone)   '色なし
                ' Rows 1 and 2 above the header are checked separately, so that only row 3 may
                ' carry the green fill.
                result.AddResult(ws.Range("B1:J2").Interior.ColorIndex = Excel.XlColorIndex.xlColorIndexNone)   '色なし
                result.AddResult(ws.Range("B3:J3").Interior.ColorIndex = 12)   '緑
            Else
                result.AddResult(False)

            End If

        Catch ex As Exception
            result.AddResult(False)
            logger.Warn("QE03")
            result.AddResult(False)
        End Try
        logger.Info("QE02")
        Return result.IsRight()

    End Function

End Class
