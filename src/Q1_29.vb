' Grades the formula in I4 on the 会員利用明細 sheet. The formula must be a UNIQUE call over the
' member-name column, written either as the structured reference or as E4:E44. It may take any of
' the listed optional trailing arguments. Every combination of the three arrays is compared
' against the cell until one matches.
Option Compare Text
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports log4net

Public Class Q1_29
    Inherits Q1Base
    Private logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean

        Dim ret As New clsResult
        Try
            logger.Info("QE01")
            Dim sheet_no As Integer = findSheetNumber("会員利用明細")

            If sheet_no > 0 Then
                Dim ws As Excel._Worksheet = CType(_Excel.App.ActiveWorkbook.Sheets(sheet_no), Excel._Worksheet)
                Dim FuncArray(,) As String
                Dim ReArray(,) As String
                Dim ptnArray(,) As String

                ' 直接入力
                FuncArray = {{"会員利用状況[会員名]", "E4:E44"}}
                ReArray = {{",FALSE", ",0", ",", ""}}
                ptnArray = {{",FALSE", ",0", ",", ""}}

                ' For Each over a two-dimensional array visits every element. Here that means both
                ' source spellings, and four argument suffixes in each of the two inner loops.
                For Each rootFunc As String In FuncArray
                    For Each rootRe As String In ReArray
                        For Each rootptn As String In ptnArray
                            ' For example, "E4:E44" with ",0" and "" builds =UNIQUE(E4:E44,0).
                            If (CStr(ws.Range("I4").Formula) = "=UNIQUE(" + rootFunc + rootRe + rootptn + ")") Then
                                ret.AddResult(True)
                                ' A match ends the innermost loop, and the two checks below then
                                ' end the outer loops, so at most one True is recorded.
                                If ret.IsRight Then
                                    Exit For
                                End If
                            End If
                        Next
                        If ret.IsRight Then
                            Exit For
                        End If
                    Next
                    If ret.IsRight Then
                        Exit For
                    End If
                Next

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
