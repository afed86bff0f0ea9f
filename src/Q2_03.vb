' Grades the formula in column H of the 歴代優勝者 sheet, which must take the first two characters of
' the 大会名 value. Four accepted forms are tried against H4: LEFT or MID, each written with either a
' structured table reference or a plain G-column reference. The first form that H4 matches is then
' required in every row from 4 to 39. If H4 matches none of them, the answer is wrong.
Imports log4net
Imports Microsoft.Office.Interop

Public Class Q2_03
    Inherits Q2Base

    Private logger As log4net.ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>
    ''' 採点
    ''' </summary>
    ''' <returns></returns>
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        Try
            logger.Info("QE01")

            Dim mark_sheetNo As Integer = findSheetNumber("歴代優勝者")

            If mark_sheetNo > 0 Then
                ' 対象シートの OEJECT を取得
                Dim oSheet As Excel._Worksheet
                oSheet = _Excel.App.ActiveWorkbook.Sheets(mark_sheetNo)

                ' The structured form [@大会名] reads the same on every row, so the expected text
                ' stays constant through the loop.
                If clsExcelQuest.CompFormula(oSheet.Range("H4").Formula, "=LEFT([@大会名],2)") Then
                    For i As Integer = 4 To 39
                        result.AddResult(clsExcelQuest.CompFormula(oSheet.Range("H" & i).Formula, "=LEFT([@大会名],2)"))
                        ' The loop stops at the first row after which result.IsRight reads False,
                        ' and the remaining rows are skipped.
                        If result.IsRight = False Then
                            Exit For
                        End If
                    Next
                ElseIf clsExcelQuest.CompFormula(oSheet.Range("H4").Formula, "=LEFT(G4,2)") Then
                    For i As Integer = 4 To 39
                        result.AddResult(clsExcelQuest.CompFormula(oSheet.Range("H" & i).Formula, "=LEFT(G" & i & ",2)"))
                        If result.IsRight = False Then
                            Exit For
                        End If
                    Next

                ElseIf clsExcelQuest.CompFormula(oSheet.Range("H4").Formula, "=MID([@大会名],1,2)") Then
                    For i As Integer = 4 To 39
                        result.AddResult(clsExcelQuest.CompFormula(oSheet.Range("H" & i).Formula, "=MID([@大会名],1,2)"))
                        If result.IsRight = False Then
                            Exit For
                        End If
                    Next
                ElseIf clsExcelQuest.CompFormula(oSheet.Range("H4").Formula, "=MID(G4,1,2)") Then
                    For i As Integer = 4 To 39
                        result.AddResult(clsExcelQuest.CompFormula(oSheet.Range("H" & i).Formula, "=MID(G" & i & ",1,2)"))
                        If result.IsRight = False Then
                            Exit For
                        End If
                    Next
                Else
                    result.AddResult(False)
                End If
            Else
                result.AddResult(False)
            End If

        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False) '例外 = 不正解
        End Try

        logger.Info("QE02")

        Return result.IsRight
    End Function

End Class
