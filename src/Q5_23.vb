' Checks the first shape on the 概要 sheet: if it is a picture, it must be visible and carry one of
' two accepted alternative texts, the same wording written in full-width or half-width katakana. A
' missing sheet, a sheet with no shapes or any exception adds False.
Option Compare Text

Public Class Q5_23
    Inherits Q5Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim objRes As New clsResult
        Try
            logger.Info("QE01")

            Dim sheetNo As Integer = findSheetNumber("概要")
            If (sheetNo > 0) Then
                Dim sheet1 As Microsoft.Office.Interop.Excel._Worksheet = _Excel.App.ActiveWorkbook.Sheets(sheetNo)

                If sheet1.Shapes.Count > 0 Then
                    ' Only Shapes.Item(1) is examined; any other shapes on the sheet are ignored.
                    If sheet1.Shapes.Item(1).Type = Microsoft.Office.Core.MsoShapeType.msoPicture Then
                        objRes.AddResult(sheet1.Shapes.Item(1).Visible = Microsoft.Office.Core.MsoTriState.msoTrue)
                        objRes.AddResult(sheet1.Shapes.Item(1).AlternativeText = "レンタルスペースの写真" OrElse sheet1.Shapes.Item(1).AlternativeText = "ﾚﾝﾀﾙｽﾍﾟｰｽの写真")
                    End If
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
