' Checks the window of the sheet named チケット売上 for a split, unfrozen panes layout divided below row
' 4 with no column split. Window split settings apply to the active sheet. For that reason the
' sheet is activated for the checks, and afterwards the sheet that was active before is activated
' again.
Imports log4net

Public Class Q4_30
    Inherits Q4Base

    Private logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult

        Try
            logger.Info("QE01")
            Dim savedActiveSheet = CType(_Excel.App.ActiveSheet, Microsoft.Office.Interop.Excel._Worksheet)
            Dim sheetIndex = findSheetNumber("チケット売上")

            If sheetIndex > 0 Then
                Dim wb = _Excel.App.ActiveWorkbook
                Dim ws = CType(_Excel.App.ActiveWorkbook.Sheets(sheetIndex), Microsoft.Office.Interop.Excel._Worksheet)

                With wb.Windows(1)
                    ' Screen updating is turned off to hide the sheet switching. The Finally block
                    ' turns it back on even after an error and ignores any failure there.
                    _Excel.App.ScreenUpdating = False

                    ws.Activate()
                    result.AddResult(.Split)
                    result.AddResult(.FreezePanes = False)
                    result.AddResult(.SplitColumn = 0)
                    result.AddResult(.SplitRow = 4)
                    savedActiveSheet.Activate()
                End With
            Else
                result.AddResult(False)
            End If

        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        Finally
            Try
                _Excel.App.ScreenUpdating = True
            Catch ex As Exception
            End Try
        End Try
        logger.Info("QE02")
        Return result.IsRight
    End Function
End Class
