' Grades the sheet named 年間 by comparing cell text and formula strings: the headers and period
' labels in B14:C17, growth-rate formulas in C15:C17 that read F11 on the quarter sheets, empty
' cells D14:D17, and the values in C5, C6 and C12. Option Compare Text makes every comparison
' case-insensitive.
Option Compare Text

Imports log4net
Imports Microsoft.Office.Interop.Excel

Public Class Q3_26
    Inherits Q3Base
    Private logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim res As New clsResult
        logger.Info("QE01")

        Try

            Dim numberSheetNumber As Integer = findSheetNumber("年間")
            If numberSheetNumber > 0 Then

                Dim ws As _Worksheet = _Excel.App.ActiveWorkbook.Sheets(numberSheetNumber)

                res.AddResult(ws.Range("C14").Text = "増加率")
                ' Formulas are compared as text, so each must read exactly this way; C15, for
                ' example, is the change in F11 from 1Q to 2Q divided by the 1Q value.
                res.AddResult(ws.Range("C15").Formula = "=('2Q'!F11-'1Q'!F11)/'1Q'!F11")
                res.AddResult(ws.Range("C16").Formula = "=('3Q'!F11-'2Q'!F11)/'2Q'!F11")
                res.AddResult(ws.Range("C17").Formula = "=('4Q'!F11-'3Q'!F11)/'3Q'!F11")

                res.AddResult(ws.Range("B14").Text = "期間")
                res.AddResult(ws.Range("B15").Text = "1Q - 2Q")
                res.AddResult(ws.Range("B16").Text = "2Q - 3Q")
                res.AddResult(ws.Range("B17").Text = "3Q - 4Q")

                For i = 14 To 17
                    res.AddResult(ws.Range("D" & i).Text = "")
                Next
                res.AddResult(ws.Range("C5").Text = "予算")
                ' Text is the displayed string, so either of two display forms of the value
                ' passes.
                res.AddResult(ws.Range("C6").Text = "13,500" Or ws.Range("C6").Text = "13500000")
                res.AddResult(ws.Range("C12").Text = "48,620" Or ws.Range("C12").Text = "48620000")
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
