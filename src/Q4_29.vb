Option Compare Text

Imports log4net

Public Class Q4_29
    Inherits Q4Base

    Private logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>
    ''' Each check is added to a clsResult, and the answer returned is that object's IsRight once
    ''' checking ends or stops early; a missing sheet or any exception adds a failure instead of
    ''' throwing.
    ''' </summary>
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult

        Try
            logger.Info("QE01")
            ' A sheet index above zero counts as found; zero or less skips all formula checks and
            ' records a single failure.
            Dim sheetIndex = findSheetNumber("チケット売上")

            If sheetIndex > 0 Then
                Dim ws = CType(_Excel.App.ActiveWorkbook.Sheets(sheetIndex), Microsoft.Office.Interop.Excel._Worksheet)
                ' The form of G6 picks which formula every row from 6 to 47 must have. Option
                ' Compare Text makes these matches case-insensitive, so "=$h$3*d6" is accepted.
                For row = 6 To 47

                    ' Only these two cells change with the row; G6 and H6 are reread each pass to
                    ' choose the expected form.
                    Dim cellG = ws.Range("G" & row)
                    Dim cellH = ws.Range("H" & row)

                    '数量(大人)
                    If CStr(ws.Range("G6").Formula) = "=$H$3*[@来場者数大人]" Then
                        ' A structured reference reads the same on every row, so the same text is
                        ' expected on each row.
                        result.AddResult(CompFormula(CStr(cellG.Formula), "=$H$3*[@来場者数大人]"))
                    ElseIf CStr(ws.Range("G6").Formula) = "=$H$3*D6" Then
                        ' An A1 reference follows the row. For example, row 10 must hold
                        ' "=$H$3*D10".
                        result.AddResult(CompFormula(CStr(cellG.Formula), "=$H$3*D" & row & ""))
                    ElseIf CStr(ws.Range("G6").Formula) = "=H$3*[@来場者数大人]" Then
                        ' The row is absolute but the column relative, so the structured form is
                        ' still the same text on each row.
                        result.AddResult(CompFormula(CStr(cellG.Formula), "=H$3*[@来場者数大人]"))
                    ElseIf CStr(ws.Range("G6").Formula) = "=H$3*D6" Then
                        ' For example, with G6 as "=H$3*D6", row 20 must hold "=H$3*D20".
                        result.AddResult(CompFormula(CStr(cellG.Formula), "=H$3*D" & row & ""))

                    ElseIf CStr(ws.Range("G6").Formula) = "=[@来場者数大人]*$H$3" Then
                        ' Reversed operand order is accepted as well, giving eight accepted forms
                        ' in all for column G.
                        result.AddResult(CompFormula(CStr(cellG.Formula), "=[@来場者数大人]*$H$3"))
                    ElseIf CStr(ws.Range("G6").Formula) = "=D6*$H$3" Then
                        result.AddResult(CompFormula(CStr(cellG.Formula), "=D" & row & "*$H$3"))
                    ElseIf CStr(ws.Range("G6").Formula) = "=[@来場者数大人]*H$3" Then
                        result.AddResult(CompFormula(CStr(cellG.Formula), "=[@来場者数大人]*H$3"))
                    ElseIf CStr(ws.Range("G6").Formula) = "=D6*H$3" Then
                        result.AddResult(CompFormula(CStr(cellG.Formula), "=D" & row & "*H$3"))
                    Else
                        ' An unrecognised G6 form records one failure, and Exit For ends the row
                        ' loop, so the H column of this row and all later rows go unchecked.
                        result.AddResult(False)
                        Exit For
                    End If

                    '数量(小人)
                    If CStr(ws.Range("H6").Formula) = "=$I$3*[@来場者数小人]" Then
                        ' The eight accepted forms mirror those for column G, with I3 as the
                        ' multiplier and column E as the count; with H6 as "=I$3*E6", row 10 must
                        ' hold "=I$3*E10".
                        result.AddResult(CompFormula(CStr(cellH.Formula), "=$I$3*[@来場者数小人]"))
                    ElseIf CStr(ws.Range("H6").Formula) = "=$I$3*E6" Then
                        result.AddResult(CompFormula(CStr(cellH.Formula), "=$I$3*E" & row & ""))
                    ElseIf CStr(ws.Range("H6").Formula) = "=I$3*[@来場者数小人]" Then
                        result.AddResult(CompFormula(CStr(cellH.Formula), "=I$3*[@来場者数小人]"))
                    ElseIf CStr(ws.Range("H6").Formula) = "=I$3*E6" Then
                        result.AddResult(CompFormula(CStr(cellH.Formula), "=I$3*E" & row & ""))

                    ElseIf CStr(ws.Range("H6").Formula) = "=[@来場者数小人]*$I$3" Then
                        result.AddResult(CompFormula(CStr(cellH.Formula), "=[@来場者数小人]*$I$3"))
                    ElseIf CStr(ws.Range("H6").Formula) = "=E6*$I$3" Then
                        result.AddResult(CompFormula(CStr(cellH.Formula), "=E" & row & "*$I$3"))
                    ElseIf CStr(ws.Range("H6").Formula) = "=[@来場者数小人]*I$3" Then
                        result.AddResult(CompFormula(CStr(cellH.Formula), "=[@来場者数小人]*I$3"))
                    ElseIf CStr(ws.Range("H6").Formula) = "=E6*I$3" Then
                        result.AddResult(CompFormula(CStr(cellH.Formula), "=E" & row & "*I$3"))
                    Else
                        ' As for column G, this records one failure and stops checking the
                        ' remaining rows.
                        result.AddResult(False)
                        Exit For
                    End If

                    For column As Integer = 6 To 47
                        If CType(cellG.Text, String).Equals(True) OrElse CType(cellH.Text, String).Equals(True) Then
                            result.AddResult(False)
                        End If
                    Next

                Next
            Else
                ' No matching sheet means the answer cannot be right, so a failure is recorded
                ' rather than returning early.
                result.AddResult(False)
            End If

        Catch ex As Exception
            ' Any exception, such as a failed Excel call, is logged and recorded as a failure, so
            ' Mark still returns normally.
            logger.Warn("QE03")
            result.AddResult(False)
        End Try
        ' This line runs on every path, after success, a missing sheet or a caught exception.
        logger.Info("QE02")
        Return result.IsRight
    End Function
End Class
