' Marks whether column D of the table on the 寄贈先 sheet holds an IF formula that returns one of two
' product names, depending on whether the 希望分類 value is 知育. The D4 formula decides which form is
' expected: either a structured reference ([@希望分類]) or a plain reference to column C. Rows 4 to 8
' are then checked against that one form, and the loop stops at the first mismatch. A missing
' sheet, an unrecognised D4 formula or any exception records a failure, and the method returns
' res.IsRight.
Imports Microsoft.Office.Interop.Excel
Public Class Q4_31
    Inherits Q4Base


    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim res As New clsResult


        Try

            logger.Info("QE01")

            Dim tmpSheetNo As Integer

            tmpSheetNo = findSheetNumber("寄贈先")
            If (tmpSheetNo > 0) Then
                Dim tmpBook As Workbook = _Excel.App.ActiveWorkbook
                Dim tmpSheet As _Worksheet = tmpBook.Sheets(tmpSheetNo)
                ' Half-width katakana spellings of the product names are rewritten to full-width
                ' before comparing, so a formula typed with either width is accepted.
                If (CompFormula(CStr(tmpSheet.Range("D4").Formula).Replace("ﾓｸﾓｸｼﾞｸﾞｿｰﾊﾟｽﾞﾙ", "モクモクジグソーパズル").Replace("ｺﾛﾘﾝﾌﾞｰｽﾀｰ", "コロリンブースター"), "=IF([@希望分類]=""知育"",""モクモクジグソーパズル"",""コロリンブースター"")")) Then
                    For LineNo As Integer = 4 To 8
                        Dim tmpCell As Range = tmpSheet.Range("D" & LineNo)
                        res.AddResult(CompFormula(CStr(tmpCell.Formula).Replace("ﾓｸﾓｸｼﾞｸﾞｿｰﾊﾟｽﾞﾙ", "モクモクジグソーパズル").Replace("ｺﾛﾘﾝﾌﾞｰｽﾀｰ", "コロリンブースター"), "=IF([@希望分類]=""知育"",""モクモクジグソーパズル"",""コロリンブースター"")"))
                        If (res.IsRight = False) Then Exit For
                    Next
                ElseIf (CompFormula(CStr(tmpSheet.Range("D4").Formula).Replace("ﾓｸﾓｸｼﾞｸﾞｿｰﾊﾟｽﾞﾙ", "モクモクジグソーパズル").Replace("ｺﾛﾘﾝﾌﾞｰｽﾀｰ", "コロリンブースター"), "=IF(C4=""知育"",""モクモクジグソーパズル"",""コロリンブースター"")")) Then
                    For LineNo As Integer = 4 To 8
                        Dim tmpCell As Range = tmpSheet.Range("D" & LineNo)
                        ' The expected reference follows the row, e.g. row 6 must read
                        ' =IF(C6="知育",...).
                        res.AddResult(CompFormula(CStr(tmpCell.Formula).Replace("ﾓｸﾓｸｼﾞｸﾞｿｰﾊﾟｽﾞﾙ", "モクモクジグソーパズル").Replace("ｺﾛﾘﾝﾌﾞｰｽﾀｰ", "コロリンブースター"), "=IF(C" & LineNo & "=""知育"",""モクモクジグソーパズル"",""コロリンブースター"")"))
                        If (res.IsRight = False) Then Exit For
                    Next
                Else
                    res.AddResult(False)
                End If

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

    '=IF([@希望分類]="知育","モクモクジグソーパズル","コロリンブースター")

End Class
