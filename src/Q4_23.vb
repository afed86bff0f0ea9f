Imports Microsoft.Office.Interop

''' <summary>
''' Checks that the conditional formatting rules were removed from 地区別集計.
''' </summary>
Public Class Q4_23
    Inherits Q4Base
    ''' <summary>
    ''' Marks the answer by locating the 地区別集計 sheet in the active workbook and passing only when
    ''' its used range holds no conditional formatting rules, while a missing sheet or any exception
    ''' records a failure.
    ''' </summary>
    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Sub New()
    End Sub

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        Try
            logger.Info("QE01")

            Dim sheetNumber As Integer = findSheetNumber("地区別集計")

            ' A sheet number of zero or less is treated as the sheet not being found.
            If (sheetNumber > 0) Then
                Dim chiiki As Excel.Worksheet
                chiiki = _Excel.App.ActiveWorkbook.Sheets(sheetNumber)


                '「地区別集計」シートの条件付き書式ルールを確認
                result.AddResult(chiiki.UsedRange.FormatConditions.Count = 0)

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
