' Grades COUNTBLANK formulas on the 個人総合 sheet. E4:J4 must each count blanks in rows 7 to 106 of
' their own column, D4 and K4 must not begin with COUNTBLANK, and K4 must display nothing. Results
' go into a clsResult whose IsRight is returned. When the sheet is not found, no result is
' recorded here.
Option Compare Text

Imports Microsoft.Office.Interop.Excel
Imports VBIDE = Microsoft.Vbe.Interop

Public Class Q4_09
    Inherits Q4Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger(
                             System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)


    Protected Overrides Function Mark() As Boolean
        Dim objResult as New clsResult()
        Try
            logger.Info("QE01")

            dim iSheetNum As Integer = findSheetNumber("個人総合")
            ' ----------------------
            ' 正答条件のファイル・シートと異なる場合は終了
            ' ----------------------
            If iSheetNum > 0 Then
                Dim objWorksheet As _Worksheet = _Excel.App.ActiveWorkbook.Sheets(iSheetNum)
                ' E4 gates the row: if it differs, F4 to J4 are not examined and a single failure
                ' is recorded. Matching is on formula text, so =COUNTBLANK($E$7:$E$106) fails,
                ' while case differences pass under Option Compare Text.
                If CStr(objWorksheet.Range("E4").Formula) = "=COUNTBLANK(E7:E106)" Then
                    objResult.AddResult(CStr(objWorksheet.Range("F4").Formula) = "=COUNTBLANK(F7:F106)")
                    objResult.AddResult(CStr(objWorksheet.Range("G4").Formula) = "=COUNTBLANK(G7:G106)")
                    objResult.AddResult(CStr(objWorksheet.Range("H4").Formula) = "=COUNTBLANK(H7:H106)")
                    objResult.AddResult(CStr(objWorksheet.Range("I4").Formula) = "=COUNTBLANK(I7:I106)")
                    objResult.AddResult(CStr(objWorksheet.Range("J4").Formula) = "=COUNTBLANK(J7:J106)")
                Else
                    objResult.AddResult(False)
                End If
                ' D4 and K4 border the counted columns, so copying the formula one column too far
                ' in either direction is rejected here.
                objResult.AddResult(Not BeginWith(objWorksheet.Range("D4").Formula, "=COUNTBLANK"))
                objResult.AddResult(Not BeginWith(objWorksheet.Range("K4").Formula, "=COUNTBLANK"))
                ' K4 must display an empty string, so any formula or value there that shows
                ' something fails.
                objResult.AddResult(CStr(objWorksheet.Range("K4").Text) = "")

            End If

        Catch ex As Exception
            logger.Warn("QE03")
            objResult.AddResult(False)

        End Try

        logger.Info("QE02")
        Return objResult.IsRight

    End Function

End Class
