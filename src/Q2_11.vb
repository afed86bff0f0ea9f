' Checks that column E of the メニュー sheet, rows 4 to 12, holds a LEN formula counting the
' characters of each menu name. Either a structured table reference or a plain A1 reference is
' accepted. Option Compare Text makes the string comparisons below ignore case, so =len(c4) passes
' as =LEN(C4).
Option Compare Text

Imports Microsoft.Office.Interop
Imports Microsoft.Office.Core
Imports Excel = Microsoft.Office.Interop.Excel

Public Class Q2_11
    Inherits Q2Base

    ''' <summary> ログ </summary>
    Private ReadOnly logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>採点</summary>
    ''' <remarks>数式確認「列のコピー」処理[文字数の計算]</remarks>
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        Dim range As Excel.Range

        Try
            logger.Info("QE01")

            Dim sheetNumber As Integer = findSheetNumber("メニュー")
            If sheetNumber > 0 Then
                Dim wb As Excel.Workbook = _Excel.App.ActiveWorkbook
                Dim ws As Excel.Worksheet = wb.Sheets(sheetNumber)

                ' The form found in E4 decides which form every row must follow, so mixing the two
                ' styles fails.
                If ws("E4").Formula = "=LEN([@メニュー])" Then
                    For rowNumber As Integer = 4 To 12
                        range = ws($"E{rowNumber.ToString}")
                        result.AddResult(range.Formula = "=LEN([@メニュー])")
                        ' The loop stops at the first row for which IsRight reports false, so
                        ' later rows are not read.
                        If result.IsRight = False Then Exit For
                    Next
                ElseIf ws("E4").Formula = "=LEN(C4)" Then
                    For rowNumber As Integer = 4 To 12
                        range = ws($"E{rowNumber.ToString}")
                        ' Each row must point at its own C cell; for example, row 7 must read
                        ' =LEN(C7).
                        result.AddResult(range.Formula = $"=LEN(C{rowNumber.ToString})")
                        If result.IsRight = False Then Exit For
                    Next
                Else
                    result.AddResult(False)
                End If

            End If

        Catch ex As Exception
            result.AddResult(False)
            logger.Warn("QE03")
        End Try
        logger.Info("QE02")
        Return result.IsRight()

    End Function

End Class
