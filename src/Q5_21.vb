''' <summary>
''' Marks a workbook by finding the sheet named 予約状況, reading the alignment of C4:E4 and adding each
''' check to a clsResult, whose IsRight value Mark returns. A missing sheet or any exception adds a
''' False result, so the mark fails instead of throwing.
''' </summary>
Public Class Q5_21
    Inherits Q5Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim objRes As New clsResult
        Try
            logger.Info("QE01")

            Dim sheetNo As Integer = findSheetNumber("予約状況")
            ' An index of zero or less is taken as no such sheet, and the else branch then records
            ' a failure instead of skipping the checks.
            If (sheetNo > 0) Then
                Dim sheet1 As Microsoft.Office.Interop.Excel._Worksheet = _Excel.App.ActiveWorkbook.Sheets(sheetNo)
                ' Expects Center Across Selection over C4:E4 rather than merged cells, plus
                ' vertical centering. Both values must match.
                With sheet1.Range("C4:E4")
                    objRes.AddResult(.HorizontalAlignment = Microsoft.Office.Interop.Excel.Constants.xlCenterAcrossSelection)
                    objRes.AddResult(.VerticalAlignment = Microsoft.Office.Interop.Excel.Constants.xlCenter)
                End With
            Else
                objRes.AddResult(False)
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            objRes.AddResult(False)
        End Try
        logger.Info("QE02")
        Return objRes.IsRight
    End Function
End Class
