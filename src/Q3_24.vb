' Grades the freeze panes on the sheet named 開講コース. It activates that sheet in the workbook's
' first window and records whether panes are frozen, where the split sits and where the top-left
' pane is scrolled, then reactivates the sheet that was active before. BeforeOpen closes Office
' through CloseOffice(False) and then calls the base BeforeOpen with False, whatever isRestore
' was.
Imports log4net
Imports Microsoft.Office.Interop.Excel

Public Class Q3_24
    Inherits Q3Base
    Private logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Public Overrides Sub BeforeOpen(Optional isRestore As Boolean = False)
        _Excel.CloseOffice(False)
        MyBase.BeforeOpen(False)
    End Sub

    Protected Overrides Function Mark() As Boolean
        Dim res As New clsResult

        Try
            logger.Info("QE01")

            Dim wsTmp As _Worksheet = _Excel.App.ActiveSheet

            _Excel.App.ScreenUpdating = False

            Dim freeSheetNumber As Integer = findSheetNumber("開講コース")
            If freeSheetNumber > 0 Then

                Dim wb As Workbook = _Excel.App.ActiveWorkbook
                Dim ws As _Worksheet = _Excel.App.ActiveWorkbook.Sheets(freeSheetNumber)

                Dim wnd As Window = wb.Windows(1)

                ws.Activate()

                res.AddResult(wnd.FreezePanes)
                ' SplitRow and SplitColumn count the rows and columns before the split, so
                ' freezing at D4 gives 3 and 3.
                res.AddResult(wnd.SplitRow = 3)
                res.AddResult(wnd.SplitColumn = 3)
                res.AddResult(wnd.Panes(1).ScrollRow = 1)
                res.AddResult(wnd.Panes(1).ScrollColumn = 1)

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
