Option Compare Text
Imports Microsoft.Office.Interop.Excel

Public Class Q5_02
    Inherits Q5Base
    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim res As New clsResult

        Try
            logger.Info("QE01")
            Dim tmpSheetNo As Integer = findSheetNumber("取扱商品")

            If (tmpSheetNo > 0) Then

                Dim tmpBook As Workbook = _Excel.App.ActiveWorkbook
                Dim tmpSheet As _Worksheet = tmpBook.Sheets(tmpSheetNo)

                ' Row 5 is checked only by its formula; its font is not tested.
                If CompFormula(tmpSheet.Range("I5").Formula, "=H5－G5") Then
                    For LineNo As Integer = 6 To 30
                        Dim tmpFont As Font = tmpSheet.Range("I" & LineNo).Font

                        res.AddResult(CompFormula(tmpSheet.Range("I" & LineNo).Formula, "=H" & LineNo & "-G" & LineNo))
                        ' Size is rounded to an integer by CInt before comparing, and the colour
                        ' is compared as a whole number against a fixed value.
                        res.AddResult(CInt(tmpFont.Size) = 11)
                        res.AddResult(tmpFont.Name.ToString = "游ゴシック")
                        res.AddResult(CInt(tmpFont.Color) = 6567712)
                        res.AddResult(tmpFont.FontStyle.ToString = "太字")
                        If (res.IsRight = False) Then Exit For
                    Next
                Else
                    res.AddResult(False)
                End If

            Else
                res.AddResult(False)
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            res.AddResult(False)
        End Try
        logger.Info("QE02")

        Return res.IsRight

    End Function



End Class
