' Checks that the print area of the 表彰者 sheet is exactly B1:E7. A missing sheet or any exception
' records a failure.
Option Compare Text
Imports Microsoft.Office.Interop

Public Class Q4_15
    Inherits Q4Base
    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Sub New()
    End Sub

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        Try
            logger.Info("QE01")

            Dim sheetNumber As Integer = findSheetNumber("表彰者")

            If (sheetNumber > 0) Then
                Dim hyousyousha As Excel.Worksheet
                hyousyousha = _Excel.App.ActiveWorkbook.Sheets(sheetNumber)

                Dim printArea As String = hyousyousha.PageSetup.PrintArea

                ' PrintArea comes back as an absolute A1 reference, so the expected text carries
                ' dollar signs. Option Compare Text makes this comparison case-insensitive.
                result.AddResult(printArea = "$B$1:$E$7")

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
