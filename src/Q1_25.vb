' Grades the formulas in E4:E28 on the 会員名簿 sheet. The formula in E4 decides which form is
' expected: either the structured reference =LOWER([@英字]) in every row, or a relative formula that
' points at column D of the same row. Rows are checked one at a time, and the loop stops at the
' first mismatch.
Option Compare Text
Imports Microsoft.Office.Interop
Imports log4net

Public Class Q1_25
    Inherits Q1Base
    Private logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean

        Dim ret As New clsResult

        Try
            logger.Info("QE01")

            Dim sheet_no As Integer = findSheetNumber("会員名簿")
            If sheet_no > 0 Then
                With _Excel.App.ActiveWorkbook
                    Dim ws As Excel._Worksheet = CType(_Excel.App.ActiveWorkbook.Sheets(sheet_no), Excel._Worksheet)
                    Dim row As Integer = 4

                    ' The loop body runs for rows 4 to 28 inclusive, which is 25 cells.
                    Do
                        Dim cell As Excel.Range
                        cell = ws.Range("E" + row.ToString())
                        ' E4 is read again on each pass, so the branch chosen stays the same for
                        ' every row.
                        If CStr(ws.Range("E4").Formula) = "=LOWER([@英字])" Then
                            ' String.Equals is ordinal and case-sensitive, unlike the =
                            ' comparisons that Option Compare Text governs.
                            ret.AddResult(CStr(cell.Formula).Equals("=LOWER([@英字])"))
                            ' Once any row fails, the remaining rows are not examined.
                            If Not ret.IsRight Then
                                Exit Do
                            End If
                        ElseIf CStr(ws.Range("E4").Formula) = "=LOWER(D4)" Then
                            ' The expected text is rebuilt for each row, so row 10 must hold
                            ' =LOWER(D10).
                            ret.AddResult(CStr(cell.Formula) = "=LOWER(D" + row.ToString() + ")")
                            If Not ret.IsRight Then
                                Exit Do
                            End If
                        Else
                            ' If E4 has neither form, this branch adds a False for each of the 25
                            ' rows without leaving the loop.
                            ret.AddResult(False)

                        End If
                        row += 1
                    Loop Until row > 28
                End With
            Else
                ret.AddResult(False)
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            ret.AddResult(False)
        End Try

        logger.Info("QE02")

        Return ret.IsRight

    End Function

End Class
