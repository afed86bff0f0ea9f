' Grades the formula in E4 of the 表彰者 sheet. It counts the commas in the formula to pick a
' matching SORT pattern over H4:H7, and it also requires that E4 does not display the spill error
' text. A missing sheet or any exception records a failure.
Option Compare Text
Imports Microsoft.Office.Interop

Public Class Q4_14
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

                Dim formulaString As String = ""
                Dim formu As String = hyousyousha.Range("E4").Formula
                Dim commaCount As Integer = 0
                ' The comma count gives the number of optional SORT arguments. For example,
                ' "=SORT(H4:H7,1,1)" has two commas and selects the two-argument pattern.
                For i As Integer = 1 To Len(formu)
                    If (Mid(formu, i, 1) = ",") Then
                        commaCount += 1
                    End If
                Next
                Select Case commaCount
                    Case 0
                        formulaString = "=SORT\(H4:H7\)"
                    Case 1
                        ' [1]* accepts an omitted argument or "1", so both "=SORT(H4:H7,)" and
                        ' "=SORT(H4:H7,1)" fit.
                        formulaString = "=SORT\(H4:H7,[1]*\)"
                    Case 2
                        formulaString = "=SORT\(H4:H7,[1]*,[1]*\)"
                    Case 3
                        ' The fourth argument may be omitted, 0 or FALSE. Option Compare Text does
                        ' not affect Regex, so this match is case-sensitive.
                        formulaString = "=SORT\(H4:H7,[1]*,[1]*,(|0|FALSE)\)"
                    Case Else
                        result.AddResult(False)
                End Select

                ' IsMatch is not anchored, so the pattern may match anywhere inside the formula
                ' text.
                result.AddResult(System.Text.RegularExpressions.Regex.IsMatch(formu, formulaString))
                result.AddResult(CStr(hyousyousha.Range("E4").Text) <> "#スピル!")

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
