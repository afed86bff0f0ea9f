' Grades a merge-and-center task on the sheet found by name: B1:F1 must be centered and merged
' into one five-column area. A1 and F2 must stay outside any wider merge. A missing sheet or an
' exception adds False, and result.IsRight is returned.
Imports log4net
Imports Excel = Microsoft.Office.Interop.Excel

Public Class Q3_01
    Inherits Q3Base

    Private logger As ILog
    Sub New()
        logger = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType)
    End Sub
    Protected Overrides Function Mark() As Boolean
        Dim result As clsResult = New clsResult
        Try
            logger.Info("QE01")
            Dim sheetNumber = findSheetNumber("営業所")
            If (sheetNumber > 0) Then
                Dim workSheet As Excel.Worksheet
                workSheet = _Excel.App.ActiveWorkbook.Sheets(sheetNumber)
                result.AddResult(workSheet.Range("B1:F1").HorizontalAlignment = Excel.Constants.xlCenter)
                ' B1's merge area spans B through F, five columns. A1 and F2 each having a
                ' one-column area rules out a merge that was extended left into column A or down
                ' across row 2.
                result.AddResult(workSheet.Range("B1").MergeArea.Columns.Count = 5)
                result.AddResult(workSheet.Range("A1").MergeArea.Columns.Count = 1)
                result.AddResult(workSheet.Range("F2").MergeArea.Columns.Count = 1)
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
