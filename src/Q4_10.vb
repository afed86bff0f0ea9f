Option Compare Text
Imports office = Microsoft.Office.Core
Imports excel = Microsoft.Office.Interop.Excel
Imports System.Text.RegularExpressions
Public Class Q4_10
    Inherits Q4Base

    ''' <summary>
    ''' A log4net logger named after the declaring type, found by reflection, so the QE01, QE02 and
    ''' QE03 entries below are filed under Q4_10.
    ''' </summary>
    Dim logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>
    ''' Accepts the e-mail formula in F5 in any of several equivalent forms, then requires rows 5 to
    ''' 29 (25 rows) to use that same form. A missing sheet, an unrecognised F5 formula or any
    ''' exception counts as wrong.
    ''' </summary>
    Protected Overrides Function Mark() As Boolean
        ' Each check is passed to clsResult through AddResult. IsRight is read after every row to
        ' decide whether to stop early, and once more at the end as the return value.
        Dim result As New clsResult
        Try
            ' QE01 marks the start of marking, and QE02 below marks its end; QE02 is written
            ' whether or not an exception was caught.
            logger.Info("QE01")
            ' The sheet is looked up by its name, so renaming it in the workbook makes every
            ' answer count as wrong.
            Dim sheetNumber As Integer = findSheetNumber("社員リスト")
            If sheetNumber > 0 Then
                ' The index from findSheetNumber is used on ActiveWorkbook, so the workbook being
                ' marked must be the active one when Mark runs.
                Dim xwSheet As excel._Worksheet = _Excel.App.ActiveWorkbook.Sheets(sheetNumber)
                ' The form found in F5 picks the branch that checks the whole column. A structured
                ' reference reads the same in every row, so each row is compared with one fixed
                ' text.
                If CType(xwSheet.Range("F5").Formula, String) = "=CONCAT([@FirstName],""@velrovik.xx.xx"")" Then
                    ' Covers rows 5 to 29 inclusive. The loop stops at the first row that leaves
                    ' the result wrong, so later rows are not read.
                    For i As Integer = 5 To 29
                        ' The address is built from the loop counter, e.g. i = 12 gives "F12".
                        Dim xwRange As excel.Range = xwSheet.Range("F" & i.ToString)
                        ' Range.Formula comes back as Object and is cast to String before the
                        ' comparison. Every row of this column must hold exactly the text that F5
                        ' held.
                        result.AddResult((CType(xwRange.Formula, String)).Equals("=CONCAT([@FirstName],""@velrovik.xx.xx"")"))
                        If result.IsRight = False Then
                            Exit For
                        End If
                    Next
                ElseIf CType(xwSheet.Range("F5").Formula, String) = "=CONCAT(D5,""@velrovik.xx.xx"")" Then
                    ' Branch for the CONCAT form that names the D cell of its own row rather than
                    ' the table column.
                    For i As Integer = 5 To 29
                        Dim xwRange As excel.Range = xwSheet.Range("F" & i.ToString)
                        ' The expected text carries the row number, e.g. row 7 must read
                        ' =CONCAT(D7,...). Under Option Compare Text this = ignores letter case,
                        ' while the .Equals calls in the other loops compare case exactly.
                        result.AddResult((CType(xwRange.Formula, String)) = "=CONCAT(D" & i.ToString & ",""@velrovik.xx.xx"")")
                        If result.IsRight = False Then
                            Exit For
                        End If
                    Next
                ElseIf CType(xwSheet.Range("F5").Formula, String) = "=TEXTJOIN("""",TRUE,[@FirstName],""@velrovik.xx.xx"")" Then
                    ' From here on, F5 is matched against TEXTJOIN forms with "" as the delimiter
                    ' and TRUE, FALSE, 0 or an empty ignore_empty argument. Each form fixes the
                    ' text that rows 5 to 29 must repeat.
                    For i As Integer = 5 To 29
                        Dim xwRange As excel.Range = xwSheet.Range("F" & i.ToString)
                        ' The structured reference makes the formula identical in every row, so
                        ' one literal serves for all 25 rows.
                        result.AddResult((CType(xwRange.Formula, String)).Equals("=TEXTJOIN("""",TRUE,[@FirstName],""@velrovik.xx.xx"")"))
                        If result.IsRight = False Then
                            Exit For
                        End If
                    Next
                ElseIf CType(xwSheet.Range("F5").Formula, String) = "=TEXTJOIN("""",FALSE,[@FirstName],""@velrovik.xx.xx"")" Then
                    For i As Integer = 5 To 29
                        Dim xwRange As excel.Range = xwSheet.Range("F" & i.ToString)
                        ' Same check as the TRUE form, with FALSE as the second argument.
                        result.AddResult((CType(xwRange.Formula, String)).Equals("=TEXTJOIN("""",FALSE,[@FirstName],""@velrovik.xx.xx"")"))
                        If result.IsRight = False Then
                            Exit For
                        End If
                    Next
                ElseIf CType(xwSheet.Range("F5").Formula, String) = "=TEXTJOIN("""",0,[@FirstName],""@velrovik.xx.xx"")" Then
                    For i As Integer = 5 To 29
                        Dim xwRange As excel.Range = xwSheet.Range("F" & i.ToString)
                        ' With 0 as ignore_empty the formula is still matched as plain text; the
                        ' value 0 is never evaluated by this code.
                        result.AddResult((CType(xwRange.Formula, String)).Equals("=TEXTJOIN("""",0,[@FirstName],""@velrovik.xx.xx"")"))
                        If result.IsRight = False Then
                            Exit For
                        End If
                    Next
                ElseIf CType(xwSheet.Range("F5").Formula, String) = "=TEXTJOIN("""",,[@FirstName],""@velrovik.xx.xx"")" Then
                    For i As Integer = 5 To 29
                        Dim xwRange As excel.Range = xwSheet.Range("F" & i.ToString)
                        ' An omitted ignore_empty argument appears as two adjacent commas and is
                        ' accepted only in exactly that spelling.
                        result.AddResult((CType(xwRange.Formula, String)).Equals("=TEXTJOIN("""",,[@FirstName],""@velrovik.xx.xx"")"))
                        If result.IsRight = False Then
                            Exit For
                        End If
                    Next
                ElseIf CType(xwSheet.Range("F5").Formula, String) = "=TEXTJOIN("""",TRUE,D5,""@velrovik.xx.xx"")" Then
                    ' D-column TEXTJOIN forms follow, with the expected cell rebuilt from the row
                    ' number in each loop.
                    For i As Integer = 5 To 29
                        Dim xwRange As excel.Range = xwSheet.Range("F" & i.ToString)
                        ' Like the CONCAT D-column form, row 7 must read
                        ' =TEXTJOIN("",TRUE,D7,...).
                        result.AddResult((CType(xwRange.Formula, String)) = "=TEXTJOIN("""",TRUE,D" & i.ToString & ",""@velrovik.xx.xx"")")
                        If result.IsRight = False Then
                            Exit For
                        End If
                    Next
                ElseIf CType(xwSheet.Range("F5").Formula, String) = "=TEXTJOIN("""",FALSE,D5,""@velrovik.xx.xx"")" Then
                    For i As Integer = 5 To 29
                        Dim xwRange As excel.Range = xwSheet.Range("F" & i.ToString)
                        ' Row 9, for example, must read =TEXTJOIN("",FALSE,D9,...). Unlike the
                        ' TRUE variant, this comparison uses .Equals and so is case-exact.
                        result.AddResult((CType(xwRange.Formula, String)).Equals("=TEXTJOIN("""",FALSE,D" & i.ToString & ",""@velrovik.xx.xx"")"))
                        If result.IsRight = False Then
                            Exit For
                        End If
                    Next
                ElseIf CType(xwSheet.Range("F5").Formula, String) = "=TEXTJOIN("""",0,D5,""@velrovik.xx.xx"")" Then
                    For i As Integer = 5 To 29
                        Dim xwRange As excel.Range = xwSheet.Range("F" & i.ToString)
                        ' The expected text for row i is built by joining the prefix, i and the
                        ' suffix, e.g. i = 29 gives D29.
                        result.AddResult((CType(xwRange.Formula, String)).Equals("=TEXTJOIN("""",0,D" & i.ToString & ",""@velrovik.xx.xx"")"))
                        If result.IsRight = False Then
                            Exit For
                        End If
                    Next
                ElseIf CType(xwSheet.Range("F5").Formula, String) = "=TEXTJOIN("""",,D5,""@velrovik.xx.xx"")" Then
                    For i As Integer = 5 To 29
                        Dim xwRange As excel.Range = xwSheet.Range("F" & i.ToString)
                        ' Both the delimiter "" and an empty ignore_empty argument must appear,
                        ' giving ",," between the two leading arguments.
                        result.AddResult((CType(xwRange.Formula, String)).Equals("=TEXTJOIN("""",,D" & i.ToString & ",""@velrovik.xx.xx"")"))
                        If result.IsRight = False Then
                            Exit For
                        End If
                    Next
                ElseIf CType(xwSheet.Range("F5").Formula, String) = "=TEXTJOIN(,TRUE,[@FirstName],""@velrovik.xx.xx"")" Then
                    ' The remaining exact forms omit the delimiter entirely, so the formula opens
                    ' with "=TEXTJOIN(," before ignore_empty.
                    For i As Integer = 5 To 29
                        Dim xwRange As excel.Range = xwSheet.Range("F" & i.ToString)
                        result.AddResult((CType(xwRange.Formula, String)).Equals("=TEXTJOIN(,TRUE,[@FirstName],""@velrovik.xx.xx"")"))
                        If result.IsRight = False Then
                            Exit For
                        End If
                    Next
                ElseIf CType(xwSheet.Range("F5").Formula, String) = "=TEXTJOIN(,FALSE,[@FirstName],""@velrovik.xx.xx"")" Then
                    For i As Integer = 5 To 29
                        Dim xwRange As excel.Range = xwSheet.Range("F" & i.ToString)
                        result.AddResult((CType(xwRange.Formula, String)).Equals("=TEXTJOIN(,FALSE,[@FirstName],""@velrovik.xx.xx"")"))
                        If result.IsRight = False Then
                            Exit For
                        End If
                    Next
                ElseIf CType(xwSheet.Range("F5").Formula, String) = "=TEXTJOIN(,0,[@FirstName],""@velrovik.xx.xx"")" Then
                    For i As Integer = 5 To 29
                        Dim xwRange As excel.Range = xwSheet.Range("F" & i.ToString)
                        result.AddResult((CType(xwRange.Formula, String)).Equals("=TEXTJOIN(,0,[@FirstName],""@velrovik.xx.xx"")"))
                        If result.IsRight = False Then
                            Exit For
                        End If
                    Next
                ElseIf CType(xwSheet.Range("F5").Formula, String) = "=TEXTJOIN(,,[@FirstName],""@velrovik.xx.xx"")" Then
                    For i As Integer = 5 To 29
                        Dim xwRange As excel.Range = xwSheet.Range("F" & i.ToString)
                        ' Both the delimiter and ignore_empty are omitted, so three commas
                        ' separate nothing before the structured reference.
                        result.AddResult((CType(xwRange.Formula, String)).Equals("=TEXTJOIN(,,[@FirstName],""@velrovik.xx.xx"")"))
                        If result.IsRight = False Then
                            Exit For
                        End If
                    Next
                ElseIf CType(xwSheet.Range("F5").Formula, String) = "=TEXTJOIN(,TRUE,D5,""@velrovik.xx.xx"")" Then
                    For i As Integer = 5 To 29
                        Dim xwRange As excel.Range = xwSheet.Range("F" & i.ToString)
                        ' D-column forms with the delimiter omitted, again rebuilt per row, e.g.
                        ' row 6 must read =TEXTJOIN(,TRUE,D6,...).
                        result.AddResult((CType(xwRange.Formula, String)).Equals("=TEXTJOIN(,TRUE,D" & i.ToString & ",""@velrovik.xx.xx"")"))
                        If result.IsRight = False Then
                            Exit For
                        End If
                    Next
                ElseIf CType(xwSheet.Range("F5").Formula, String) = "=TEXTJOIN(,FALSE,D5,""@velrovik.xx.xx"")" Then
                    For i As Integer = 5 To 29
                        Dim xwRange As excel.Range = xwSheet.Range("F" & i.ToString)
                        result.AddResult((CType(xwRange.Formula, String)).Equals("=TEXTJOIN(,FALSE,D" & i.ToString & ",""@velrovik.xx.xx"")"))
                        If result.IsRight = False Then
                            Exit For
                        End If
                    Next
                ElseIf CType(xwSheet.Range("F5").Formula, String) = "=TEXTJOIN(,0,D5,""@velrovik.xx.xx"")" Then
                    For i As Integer = 5 To 29
                        Dim xwRange As excel.Range = xwSheet.Range("F" & i.ToString)
                        result.AddResult((CType(xwRange.Formula, String)).Equals("=TEXTJOIN(,0,D" & i.ToString & ",""@velrovik.xx.xx"")"))
                        If result.IsRight = False Then
                            Exit For
                        End If
                    Next
                ElseIf CType(xwSheet.Range("F5").Formula, String) = "=TEXTJOIN(,,D5,""@velrovik.xx.xx"")" Then
                    For i As Integer = 5 To 29
                        Dim xwRange As excel.Range = xwSheet.Range("F" & i.ToString)
                        ' The last exact-text branch. A TEXTJOIN formula not listed above falls
                        ' through to the regex patterns that follow.
                        result.AddResult((CType(xwRange.Formula, String)).Equals("=TEXTJOIN(,,D" & i.ToString & ",""@velrovik.xx.xx"")"))
                        If result.IsRight = False Then
                            Exit For
                        End If
                    Next
                ElseIf clsOfficeQuest.BeginWith(xwSheet.Range("F5").Formula, "=TEXTJOIN") Then
                    ' This branch is reached only when F5 matched none of the exact forms but
                    ' clsOfficeQuest.BeginWith accepted it as starting with =TEXTJOIN. TRUE,
                    ' FALSE, 0 and an empty argument were already handled above, so the patterns
                    ' here cover a positive integer, which Excel reads as TRUE.
                    Dim xwRange As excel.Range = xwSheet.Range("F5")
                    ' These patterns take a positive integer as the ignore_empty argument, e.g. 1
                    ' or 25. Patterns 1 and 2 omit the delimiter and patterns 3 and 4 give it as
                    ' "". Patterns 1 and 3 use the structured reference and 2 and 4 use the D
                    ' column. The patterns have no ^ or $ anchors, so IsMatch also succeeds when
                    ' other text surrounds the match.
                    Dim F5_1Formula As String = "=TEXTJOIN\(,[1-9][0-9]*,\[\@FirstName],""@velrovik\.xx\.xx""\)"
                    ' This pattern is fixed to D5 and is used only to classify F5; the rows
                    ' themselves are checked against a pattern rebuilt for each row below.
                    Dim F5_2Formula As String = "=TEXTJOIN\(,[1-9][0-9]*,D5,""\@velrovik\.xx\.xx""\)"
                    ' The VB literal ends in two quote characters after \(, so the regex requires
                    ' Excel's "" empty-text delimiter right after the opening parenthesis.
                    Dim F5_3Formula As String = "=TEXTJOIN\(""""" & ",[1-9][0-9]*,\[\@FirstName],""\@velrovik\.xx\.xx""\)"
                    Dim F5_4Formula As String = "=TEXTJOIN\(""""" & ",[1-9][0-9]*,D5,""\@velrovik\.xx\.xx""\)"
                    ' The four patterns are tried in order 1 to 4, and the first that matches F5
                    ' decides which loop runs.
                    If Regex.IsMatch(xwRange.Formula, F5_1Formula) Then
                        For i As Integer = 5 To 29
                            Dim xwRange1 As excel.Range = xwSheet.Range("F" & i.ToString)
                            ' With the structured reference, each row is matched against the same
                            ' pattern used for F5.
                            result.AddResult(Regex.IsMatch(xwRange1.Formula, F5_1Formula))
                            ' The displayed text is checked as well, so a formula that matches but
                            ' evaluates to #VALUE! or #NAME? fails.
                            result.AddResult(CType(xwRange1.Text, String) <> "#VALUE!")
                            ' Each row adds three results: the pattern match and two error-text
                            ' checks. Any one of them being false ends the loop.
                            result.AddResult(CType(xwRange1.Text, String) <> "#NAME?")
                            ' Unlike the exact-text branches, these loops also read each cell's
                            ' displayed Text, so a formula that matches but shows an error fails.
                            If result.IsRight = False Then
                                Exit For
                            End If
                        Next
                    ElseIf Regex.IsMatch(xwRange.Formula, F5_2Formula) Then
                        For i As Integer = 5 To 29
                            Dim xwRange1 As excel.Range = xwSheet.Range("F" & i.ToString)
                            ' The D-column pattern is rebuilt for each row, so row 12 must
                            ' reference D12.
                            Dim F5_2Formula1 As String = "=TEXTJOIN\(,[1-9][0-9]*,D" & i.ToString & ",""\@velrovik\.xx\.xx""\)"
                            ' For example, "=TEXTJOIN(,3,D12,"@velrovik.xx.xx")" in F12 matches,
                            ' while the same text with D5 in F12 does not.
                            result.AddResult(Regex.IsMatch(xwRange1.Formula, F5_2Formula1))
                            result.AddResult(CType(xwRange1.Text, String) <> "#VALUE!")
                            result.AddResult(CType(xwRange1.Text, String) <> "#NAME?")
                            If result.IsRight = False Then
                                Exit For
                            End If
                        Next
                    ElseIf Regex.IsMatch(xwSheet.Range("F5").Formula, F5_3Formula) Then
                        For i As Integer = 5 To 29
                            Dim xwRange1 As excel.Range = xwSheet.Range("F" & i.ToString)
                            ' Formulas that omit the delimiter fail this pattern because it
                            ' requires "" right after the parenthesis.
                            result.AddResult(Regex.IsMatch(xwRange1.Formula, F5_3Formula))
                            result.AddResult(CType(xwRange1.Text, String) <> "#VALUE!")
                            result.AddResult(CType(xwRange1.Text, String) <> "#NAME?")
                            If result.IsRight = False Then
                                Exit For
                            End If
                        Next
                    ElseIf Regex.IsMatch(xwSheet.Range("F5").Formula, F5_4Formula) Then
                        For i As Integer = 5 To 29
                            Dim xwRange1 As excel.Range = xwSheet.Range("F" & i.ToString)
                            ' Built like F5_4Formula but with the current row's number, e.g. row
                            ' 20 requires D20.
                            Dim F5_4Formula1 As String = "=TEXTJOIN\(""""" & ",[1-9][0-9]*,D" & i.ToString & ",""\@velrovik\.xx\.xx""\)"

                            ' Each row must match this rebuilt pattern, show neither error text,
                            ' and pass all three checks before the loop moves on.
                            result.AddResult(Regex.IsMatch(xwRange1.Formula, F5_4Formula1))
                            result.AddResult(CType(xwRange1.Text, String) <> "#VALUE!")
                            result.AddResult(CType(xwRange1.Text, String) <> "#NAME?")
                            If result.IsRight = False Then
                                Exit For
                            End If
                        Next
                    End If
                Else
                    ' F5 holds no recognised form, so the result is wrong without any other row
                    ' being read.
                    result.AddResult(False)
                End If

            Else
                ' A non-positive number means the sheet was not found.
                result.AddResult(False)
            End If
        Catch ex As Exception
            ' The warning carries only a fixed code; the exception itself is not written to the
            ' log.
            logger.Warn("QE03")
            ' Any COM or cast error while reading the workbook counts as wrong and is not passed
            ' on.
            result.AddResult(False)
        End Try
        ' Reached after the Try block on every path, whether it finished normally or through the
        ' Catch.
        logger.Info("QE02")
        ' Returns the combined outcome held by clsResult.
        Return result.IsRight
    End Function
End Class
