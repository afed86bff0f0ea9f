' Marks one spreadsheet task by checking that column E of the sheet 商品一覧 holds one consistent
' text-joining formula in every row. Mark reads the formula in E4, matches it against a fixed list
' of CONCAT and TEXTJOIN forms, and then requires each of rows 5 to 36 to carry the same form: A1
' references such as B4 and D4 shift to the row's number, while table references such as [@商品型番]
' stay unchanged. A TEXTJOIN form not in the list goes through a comma split and a set of regex
' patterns, which also reject rows that display an error value. Every check feeds one clsResult,
' and its IsRight is returned. The loop stops early once IsRight reads False, and any exception
' counts as a failed mark. Option Compare Text makes the = and <> comparisons of formula text
' ignore case.
Option Compare Text

Imports log4net

Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Vbe.Interop
Imports System.Text.RegularExpressions


''' <summary>
''' Plugs into Q1Base by overriding only Mark; the logger is its only state, so each call to Mark
''' starts from a fresh clsResult.
''' </summary>
Public Class Q1_20
    Inherits Q1Base
    Private logger As log4net.ILog
    Public Sub New()
        ' The logger is keyed to the declaring type, so log entries from this marker are tagged
        ' with Q1_20 rather than with the base class.
        logger = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    End Sub


    Protected Overrides Function Mark() As Boolean
        Dim result As clsResult = New clsResult()
        Try
            ' QE01 marks entry. QE02 is logged after the Try block, so it appears on both the
            ' normal path and the exception path. QE03 is logged only when an exception is caught.
            logger.Info("QE01")

            ' Only a positive index is treated as a found sheet; zero or less goes straight to a
            ' failed result further down.
            Dim indexSheet As Integer = Me.findSheetNumber("商品一覧")
            If indexSheet > 0 Then

                ' The sheet is taken from whichever workbook is active, by its position in Sheets.
                ' If the item cannot be treated as a worksheet, the exception is handled by the
                ' Catch and the mark fails.
                Dim ws As Excel._Worksheet = _Excel.App.ActiveWorkbook.Sheets(indexSheet)

                ' Row 4 is the reference row and is not checked by the loop itself. Its formula
                ' only selects which branch each of the 32 rows from 5 through 36 must satisfy.
                Dim i As Integer = 5
                Dim Etarget As Excel.Range
                Do While i <= 36
                    ' Etarget is re-fetched for each row. ws("E4") is read again on every branch
                    ' test, so E4 selects the same branch for every row.
                    Etarget = ws("E" & i.ToString)

                    ' The branches below form a lookup of accepted E4 formulas. Each one uses an
                    ' exact text match, so extra spaces or a different argument order leave E4
                    ' unmatched.
                    If ws("E4").Formula = "=CONCAT(""ご注文商品-"",[@商品型番],[@販売単価])" Then
                        ' This comparison uses String.Equals, which is ordinal and case-sensitive,
                        ' unlike the = comparisons in the later branches, which follow Option
                        ' Compare Text.
                        result.AddResult(CStr(Etarget.Formula).Equals("=CONCAT(""ご注文商品-"",[@商品型番],[@販売単価])"))
                        If result.IsRight = False Then
                            Exit Do
                        End If
                    ElseIf ws("E4").Formula = "=CONCAT(""ご注文商品-"",B4,D4)" Then
                        ' The A1 references are rebuilt for the current row. For example, with E4
                        ' as =CONCAT("ご注文商品-",B4,D4), row i = 7 must hold exactly
                        ' =CONCAT("ご注文商品-",B7,D7).
                        result.AddResult(Etarget.Formula = "=CONCAT(""ご注文商品-"",B" & i.ToString & ",D" & i.ToString & ")")
                        If result.IsRight = False Then
                            Exit Do
                        End If
                    ElseIf ws("E4").Formula = "=TEXTJOIN(,TRUE,""ご注文商品-"",[@商品型番],[@販売単価])" Then
                        ' A [@...] reference means "this row" inside an Excel table, so every
                        ' row's formula text is identical to E4's and is compared without
                        ' substitution.
                        result.AddResult(Etarget.Formula = "=TEXTJOIN(,TRUE,""ご注文商品-"",[@商品型番],[@販売単価])")
                        If result.IsRight = False Then
                            Exit Do
                        End If
                    ElseIf ws("E4").Formula = "=TEXTJOIN(,TRUE,""ご注文商品-"",[@商品型番],D4)" Then
                        ' This is a mixed form: the [@商品型番] part stays fixed, and only the D
                        ' reference takes the row number, e.g. D12 for i = 12.
                        result.AddResult(Etarget.Formula = "=TEXTJOIN(,TRUE,""ご注文商品-"",[@商品型番],D" & i.ToString & ")")
                        If result.IsRight = False Then
                            Exit Do
                        End If
                    ElseIf ws("E4").Formula = "=TEXTJOIN(,TRUE,""ご注文商品-"",B4,[@販売単価])" Then
                        result.AddResult(Etarget.Formula = "=TEXTJOIN(,TRUE,""ご注文商品-"",B" & i.ToString & ",[@販売単価])")
                        If result.IsRight = False Then
                            Exit Do
                        End If

                    ElseIf ws("E4").Formula = "=TEXTJOIN("""",TRUE,""ご注文商品-"",[@商品型番],[@販売単価])" Then
                        ' An explicit "" delimiter gives the same joined text as an omitted one,
                        ' but the formula text differs, so it needs its own set of branches.
                        result.AddResult(Etarget.Formula = "=TEXTJOIN("""",TRUE,""ご注文商品-"",[@商品型番],[@販売単価])")
                        If result.IsRight = False Then
                            Exit Do
                        End If
                    ElseIf ws("E4").Formula = "=TEXTJOIN("""",TRUE,""ご注文商品-"",[@商品型番],D4)" Then
                        result.AddResult(Etarget.Formula = "=TEXTJOIN("""",TRUE,""ご注文商品-"",[@商品型番],D" & i.ToString & ")")
                        If result.IsRight = False Then
                            Exit Do
                        End If
                    ElseIf ws("E4").Formula = "=TEXTJOIN("""",TRUE,""ご注文商品-"",B4,[@販売単価])" Then
                        result.AddResult(Etarget.Formula = "=TEXTJOIN("""",TRUE,""ご注文商品-"",B" & i.ToString & ",[@販売単価])")
                        If result.IsRight = False Then
                            Exit Do
                        End If
                    ElseIf ws("E4").Formula = "=TEXTJOIN("""",TRUE,""ご注文商品-"",B4,D4)" Then
                        result.AddResult(Etarget.Formula = "=TEXTJOIN("""",TRUE,""ご注文商品-"",B" & i.ToString & ",D" & i.ToString & ")")
                        If result.IsRight = False Then
                            Exit Do
                        End If

                    ElseIf ws("E4").Formula = "=TEXTJOIN("""",FALSE,""ご注文商品-"",[@商品型番],[@販売単価])" Then
                        ' These branches are the FALSE variants of ignore_empty. Each E4 form is
                        ' still only matched against rows written in that same form.
                        result.AddResult(Etarget.Formula = "=TEXTJOIN("""",FALSE,""ご注文商品-"",[@商品型番],[@販売単価])")
                        If result.IsRight = False Then
                            Exit Do
                        End If
                    ElseIf ws("E4").Formula = "=TEXTJOIN("""",FALSE,""ご注文商品-"",[@商品型番],D4)" Then
                        result.AddResult(Etarget.Formula = "=TEXTJOIN("""",FALSE,""ご注文商品-"",[@商品型番],D" & i.ToString & ")")
                        If result.IsRight = False Then
                            Exit Do
                        End If

                    ElseIf ws("E4").Formula = "=TEXTJOIN("""",FALSE,""ご注文商品-"",B4,[@販売単価])" Then
                        result.AddResult(Etarget.Formula = "=TEXTJOIN("""",FALSE,""ご注文商品-"",B" & i.ToString & ",[@販売単価])")
                        If result.IsRight = False Then
                            Exit Do
                        End If
                    ElseIf ws("E4").Formula = "=TEXTJOIN("""",FALSE,""ご注文商品-"",B4,D4)" Then
                        result.AddResult(Etarget.Formula = "=TEXTJOIN("""",FALSE,""ご注文商品-"",B" & i.ToString & ",D" & i.ToString & ")")
                        If result.IsRight = False Then
                            Exit Do
                        End If

                    ElseIf ws("E4").Formula = "=TEXTJOIN(,FALSE,""ご注文商品-"",[@商品型番],[@販売単価])" Then
                        ' This group combines an omitted delimiter with FALSE. A row that writes
                        ' "" instead fails even though it would display the same value.
                        result.AddResult(Etarget.Formula = "=TEXTJOIN(,FALSE,""ご注文商品-"",[@商品型番],[@販売単価])")
                        If result.IsRight = False Then
                            Exit Do
                        End If
                    ElseIf ws("E4").Formula = "=TEXTJOIN(,FALSE,""ご注文商品-"",[@商品型番],D4)" Then
                        result.AddResult(Etarget.Formula = "=TEXTJOIN(,FALSE,""ご注文商品-"",[@商品型番],D" & i.ToString & ")")
                        If result.IsRight = False Then
                            Exit Do
                        End If
                    ElseIf ws("E4").Formula = "=TEXTJOIN(,FALSE,""ご注文商品-"",B4,[@販売単価])" Then
                        result.AddResult(Etarget.Formula = "=TEXTJOIN(,FALSE,""ご注文商品-"",B" & i.ToString & ",[@販売単価])")
                        If result.IsRight = False Then
                            Exit Do
                        End If
                    ElseIf ws("E4").Formula = "=TEXTJOIN(,FALSE,""ご注文商品-"",B4,D4)" Then
                        result.AddResult(Etarget.Formula = "=TEXTJOIN(,FALSE,""ご注文商品-"",B" & i.ToString & ",D" & i.ToString & ")")
                        If result.IsRight = False Then
                            Exit Do
                        End If


                    ElseIf ws("E4").Formula = "=TEXTJOIN("""",FALSE,""ご注文商品-"",B4,D4)" Then
                        result.AddResult(Etarget.Formula = "=TEXTJOIN("""",FALSE,""ご注文商品-"",B" & i.ToString & ",D" & i.ToString & ")")
                        If result.IsRight = False Then
                            Exit Do
                        End If


                    ElseIf ws("E4").Formula = "=TEXTJOIN("""",,""ご注文商品-"",[@商品型番],[@販売単価])" Then
                        ' In this group the ignore_empty argument is left empty, giving two
                        ' adjacent commas after the delimiter.
                        result.AddResult(Etarget.Formula = "=TEXTJOIN("""",,""ご注文商品-"",[@商品型番],[@販売単価])")
                        If result.IsRight = False Then
                            Exit Do
                        End If
                    ElseIf ws("E4").Formula = "=TEXTJOIN("""",,""ご注文商品-"",[@商品型番],D4)" Then
                        result.AddResult(Etarget.Formula = "=TEXTJOIN("""",,""ご注文商品-"",[@商品型番],D" & i.ToString & ")")
                        If result.IsRight = False Then
                            Exit Do
                        End If
                    ElseIf ws("E4").Formula = "=TEXTJOIN("""",,""ご注文商品-"",B4,[@販売単価])" Then
                        result.AddResult(Etarget.Formula = "=TEXTJOIN("""",,""ご注文商品-"",B" & i.ToString & ",[@販売単価])")
                        If result.IsRight = False Then
                            Exit Do
                        End If
                    ElseIf ws("E4").Formula = "=TEXTJOIN("""",,""ご注文商品-"",B4,D4)" Then
                        result.AddResult(Etarget.Formula = "=TEXTJOIN("""",,""ご注文商品-"",B" & i.ToString & ",D" & i.ToString & ")")
                        If result.IsRight = False Then
                            Exit Do
                        End If
                    ElseIf ws("E4").Formula = "=TEXTJOIN(,,""ご注文商品-"",[@商品型番],[@販売単価])" Then
                        ' Here both the delimiter and ignore_empty are omitted, so three commas
                        ' follow the opening parenthesis.
                        result.AddResult(Etarget.Formula = "=TEXTJOIN(,,""ご注文商品-"",[@商品型番],[@販売単価])")
                        If result.IsRight = False Then
                            Exit Do
                        End If
                    ElseIf ws("E4").Formula = "=TEXTJOIN(,,""ご注文商品-"",[@商品型番],D4)" Then
                        result.AddResult(Etarget.Formula = "=TEXTJOIN(,,""ご注文商品-"",[@商品型番],D" & i.ToString & ")")
                        If result.IsRight = False Then
                            Exit Do
                        End If
                    ElseIf ws("E4").Formula = "=TEXTJOIN(,,""ご注文商品-"",B4,[@販売単価])" Then
                        result.AddResult(Etarget.Formula = "=TEXTJOIN(,,""ご注文商品-"",B" & i.ToString & ",[@販売単価])")
                        If result.IsRight = False Then
                            Exit Do
                        End If
                    ElseIf ws("E4").Formula = "=TEXTJOIN(,,""ご注文商品-"",B4,D4)" Then
                        result.AddResult(Etarget.Formula = "=TEXTJOIN(,,""ご注文商品-"",B" & i.ToString & ",D" & i.ToString & ")")
                        If result.IsRight = False Then
                            Exit Do
                        End If
                    ElseIf clsOfficeQuest.BeginWith(ws("E4").Formula, "=TEXTJOIN") Then
                        ' E4target and Ei refer to the same cells as ws("E4") and Etarget; they
                        ' are kept as separate variables for the regex checks below.
                        Dim E4target As Excel.Range = ws("E4")
                        Dim Ei As Excel.Range = ws("E" & i.ToString)

                        Dim aE4Formula() As String = Split(E4target.Formula, ",", , vbTextCompare)
                        Dim aEiFormula() As String = Split(Ei.Formula, ",", , vbTextCompare)

                        ' Splitting on commas puts TEXTJOIN's ignore_empty argument at index 1 for
                        ' both delimiter forms: =TEXTJOIN(,1,... and =TEXTJOIN("",1,... both give
                        ' "1". If a row's formula has no comma, index 1 throws and the Catch fails
                        ' the whole task. A row whose argument differs from E4's fails.
                        If aE4Formula(1) = aEiFormula(1) Then

                            ' These patterns accept any digit string as ignore_empty, such as 1 or
                            ' 0, which the literal branches above do not list. They are anchored,
                            ' so a formula with other text around the pattern does not match.
                            Dim regParam_TEXT_COMB As String = "^=TEXTJOIN\(,[0-9][0-9]*,""ご注文商品-"",\[\@商品型番]\,\[\@販売単価]\)$"                'E4テキスト式　JOIN式　標準
                            Dim regParam_TEXT_RNG1 As String = "^=TEXTJOIN\(,[0-9][0-9]*,""ご注文商品-"",B4,D4\)$"                                        'E4テキスト式　JOIN式　セル番地
                            Dim regParam_TEXT_QUOTE_COMB As String = "^=TEXTJOIN\("""",[0-9][0-9]*,""ご注文商品-"",\[\@商品型番]\,\[\@販売単価]\)$"    'E4テキスト式　JOIN式　標準
                            Dim regParam_TEXT_QUOTE_RNG1 As String = "^=TEXTJOIN\("""",[0-9][0-9]*,""ご注文商品-"",B4,D4\)$"                            'E4テキスト式　JOIN式　セル番地
                            Dim regParam_TEXT_QUOTE_RNG2 As String = "^=TEXTJOIN\("""",[0-9][0-9]*,""ご注文商品-"",\[\@商品型番]\,D4\)$"
                            Dim regParam_TEXT_QUOTE_RNG3 As String = "^=TEXTJOIN\("""",[0-9][0-9]*,""ご注文商品-"",B4,\[\@販売単価]\)$"
                            Dim regParam_TEXT_RNG2 As String = "^=TEXTJOIN\(,[0-9][0-9]*,""ご注文商品-"",\[\@商品型番]\,D4\)$"
                            Dim regParam_TEXT_RNG3 As String = "^=TEXTJOIN\(,[0-9][0-9]*,""ご注文商品-"",B4,\[\@販売単価]\)$"

                            ' The eight patterns are tried in order, and the first one that fits
                            ' E4 sets the pattern for the row. If E4 passes the index-1 check but
                            ' fits none of them, this row adds no result and the loop moves on.
                            If Regex.IsMatch(E4target.Formula, regParam_TEXT_COMB) Then
                                result.AddResult(Regex.IsMatch(Ei.Formula, regParam_TEXT_COMB))
                                ' Range.Text is what Excel displays. A formula that matches the
                                ' pattern but still shows #VALUE! or #NAME? therefore fails, so
                                ' each row in this path adds three results instead of one.
                                result.AddResult(Ei.Text <> "#VALUE!")
                                result.AddResult(Ei.Text <> "#NAME?")
                                If result.IsRight = False Then
                                    Exit Do
                                End If
                            ElseIf Regex.IsMatch(E4target.Formula, regParam_TEXT_RNG1) Then
                                ' The row pattern is built for each row by inserting i without
                                ' escaping, which works because digits are not regex
                                ' metacharacters. For i = 12 it becomes
                                ' ^=TEXTJOIN\(,[0-9][0-9]*,"ご注文商品-",B12,D12\)$.
                                Dim regParam_TEXT_RNG1_Ei As String = "^=TEXTJOIN\(,[0-9][0-9]*,""ご注文商品-"",B" & i.ToString & ",D" & i.ToString & "\)$"
                                result.AddResult(Regex.IsMatch(Ei.Formula, regParam_TEXT_RNG1_Ei))
                                result.AddResult(Ei.Text <> "#VALUE!")
                                result.AddResult(Ei.Text <> "#NAME?")
                                If result.IsRight = False Then
                                    Exit Do
                                End If
                            ElseIf Regex.IsMatch(E4target.Formula, regParam_TEXT_QUOTE_COMB) Then
                                result.AddResult(Regex.IsMatch(Ei.Formula, regParam_TEXT_QUOTE_COMB))
                                result.AddResult(Ei.Text <> "#VALUE!")
                                result.AddResult(Ei.Text <> "#NAME?")
                                If result.IsRight = False Then
                                    Exit Do
                                End If
                            ElseIf Regex.IsMatch(E4target.Formula, regParam_TEXT_QUOTE_RNG1) Then
                                Dim regParam_TEXT_QUOTE_RNG1_Ei As String = "^=TEXTJOIN\("""",[0-9][0-9]*,""ご注文商品-"",B" & i.ToString & ",D" & i.ToString & "\)$"
                                result.AddResult(Regex.IsMatch(Ei.Formula, regParam_TEXT_QUOTE_RNG1_Ei))
                                result.AddResult(Ei.Text <> "#VALUE!")
                                result.AddResult(Ei.Text <> "#NAME?")
                                If result.IsRight = False Then
                                    Exit Do
                                End If
                            ElseIf Regex.IsMatch(E4target.Formula, regParam_TEXT_QUOTE_RNG2) Then
                                ' Only the D reference is rebuilt for the row here. The table
                                ' reference keeps the escaped bracket and @ exactly as in the E4
                                ' pattern.
                                Dim regParam_TEXT_QUOTE_RNG2_Ei As String = "^=TEXTJOIN\("""",[0-9][0-9]*,""ご注文商品-"",\[\@商品型番]\,D" & i.ToString & "\)$"
                                result.AddResult(Regex.IsMatch(Ei.Formula, regParam_TEXT_QUOTE_RNG2_Ei))
                                result.AddResult(Ei.Text <> "#VALUE!")
                                result.AddResult(Ei.Text <> "#NAME?")
                                If result.IsRight = False Then
                                    Exit Do
                                End If
                            ElseIf Regex.IsMatch(E4target.Formula, regParam_TEXT_QUOTE_RNG3) Then
                                ' This is the mirror of the previous case: B takes the row number
                                ' and [@販売単価] stays fixed. For i = 20 the pattern needs B20.
                                Dim regParam_TEXT_QUOTE_RNG3_Ei As String = "^=TEXTJOIN\("""",[0-9][0-9]*,""ご注文商品-"",B" & i.ToString & ",\[\@販売単価]\)$"
                                result.AddResult(Regex.IsMatch(Ei.Formula, regParam_TEXT_QUOTE_RNG3_Ei))
                                result.AddResult(Ei.Text <> "#VALUE!")
                                result.AddResult(Ei.Text <> "#NAME?")
                                If result.IsRight = False Then
                                    Exit Do
                                End If
                            ElseIf Regex.IsMatch(E4target.Formula, regParam_TEXT_RNG2) Then
                                Dim regParam_TEXT_RNG2_Ei As String = "^=TEXTJOIN\(,[0-9][0-9]*,""ご注文商品-"",\[\@商品型番]\,D" & i.ToString & "\)$"
                                result.AddResult(Regex.IsMatch(Ei.Formula, regParam_TEXT_RNG2_Ei))
                                result.AddResult(Ei.Text <> "#VALUE!")
                                result.AddResult(Ei.Text <> "#NAME?")
                                If result.IsRight = False Then
                                    Exit Do
                                End If
                            ElseIf Regex.IsMatch(E4target.Formula, regParam_TEXT_RNG3) Then
                                Dim regParam_TEXT_RNG3_Ei As String = "^=TEXTJOIN\(,[0-9][0-9]*,""ご注文商品-"",B" & i.ToString & ",\[\@販売単価]\)$"
                                result.AddResult(Regex.IsMatch(Ei.Formula, regParam_TEXT_RNG3_Ei))
                                result.AddResult(Ei.Text <> "#VALUE!")
                                result.AddResult(Ei.Text <> "#NAME?")
                                If result.IsRight = False Then
                                    Exit Do
                                End If
                            End If
                        Else
                            ' A row whose ignore_empty argument differs from E4's adds False, but
                            ' this branch has no Exit Do, so the remaining rows are still visited.
                            result.AddResult(False)
                        End If
                    Else
                        ' E4 fits no accepted form. Because this branch does not exit the loop,
                        ' every one of the 32 rows adds a False result.
                        result.AddResult(False)
                    End If

                    ' The counter advances on every path that does not exit, including rows that
                    ' added no result, so the loop always ends after row 36.
                    i += 1
                Loop
            Else
                ' The sheet was not found, so a single False is recorded and no cells are read.
                result.AddResult(False)
            End If

        Catch ex As Exception
            logger.Warn("QE03")
            ' Any failure inside the Try block, such as a COM error or an index-1 lookup on a
            ' formula without a comma, becomes a single False added to whatever was recorded
            ' before the exception.
            result.AddResult(False)
        End Try
        logger.Info("QE02")

        ' The answer is the verdict accumulated in result across all the checks added above,
        ' including any False from the Catch.
        Return result.IsRight
    End Function
End Class
