' Checks that the first table on the sheet named チケット売上 spans exactly B5:I47 and uses the
' TableStyleLight17 style.
Option Compare Text

Imports log4net

Public Class Q4_27
    Inherits Q4Base

    Private logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult

        Try
            logger.Info("QE01")
            Dim sheetIndex = findSheetNumber("チケット売上")

            If sheetIndex > 0 Then
                Dim ws = CType(_Excel.App.ActiveWorkbook.Sheets(sheetIndex), Microsoft.Office.Interop.Excel._Worksheet)

                If ws.ListObjects.Count > 0 Then
                    ' Only the first table is checked, and any other tables on the sheet are
                    ' ignored.
                    Dim table = ws.ListObjects(1).Range

                    ' Both sides produce Address in the same default absolute form, so a table of
                    ' any other size or position fails, even one covering B5:I48.
                    result.AddResult(table.Address = ws.Range("B5:I47").Address)
                    result.AddResult(CType(table.ListObject.TableStyle, Microsoft.Office.Interop.Excel.TableStyle).Name = "TableStyleLight17") 'スタイル
                Else
                    result.AddResult(False)
                End If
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
