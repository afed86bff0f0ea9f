' Checks the page setup of the 改善ポイント sheet: portrait orientation and fixed left, right, top,
' bottom, header and footer margins, each compared for exact equality.
Imports Microsoft.Office.Interop

Public Class Q4_18
    Inherits Q5Base
    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Sub New()
    End Sub

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        Try
            logger.Info("QE01")
            Dim sheetNumber As Integer = findSheetNumber("改善ポイント")
            If (sheetNumber > 0) Then
                Dim ws As Excel.Worksheet
                ws = _Excel.App.ActiveWorkbook.Sheets(sheetNumber)

                Dim setup As Excel.PageSetup
                setup = ws.PageSetup

                '「印刷の向き」を「縦方向」に設定
                result.AddResult(setup.Orientation = Excel.XlPageOrientation.xlPortrait)

                '左余白と右余白を「18」に設定
                result.AddResult(setup.LeftMargin = 18)
                ' Excel reports margins in points, so the expected values are point amounts,
                ' compared without any tolerance.
                result.AddResult(setup.RightMargin = 18)

                '上余白と下余白を「54」に設定
                result.AddResult(setup.TopMargin = 54)
                result.AddResult(setup.BottomMargin = 54)

                'ヘッダー余白とフッター余白を設定
                result.AddResult(setup.HeaderMargin = (0.6 * 36))
                ' 0.6 * 36 evaluates to 21.6 as a Double, and both margins are compared against
                ' that value exactly.
                result.AddResult(setup.FooterMargin = (0.6 * 36))


                ' Releases this method's reference to the PageSetup COM object after the last
                ' read.
                setup = Nothing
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
