' Grades a table formula in D6:D11 of the named sheet that multiplies each row's 2022年度売上 by the
' named value 目標増益率, in either operand order. The order found in D6 decides which exact text every
' row must match. C6 is also checked, so that a formula entered one column to the left fails.
Option Compare Text
Imports log4net
Imports Excel = Microsoft.Office.Interop.Excel

Public Class Q3_05
    Inherits Q3Base

    Private logger As ILog
    Sub New()
        logger = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType)
    End Sub
    Protected Overrides Function Mark() As Boolean
        Dim result As clsResult = New clsResult
        Try
            logger.Info("QE01")
            Dim sheetNumber = findSheetNumber("目標")
            If (sheetNumber > 0) Then
                Dim workSheet As Excel.Worksheet
                workSheet = _Excel.App.ActiveWorkbook.Sheets(sheetNumber)
                If workSheet.Range("D6").Formula = "=[@2022年度売上]*目標増益率" Then
                    ' A structured reference with @ reads the same in every row of a calculated
                    ' column, so one formula text is compared for rows 6 through 11. The loop
                    ' stops once result is no longer right.
                    For row As Integer = 6 To 11
                        Dim rangeD As Excel.Range
                        rangeD = workSheet.Range("D" & row)
                        result.AddResult(rangeD.Formula = "=[@2022年度売上]*目標増益率")
                        If Not result.IsRight Then
                            Exit For
                        End If
                    Next
                ElseIf workSheet.Range("D6").Formula = "=目標増益率*[@2022年度売上]" Then
                    For row As Integer = 6 To 11
                        Dim rangeD As Excel.Range
                        rangeD = workSheet.Range("D" & row)
                        result.AddResult(rangeD.Formula = "=目標増益率*[@2022年度売上]")
                        If Not result.IsRight Then
                            Exit For
                        End If
                    Next
                Else
                    result.AddResult(False)
                End If
                ' C6 is tested with BeginWith against both possible openings of the formula.
                result.AddResult(Not BeginWith(workSheet.Range("C6").Formula, "=[@2022年度売上]"))
                result.AddResult(Not BeginWith(workSheet.Range("C6").Formula, "=目標増益率"))
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        End Try
        logger.Info("QE02")
        Return result.IsRight
    End Function

End Class
