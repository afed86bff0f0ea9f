' Checks that the sheet named 年間 shows values rather than formulas. The sheet is activated so that
' the application's active window reflects it, DisplayFormulas is read from that window, and the
' previously active sheet is activated again. A missing sheet or an exception records False.
Imports log4net
Imports Microsoft.Office.Interop.Excel

Public Class Q3_25
    Inherits Q3Base
    Private logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim res As New clsResult

        Try
            logger.Info("QE01")

            Dim wsTmp As _Worksheet = _Excel.App.ActiveSheet

            Dim numberSheetNumber As Integer = findSheetNumber("年間")
            If numberSheetNumber > 0 Then

                Dim ws As _Worksheet = _Excel.App.ActiveWorkbook.Sheets(numberSheetNumber)
                _Excel.App.ScreenUpdating = False

                ws.Activate()

                res.AddResult(Not _Excel.App.ActiveWindow.DisplayFormulas)

                ' Skipped when reading DisplayFormulas throws, so the 年間 sheet then stays active.
                wsTmp.Activate()
            Else
                res.AddResult(False)
            End If

        Catch ex As Exception
            logger.Warn("QE03")
            res.AddResult(False)
        Finally
            Try
                _Excel.App.ScreenUpdating = True
            Catch ex As Exception
            End Try
        End Try

        logger.Info("QE02")
        Return res.IsRight
    End Function
End Class
