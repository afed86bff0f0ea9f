' Checks the 概要 sheet: cells A30 and A31 must hold given bullet items, each accepted in full-width
' or half-width katakana, and A29 and A32 must be left-aligned with an indent level of 1. A
' missing sheet or any exception adds False instead.
Option Compare Text

Public Class Q5_24
    Inherits Q5Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim objRes As New clsResult
        Try
            logger.Info("QE01")

            Dim sheetNo As Integer = findSheetNumber("概要")
            If (sheetNo > 0) Then
                Dim sheet1 As Microsoft.Office.Interop.Excel._Worksheet = _Excel.App.ActiveWorkbook.Sheets(sheetNo)
                ' Either spelling passes, and an empty cell fails both; under Option Compare Text
                ' these comparisons follow text ordering, not binary ordering.
                objRes.AddResult(CStr(sheet1.Range("A30").Value) = "・ホワイトボード" OrElse CStr(sheet1.Range("A30").Value) = "・ﾎﾜｲﾄﾎﾞｰﾄﾞ")
                objRes.AddResult(CStr(sheet1.Range("A31").Value) = "・プロジェクター" OrElse CStr(sheet1.Range("A31").Value) = "・ﾌﾟﾛｼﾞｪｸﾀｰ")

                objRes.AddResult(sheet1.Range("A29").IndentLevel = 1)
                objRes.AddResult(sheet1.Range("A29").HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft)
                objRes.AddResult(sheet1.Range("A32").IndentLevel = 1)
                objRes.AddResult(sheet1.Range("A32").HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft)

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
