' Checks the 第4四半期 sheet of the active workbook for fixed label and price text in E4, F4:F7, G4
' and I2. Each comparison is added to a clsResult, a missing sheet or any exception adds False,
' and Mark returns that result's IsRight.
Option Compare Text
Imports Microsoft.Office.Interop

Public Class Q5_03 : Inherits Q5Base
    Dim logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>
    ''' チェック実処理
    ''' </summary>
    ''' <returns>True:OK False:NG</returns>
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        Dim idx As Integer
        Dim sheet As Excel._Worksheet

        Try
            logger.Info("QE01")

            ' findSheetNumber's value is used as a Sheets index, and only a positive value is
            ' treated as a found sheet.
            idx = findSheetNumber("第4四半期")

            If idx > 0 Then

                sheet = _Excel.App.ActiveWorkbook.Sheets(idx)

                ' Formula gives the cell's entered text, so the prices pass only as typed
                ' constants; a cell holding a formula that evaluates to 2100 would not match
                ' "2100".
                Dim F4str As String = sheet.Range("F4").Formula
                result.AddResult(F4str = "販売価格")
                Dim F5str As String = sheet.Range("F5").Formula
                result.AddResult(F5str = "2100")
                Dim F6str As String = sheet.Range("F6").Formula
                result.AddResult(F6str = "8000")
                Dim F7str As String = sheet.Range("F7").Formula
                result.AddResult(F7str = "1750")
                Dim E4str As String = sheet.Range("E4").Formula
                result.AddResult(E4str = "種類")
                Dim G4str As String = sheet.Range("G4").Formula
                result.AddResult(G4str = "数量")


                Dim I2str As String = sheet.Range("I2").Formula
                result.AddResult(I2str = "みなと酒店")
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
