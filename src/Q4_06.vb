' Grades a hyperlink on the 団体総合 sheet. B4 must show 北町学院大学, and its first hyperlink must point
' inside the workbook to cell B13 of 参加校一覧. Results go into a clsResult whose IsRight is returned.
Option Compare Text

Imports Microsoft.Office.Interop.Excel
Imports VBIDE = Microsoft.Vbe.Interop

Public Class Q4_06
    Inherits Q4Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger(
                             System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)


    Protected Overrides Function Mark() As Boolean
        Dim objResult as New clsResult()
        Try
            logger.Info("QE01")

            dim iSheetNum As Integer = findSheetNumber("団体総合")
            ' ----------------------
            ' 正答条件のファイル・シートと異なる場合は終了
            ' ----------------------
            If iSheetNum > 0 Then

                Dim objSheet As _Worksheet = _Excel.App.ActiveWorkbook.Sheets(iSheetNum)

                ' Text is the displayed string, so a number format or a column too narrow for the
                ' value changes what is compared.
                objResult.AddResult(CStr(objSheet.Range("B4").Text) = "北町学院大学")
                If objSheet.Range("B4").Hyperlinks.Count() <> 0 Then
                    ' SubAddress holds the in-workbook target; Hyperlinks is 1-based, and a cell
                    ' with no link records a failure instead of throwing.
                    objResult.AddResult(objSheet.Range("B4").Hyperlinks(1).SubAddress = "参加校一覧!B13")
                Else
                    objResult.AddResult(False)
                End If
            Else
                objResult.AddResult(False)
            End If


        Catch ex As Exception
            logger.Warn("QE03")
            objResult.AddResult(False)

        End Try

        logger.Info("QE02")
        Return objResult.IsRight

    End Function
End Class
