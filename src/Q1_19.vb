Imports log4net
Imports Microsoft.Office.Interop.Excel
''' <summary>
''' Checks whether the "商品一覧" sheet of the active workbook is set to print in portrait with specific
''' margins. Mark finds the sheet by name and records one pass/fail entry per page-setup property in
''' a clsResult, then returns its IsRight. A missing sheet, or an exception during the check, adds a
''' single failing entry instead.
''' </summary>
Public Class Q1_19
    Inherits Q1Base

    Dim logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim objResult As New clsResult
        Try
            logger.Info("QE01")
            Dim idx As Integer = findSheetNumber("商品一覧")
            ' An index of zero or less is treated as the sheet not being found.
            If idx > 0 Then
                Dim ws As Worksheet = DirectCast(_Excel.App.ActiveWorkbook.Sheets(idx), Worksheet)
                'P1_19_2.xlsxの現在開かれているシートを対象に、
                'ページ設定のシート印刷について、以下の通りになっているかどうかを判定するプログラムを作成してください。

                With ws.PageSetup
                    '1.印刷の向きが「縦」
                    objResult.AddResult(.Orientation = XlPageOrientation.xlPortrait)
                    '2.余白の設定が「広い」に設定されている
                    objResult.AddResult(.LeftMargin = 72)
                    ' Margins are in points, so 72 is one inch per side; the comparison is exact,
                    ' so a nearby value fails.
                    objResult.AddResult(.RightMargin = 72)
                    objResult.AddResult(.TopMargin = 72)
                    objResult.AddResult(.BottomMargin = 72)
                    ' 36 points is half an inch for the header and footer margins.
                    objResult.AddResult(.HeaderMargin = 36)
                    objResult.AddResult(.FooterMargin = 36)
                End With
            Else
                ' Records a failure so a missing sheet is not judged on zero entries.
                objResult.AddResult(False)
            End If

        Catch ex As Exception
            logger.Warn("QE03")
            ' Any exception while reading the page setup records a failure.
            objResult.AddResult(False)
        End Try

        logger.Info("QE02")
        Return objResult.IsRight
    End Function
End Class
