''' <summary>
''' Checks that the 8月入会者 sheet has frozen panes split after column 3, with no row split and the
''' first pane scrolled to column 1. Settings such as FreezePanes and SplitColumn are read from the
''' workbook's first window and reflect whichever sheet is active there. For that reason the target
''' sheet is activated with screen updating turned off, and the previously active sheet is activated
''' again after the checks. The Finally block turns screen updating back on and ignores any error
''' raised while doing so. A missing sheet or any exception adds False.
''' </summary>
Public Class Q5_25
    Inherits Q5Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim objRes As New clsResult
        Try
            logger.Info("QE01")
            Dim currentSheet As Microsoft.Office.Interop.Excel._Worksheet = _Excel.App.ActiveSheet
            Dim sheetNo As Integer = findSheetNumber("8月入会者")
            If (sheetNo > 0) Then

                Dim objBook As Microsoft.Office.Interop.Excel.Workbook
                objBook = _Excel.App.ActiveWorkbook
                '正答操作の対象のシート
                Dim sheet1 As Microsoft.Office.Interop.Excel._Worksheet = _Excel.App.ActiveWorkbook.Sheets(sheetNo)

                Dim objWindow As Microsoft.Office.Interop.Excel.Window
                objWindow = objBook.Windows(1)

                _Excel.App.ScreenUpdating = False
                sheet1.Activate()

                objRes.AddResult(objWindow.FreezePanes)
                objRes.AddResult(objWindow.SplitColumn = 3)
                objRes.AddResult(objWindow.SplitRow = 0)
                objRes.AddResult(objWindow.Panes(1).ScrollColumn = 1)

                currentSheet.Activate()
            Else
                objRes.AddResult(False)
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            objRes.AddResult(False)
        Finally
            Try
                _Excel.App.ScreenUpdating = True
            Catch Final As Exception
            End Try
        End Try
        logger.Info("QE02")
        Return objRes.IsRight
    End Function
End Class
