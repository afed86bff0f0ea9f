' Marks whether column D, rows 5 to 30, of the 取扱商品 sheet joins columns F and E with a hyphen
' through TEXTJOIN. The ignore-empty flag may be TRUE, omitted or a positive integer. The form
' found in D5 sets the form every row must use, and the loop stops at the first mismatch. Before
' the check, an active chart is deselected by selecting G2 on the 種類別 sheet.
Imports Microsoft.Office.Interop.Excel
Imports System.Text.RegularExpressions

Public Class Q5_01
    Inherits Q5Base
    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim res As New clsResult


        Try
            logger.Info("QE01")

            Dim tmpSheetNo As Integer = findSheetNumber("取扱商品")

            If (tmpSheetNo > 0) Then

                Dim tmpBook As Workbook = _Excel.App.ActiveWorkbook

                Dim tmpSheet As _Worksheet = tmpBook.Sheets(tmpSheetNo)
                ' A missing 種類別 sheet or a sheet without a shape makes these lookups throw, and
                ' the Catch records a failure.
                Dim tmpSheet2 As _Worksheet = tmpBook.Sheets(findSheetNumber("種類別"))
                Dim tmpchartObject As ChartObject = tmpSheet2.Shapes.Item(1).OLEFormat.Object
                Dim cht As Chart = tmpchartObject.Chart

                If (_Excel.App.ActiveChart IsNot Nothing) Then
                    cht.Deselect()
                    tmpSheet2.Range("G2").Select()
                End If

                If CStr(tmpSheet.Range("D5").Formula).Equals("=TEXTJOIN(""-"",TRUE,F5,E5)") Then
                    For lineNo As Integer = 5 To 30
                        res.AddResult(CStr(tmpSheet.Range("D" & lineNo).Formula).Equals("=TEXTJOIN(""-"",TRUE,F" & lineNo & ",E" & lineNo & ")"))
                        If (res.IsRight = False) Then Exit For
                    Next
                ElseIf CStr(tmpSheet.Range("D5").Formula).Equals("=TEXTJOIN(""-"",,F5,E5)") Then
                    For lineNo As Integer = 5 To 30
                        res.AddResult(CStr(tmpSheet.Range("D" & lineNo).Formula).Equals("=TEXTJOIN(""-"",,F" & lineNo & ",E" & lineNo & ")"))
                        If (res.IsRight = False) Then Exit For
                    Next
                ElseIf CStr(tmpSheet.Range("D5").Formula).StartsWith("=TEXTJOIN(""-"",") AndAlso CStr(tmpSheet.Range("D5").Formula).EndsWith(",F5,E5)") Then
                    ' The text between the fixed parts is read as the flag, e.g.
                    ' =TEXTJOIN("-",1,F5,E5) gives 1; non-numeric text makes CInt throw.
                    Dim tmpIgnoreEmpty As Integer = CInt(CStr(tmpSheet.Range("D5").Formula).Replace("=TEXTJOIN(""-"",", "").Replace(",F5,E5)", ""))

                    For lineNo As Integer = 5 To 30
                        ' The pattern requires a positive integer without leading zeros, so a flag
                        ' of 0 fails, and so does 01, because the exact-text test below compares
                        ' it with 1.
                        Dim tmpREGEX As String = "=TEXTJOIN\(""-""," & "[1-9][0-9]*" & ",F" & lineNo & ",E" & lineNo & "\)"

                        res.AddResult(Regex.IsMatch(CStr(tmpSheet.Range("D" & lineNo).Formula), tmpREGEX))
                        ' Each row must also repeat the exact flag value found in D5.
                        res.AddResult(CStr(tmpSheet.Range("D" & lineNo).Formula).Equals("=TEXTJOIN(""-""," & tmpIgnoreEmpty & ",F" & lineNo & ",E" & lineNo & ")"))
                        If (res.IsRight = False) Then Exit For
                    Next

                Else
                    res.AddResult(False)
                End If
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            res.AddResult(False)
        End Try

        logger.Info("QE02")
        Return res.IsRight
    End Function

End Class
