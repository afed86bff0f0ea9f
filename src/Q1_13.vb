' Marks the first table on 売上一覧 by the first cell of each data row: that cell's formula text is
' checked against the row's 1-based position in the table.
Imports MOS365.clsOfficeQuest
Imports Microsoft.Office.Interop


Public Class Q1_13
    Inherits MOS365.Q1Base

    Dim logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult()

        Try
            logger.Info("QE01")
            Dim sheetnumber As Integer = Me.findSheetNumber("売上一覧")
            If sheetnumber > 0 Then
                Dim targetSheet As Excel._Worksheet = CType(_Excel.App.ActiveWorkbook.Sheets(sheetnumber), Excel._Worksheet)
                ' With no table on the sheet the loop is skipped and no result is appended.
                If targetSheet.ListObjects.Count > 0 Then
                    Dim lr As Excel.Range = targetSheet.ListObjects(1).Range
                    ' ListRows covers data rows only, so row 1 is the first row below the header.
                    ' For example, the third data row's first cell is passed to BeginWith together
                    ' with "3".
                    For row As Integer = 1 To lr.ListObject.ListRows.Count
                        Dim rangea As Microsoft.Office.Interop.Excel.Range = lr.ListObject.ListRows(row).Range.Item(1)
                        result.AddResult(clsOfficeQuest.BeginWith(CType(rangea.Formula, String), CType(row, String)))
                    Next
                End If
            Else
                result.AddResult(False)
            End If
        Catch ex As Exception
            result.AddResult(False)
            logger.Warn("QE03")
        End Try

        logger.Info("QE02")
        Return result.IsRight

    End Function

End Class
