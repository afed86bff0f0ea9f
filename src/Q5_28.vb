' Grades whether the AVERAGE formula in K5 of the 年度別入会者 sheet was filled down to K10 and left out
' of K11. Mark finds the sheet, reads K5 and takes one of two checking paths. If K5 matches the
' expected range form, rows 5 to 10 are each compared with their own range formula. Otherwise, if
' K5 is an AVERAGE that names every cell from B5 to I5, rows 6 to 10 are checked as comma lists
' and must match K5 once row numbers are removed. Each check is added to one clsResult, and its
' IsRight is the grade.
Option Compare Text

Imports log4net

''' <summary>
''' 問28
''' 年度別入会者シートのセルK5に入力されている数式を、セルK10までコピーしてください。
''' </summary>
Public Class Q5_28
    Inherits Q5Base

    ''' <summary>
    ''' Each class gets its own logger, keyed by the declaring type, so the log shows which question
    ''' was graded.
    ''' </summary>
    Private logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    '===========================================================================
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult

        ' Any exception from the Excel interop calls is caught below and recorded as a failed
        ' check, so it does not escape Mark.
        Try

            logger.Info("QE01")
            ' (1) 年度別入会者
            Dim sheetNo As Integer = findSheetNumber("年度別入会者")
            ' A sheet number of zero or less means the sheet was not found, and the answer fails
            ' outright.
            If sheetNo > 0 Then

                'K5の式をK10にコピー
                Dim sheet1 As Microsoft.Office.Interop.Excel._Worksheet = _Excel.App.ActiveWorkbook.Sheets(sheetNo)
                If clsExcelQuest.CompFormula(sheet1.Range("K5").Formula, "＝AVERAGE（B5：I5）") Then
                    ' The row number is put into the expected text, so row 7 must match the
                    ' average over B7 to I7. The loop stops at the first row for which result no
                    ' longer reports right.
                    For row As Integer = 5 To 10
                        Dim range As Microsoft.Office.Interop.Excel.Range = sheet1.Range("K" & row)
                        result.AddResult(clsExcelQuest.CompFormula(range.Formula, "＝AVERAGE（B" & row & "：I" & row & "）"))
                        If Not result.IsRight Then
                            Exit For
                        End If
                    Next
                ElseIf CStr(sheet1.Range("K5").Formula).Contains("B5") AndAlso
                    CStr(sheet1.Range("K5").Formula).Contains("C5") AndAlso
                    CStr(sheet1.Range("K5").Formula).Contains("D5") AndAlso
                    CStr(sheet1.Range("K5").Formula).Contains("E5") AndAlso
                    CStr(sheet1.Range("K5").Formula).Contains("F5") AndAlso
                    CStr(sheet1.Range("K5").Formula).Contains("G5") AndAlso
                    CStr(sheet1.Range("K5").Formula).Contains("H5") AndAlso
                    CStr(sheet1.Range("K5").Formula).Contains("I5") AndAlso
                    CStr(sheet1.Range("K5").Formula).StartsWith("=AVERAGE(") AndAlso
                    CStr(sheet1.Range("K5").Formula).EndsWith(")") Then
                    For row As Integer = 6 To 10
                        Dim range As Microsoft.Office.Interop.Excel.Range = sheet1.Range("K" & row)
                        Dim tarr() As String = Split(CStr(range.Formula), ",")
                        result.AddResult(tarr.Length = 8)
                        If CStr(range.Formula).Contains("B" & row) AndAlso
                            CStr(range.Formula).Contains("C" & row) AndAlso
                            CStr(range.Formula).Contains("D" & row) AndAlso
                            CStr(range.Formula).Contains("E" & row) AndAlso
                            CStr(range.Formula).Contains("F" & row) AndAlso
                            CStr(range.Formula).Contains("G" & row) AndAlso
                            CStr(range.Formula).Contains("H" & row) AndAlso
                            CStr(range.Formula).Contains("I" & row) AndAlso
                            CStr(range.Formula).StartsWith("=AVERAGE(") AndAlso
                            CStr(range.Formula).EndsWith(")") Then
                            result.AddResult(True)
                            If Not result.IsRight Then
                                Exit For
                            End If
                        End If
                    Next row
                    ' Removing every "5" from K5, and the row number from each other cell, leaves
                    ' a pattern with no row in it. For example, both "=AVERAGE(B5:I5)" and
                    ' "=AVERAGE(B10:I10)" become "=AVERAGE(B:I)", so the strings differ only when
                    ' the copy was not relative to the row.
                    Dim tmp1 As String = sheet1.Range("K5").Formula
                    If tmp1.Contains("5") Then
                        tmp1 = tmp1.Replace("5", "")
                    End If
                    For row As Integer = 6 To 10
                        Dim tmp2 As String = sheet1.Range("K" & row).Formula
                        ' row is an Integer used where a string is expected, so it is turned into
                        ' its digits before Contains and Replace run.
                        If tmp2.Contains(row) Then
                            tmp2 = tmp2.Replace(row, "")
                        End If
                        If Not tmp1.Equals(tmp2) Then
                            result.AddResult(False)
                        Else
                            result.AddResult(True)
                        End If

                        If Not result.IsRight Then
                            Exit For
                        End If

                    Next row

                Else
                    ' K5 fits neither accepted form, so the copied cells are not examined.
                    result.AddResult(False)
                End If

                ' セル合計（K11）の式がコピーされていないことの確認
                result.AddResult(clsExcelQuest.CompFormula(sheet1.Range("K11").Formula, ""))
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
