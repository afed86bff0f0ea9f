' Checks that the sales sheet's window freezes only the first row, with no frozen columns and the
' top pane scrolled to row 1. Screen updating is switched off while that sheet is briefly
' activated. The previously active sheet is then reactivated, and updating is turned back on even
' after a failure.
Imports log4net
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel

Public Class Q1_31
    Inherits Q1Base
    Private logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    '旅行代理店（R3.3.23）
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        Try
            logger.Info("QE01")

            ' Kept so the user's own sheet can be reactivated once the window settings are read.
            Dim wsActive As Excel._Worksheet = _Excel.App.ActiveSheet
            Dim intSheetNum As Integer = findSheetNumber("10月売上")
            If intSheetNum > 0 Then
                Dim wb As Workbook = _Excel.App.ActiveWorkbook
                Dim ws As Excel._Worksheet = _Excel.App.ActiveWorkbook.Sheets(intSheetNum)
                Dim win As Window = wb.Windows(1)

                _Excel.App.ScreenUpdating = False

                ws.Activate()

                result.AddResult(win.FreezePanes)
                result.AddResult(win.SplitRow = 1)
                result.AddResult(win.SplitColumn = 0)
                result.AddResult(win.Panes(1).ScrollRow = 1)

                wsActive.Activate()
            Else
                result.AddResult(False)
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        Finally
            ' Errors while restoring screen updating are ignored so they cannot replace the mark.
            Try
                _Excel.App.ScreenUpdating = True
            Catch ex As Exception

            End Try
        End Try
        logger.Info("QE02")

        Return result.IsRight
    End Function
End Class
