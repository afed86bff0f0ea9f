''' <summary>
''' Checks the first table on the 8月入会者 sheet: last-column emphasis must be on, while the total row,
''' first-column emphasis, filter buttons and banded columns must all be off. The code reaches the
''' table through its Range and goes back through Range.ListObject, which is the same table. A
''' missing sheet, a sheet without tables or any exception adds False.
''' </summary>
Public Class Q5_26
    Inherits Q5Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim objRes As New clsResult
        Try
            logger.Info("QE01")

            Dim sheetNo As Integer = findSheetNumber("8月入会者")
            If (sheetNo > 0) Then
                Dim sheet1 As Microsoft.Office.Interop.Excel._Worksheet = _Excel.App.ActiveWorkbook.Sheets(sheetNo)
                If sheet1.ListObjects.Count > 0 Then
                    Dim objRange As Microsoft.Office.Interop.Excel.Range = sheet1.ListObjects(1).Range
                    objRes.AddResult(objRange.ListObject.ShowTableStyleLastColumn)

                    objRes.AddResult(objRange.ListObject.ShowTotals = False)
                    objRes.AddResult(objRange.ListObject.ShowTableStyleFirstColumn = False)
                    objRes.AddResult(objRange.ListObject.ShowAutoFilterDropDown = False)
                    objRes.AddResult(objRange.ListObject.ShowTableStyleColumnStripes = False)

                Else
                    objRes.AddResult(False)
                End If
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
