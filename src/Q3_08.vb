' Grades a hyperlink in D1 of the named sheet. D1 must show the store text, its first hyperlink
' must have the expected address and screen tip, and C1, E1 and D2 must have no hyperlink. A
' missing sheet, a D1 without hyperlinks or an exception adds False.
Imports log4net
Imports Excel = Microsoft.Office.Interop.Excel

Public Class Q3_08
    Inherits Q3Base

    Private logger As ILog
    Sub New()
        logger = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType)
    End Sub

    Protected Overrides Function Mark() As Boolean
        Dim result As clsResult = New clsResult
        Try
            logger.Info("QE01")
            Dim sheetNumber = findSheetNumber("商品")
            If (sheetNumber > 0) Then
                Dim workSheet As Excel.Worksheet
                workSheet = _Excel.App.ActiveWorkbook.Sheets(sheetNumber)
                ' This file has no Option Compare Text and Equals is ordinal, so full-width and
                ' half-width katakana differ; both spellings are therefore accepted explicitly.
                result.AddResult(workSheet.Range("D1").Text.Equals("オンラインストア") OrElse workSheet.Range("D1").Text.Equals("ｵﾝﾗｲﾝｽﾄｱ"))
                ' The count check keeps Hyperlinks.Item(1) from being read when D1 has no link.
                If workSheet.Range("D1").Hyperlinks.Count <> 0 Then
                    result.AddResult(workSheet.Range("D1").Hyperlinks.Item(1).Address.Equals("https://www.karadashop.xx.xx/"))
                    result.AddResult(workSheet.Range("D1").Hyperlinks.Item(1).ScreenTip.Equals("オンラインストアを表示") OrElse workSheet.Range("D1").Hyperlinks.Item(1).ScreenTip.Equals("ｵﾝﾗｲﾝｽﾄｱを表示"))
                Else
                    result.AddResult(False)
                End If
                result.AddResult(workSheet.Range("C1").Hyperlinks.Count = 0)
                result.AddResult(workSheet.Range("E1").Hyperlinks.Count = 0)
                result.AddResult(workSheet.Range("D2").Hyperlinks.Count = 0)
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
