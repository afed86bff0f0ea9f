' Checks that formulas, rather than values, are displayed on the 年間集計 sheet. DisplayFormulas
' belongs to the window and reflects the window's active sheet. The sheet is therefore activated
' with screen updating off, the setting is read, and the previously active sheet is restored.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Core
Imports Excel = Microsoft.Office.Interop.Excel


Public Class Q2_17
    Inherits Q2Base

    ''' <summary> ログ </summary>
    Private ReadOnly logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)


    ''' <summary>採点</summary>
    ''' <remarks>[Excelのオプション]ダイアログボックスの確認</remarks>
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult

        Try
            logger.Info("QE01")
            Dim wsOri As Excel.Worksheet = _Excel.App.ActiveSheet

            _Excel.App.ScreenUpdating = False   'アクティブにする際に画面更新が入るのを抑止する
            Dim sheetNumber As Integer = findSheetNumber("年間集計")

            If sheetNumber > 0 Then
                Dim ws As Excel.Worksheet = _Excel.App.ActiveWorkbook.Sheets(sheetNumber)
                ws.Activate()
                result.AddResult(_Excel.App.ActiveWindow.DisplayFormulas = True)

                If Not IsNothing(wsOri) Then
                    wsOri.Activate()
                End If

            Else
                result.AddResult(False)
            End If

        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)

        Finally
            Try
                ' This runs in Finally, so screen updating comes back even after a failed check.
                ' Its own Try keeps a failure here from replacing the mark.
                _Excel.App.ScreenUpdating = True   '元に戻す
            Catch ex As Exception
            End Try

        End Try
        logger.Info("QE02")
        Return result.IsRight()

    End Function
End Class
