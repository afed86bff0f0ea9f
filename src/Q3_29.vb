' Grades the formulas in E4:E17 of the sheet named 商品リスト. The formula found in E4 picks one of
' four accepted forms, and each row from 4 to 17 is then compared with that form through
' CompFormula. An unrecognized E4 records False for each of the 14 rows. Option Compare Text makes
' the E4 tests case-insensitive.
Option Compare Text

Imports log4net
Imports Microsoft.Office.Interop.Excel

Public Class Q3_29
    Inherits Q3Base
    Private logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim res As New clsResult
        logger.Info("QE01")

        Try
            Dim tableSheetNumber As Integer = findSheetNumber("商品リスト")
            If tableSheetNumber > 0 Then
                Dim ws As _Worksheet = _Excel.App.ActiveWorkbook.Sheets(tableSheetNumber)

                For i As Integer = 4 To 17
                    Dim cl As Range = ws.Range("E" & i)

                    ' Structured references are expected verbatim in every row, while cell
                    ' references follow the row: with E4 =RIGHT(B4,1), row 9 must hold
                    ' =RIGHT(B9,1).
                    If ws.Range("E4").Formula = "=RIGHT([@商品番号],1)" Then
                        res.AddResult(CompFormula(cl.Formula, "=RIGHT([@商品番号],1)"))
                    ElseIf ws.Range("E4").Formula = "=RIGHT(B4,1)" Then
                        res.AddResult(CompFormula(cl.Formula, "=RIGHT(B" & i & ",1)"))
                    ElseIf ws.Range("E4").Formula = "=RIGHT([@商品番号])" Then
                        res.AddResult(CompFormula(cl.Formula, "=RIGHT([@商品番号])"))
                    ElseIf ws.Range("E4").Formula = "=RIGHT(B4)" Then
                        res.AddResult(CompFormula(cl.Formula, "=RIGHT(B" & i & ")"))
                    Else
                        res.AddResult(False)
                    End If
                Next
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
