Option Compare Text

Imports log4net
Imports Microsoft.Office.Interop

''' <summary>
''' C3 and C4 each add one result. Both must pass.
''' </summary>
Public Class Q2_06
    Inherits Q2Base

    ''' <summary>
    ''' Grades two answer cells on the active workbook's sheet named 大会記録: C3 must take the minimum
    ''' and C4 the average of D4:D39 on the 歴代優勝者 sheet. Each cell's formula is tried against
    ''' several accepted forms in order, and each cell adds one pass or fail to a clsResult. That
    ''' result's IsRight becomes the return value, and info logs mark the start and end.
    ''' </summary>
    Private logger As log4net.ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>
    ''' 採点
    ''' </summary>
    ''' <returns></returns>
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        Try
            logger.Info("QE01")

            ' A sheet number of zero or less is treated as a missing sheet, and then only one
            ' False is added instead of two.
            Dim mark_sheetNo As Integer = findSheetNumber("大会記録")

            If mark_sheetNo > 0 Then

                Dim oSheet As Excel._Worksheet
                oSheet = _Excel.App.ActiveWorkbook.Sheets(mark_sheetNo)

                ' Relative, fully absolute and row-absolute references to D4:D39 are all accepted.
                If clsExcelQuest.CompFormula(oSheet.Range("C3").Formula, "=MIN(歴代優勝者!D4:D39)") Then
                    result.AddResult(True)

                ElseIf clsExcelQuest.CompFormula(oSheet.Range("C3").Formula, "=MIN(歴代優勝者!$D$4:$D$39)") Then
                    result.AddResult(True)
                ElseIf clsExcelQuest.CompFormula(oSheet.Range("C3").Formula, "=MIN(歴代優勝者!D$4:D$39)") Then
                    result.AddResult(True)
                ElseIf CStr(oSheet.Range("C3").Text) = "50.45" AndAlso CStr(oSheet.Range("C3").Formula).StartsWith("=MIN(") AndAlso CStr(oSheet.Range("C3").Formula).EndsWith("[記録])") Then
                    result.AddResult(True)
                Else

                    result.AddResult(False)
                End If

                If clsExcelQuest.CompFormula(oSheet.Range("C4").Formula, "=AVERAGE(歴代優勝者!D4:D39)") Then
                    result.AddResult(True)

                ElseIf clsExcelQuest.CompFormula(oSheet.Range("C4").Formula, "=AVERAGE(歴代優勝者!$D$4:$D$39)") Then
                    result.AddResult(True)

                ElseIf clsExcelQuest.CompFormula(oSheet.Range("C4").Formula, "=AVERAGE(歴代優勝者!D$4:D$39)") Then
                    result.AddResult(True)

                ElseIf CStr(oSheet.Range("C4").Text) = "55.18" AndAlso CStr(oSheet.Range("C4").Formula).StartsWith("=AVERAGE(") AndAlso CStr(oSheet.Range("C4").Formula).EndsWith("[記録])") Then
                    result.AddResult(True)
                Else
                    result.AddResult(False)
                End If
            Else
                result.AddResult(False)
            End If

        Catch ex As Exception
            ' Any error raised while reading or comparing cells counts as a failure and is not
            ' rethrown.
            logger.Warn("QE03")
            result.AddResult(False) '例外 = 不正解
        End Try

        logger.Info("QE02")

        Return result.IsRight
    End Function

End Class
