' Grades a hyperlink task on the sheet found by name: G1 must show the expected text and carry
' exactly one hyperlink with the expected target and name, while the neighbouring cells F1, H1 and
' G2 carry none. Each check goes into result; a missing sheet or any exception adds False, and
' result.IsRight is returned.
Option Compare Text
Imports log4net
Imports Excel = Microsoft.Office.Interop.Excel
Public Class Q2_35
    Inherits Q2Base

    Private logger As ILog
    Sub New()
        logger = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType)
    End Sub

    Protected Overrides Function Mark() As Boolean
        Dim result As clsResult = New clsResult
        Try
            logger.Info("QE01")
            Dim sheetNumber = findSheetNumber("売上数量")
            If sheetNumber > 0 Then
                Dim workSheet As Excel.Worksheet
                workSheet = _Excel.App.ActiveWorkbook.Sheets(sheetNumber)
                result.AddResult(workSheet.Range("G1").Text = "商品情報")
                result.AddResult(workSheet.Range("G1").Hyperlinks.Count = 1)
                ' Equals is ordinal and ignores Option Compare Text, so the address must match
                ' exactly, while the = checks on the text and name ignore case.
                result.AddResult(workSheet.Range("G1").Hyperlinks(1).Address.Equals("https://www.fomfoods.xx.xx/umeboshi/"))
                result.AddResult(workSheet.Range("G1").Hyperlinks(1).Name = "商品情報")
                result.AddResult(workSheet.Range("F1").Hyperlinks.Count = 0)
                result.AddResult(workSheet.Range("H1").Hyperlinks.Count = 0)
                result.AddResult(workSheet.Range("G2").Hyperlinks.Count = 0)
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
