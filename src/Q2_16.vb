' Checks that the print area of the 商品一覧 sheet covers exactly B3:E13. PrintArea may come back with
' or without dollar signs, so both spellings are accepted. Option Compare Text lets lower-case
' letters match as well. A missing sheet or an exception records a failure.
Option Compare Text

Imports Microsoft.Office.Interop
Imports Microsoft.Office.Core
Imports Excel = Microsoft.Office.Interop.Excel

Public Class Q2_16
    Inherits Q2Base

    ''' <summary> ログ </summary>
    Private ReadOnly logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>採点</summary>
    ''' <remarks>印刷範囲の設定の確認</remarks>
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult

        Try
            logger.Info("QE01")
            Dim sheetNumber As Integer = findSheetNumber("商品一覧")
            If sheetNumber > 0 Then
                Dim ws As Excel.Worksheet = _Excel.App.ActiveWorkbook.Sheets(sheetNumber)
                Dim printArea As String = ws.PageSetup.PrintArea.ToString

                ' A print area larger or smaller than B3:E13, or one made of several ranges, fails
                ' the check.
                result.AddResult(printArea = "B3:E13" Or
                                    printArea = "$B$3:$E$13")
            Else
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
