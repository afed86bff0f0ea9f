Imports MOS365.clsOfficeQuest
Imports Microsoft.Office.Interop


''' <summary>
''' Grades an Excel task in which the only table on the named sheet must be sorted in descending
''' order. Mark finds the sheet and requires exactly one table on it. It then checks the table's
''' sort settings and compares each data row with the row below it. Every check adds a true or false
''' to one clsResult, whose IsRight value is returned, and any exception adds False.
''' </summary>
Public Class Q1_11
    Inherits MOS365.Q1Base

    Dim logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    
    ''' <summary>
    ''' Expects one table sorted by values, descending on column F, optionally then descending on
    ''' column E. The data rows themselves are checked to confirm the order.
    ''' </summary>
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult()

        Try
            logger.Info("QE01")
            Dim sheetnumber As Integer = Me.findSheetNumber("販売店別集計")
            ' A sheet number of zero or below means the sheet was not found, and the Else branch
            ' records a failure.
            If sheetnumber > 0 Then
                Dim targetSheet As Excel._Worksheet = CType(_Excel.App.ActiveWorkbook.Sheets(sheetnumber), Excel._Worksheet)
                If targetSheet.ListObjects.Count = 1 Then
                    Dim lo As Excel.ListObject = targetSheet.ListObjects(1)
                    result.AddResult(lo.Sort.Header = Excel.XlYesNoGuess.xlYes)
                    ' With one sort field, only a key on F is accepted. With two, F must be the
                    ' first key and E the second.
                    If lo.Sort.SortFields.Count = 1 Then
                        result.AddResult(lo.Sort.SortFields(1).Order = Excel.XlSortOrder.xlDescending)
                        result.AddResult(lo.Sort.SortFields(1).SortOn = Excel.XlSortOn.xlSortOnValues)
                        ' Key.Column is the sheet column number: 6 is F and 5 is E.
                        result.AddResult(lo.Sort.SortFields(1).Key.Column = 6)
                    ElseIf lo.Sort.SortFields.Count = 2 Then
                        result.AddResult(lo.Sort.SortFields(1).Order = Excel.XlSortOrder.xlDescending)
                        result.AddResult(lo.Sort.SortFields(1).SortOn = Excel.XlSortOn.xlSortOnValues)
                        result.AddResult(lo.Sort.SortFields(1).Key.Column = 6)
                        result.AddResult(lo.Sort.SortFields(2).Order = Excel.XlSortOrder.xlDescending)
                        result.AddResult(lo.Sort.SortFields(2).SortOn = Excel.XlSortOn.xlSortOnValues)
                        result.AddResult(lo.Sort.SortFields(2).Key.Column = 5)
                    Else
                        ' Zero sort fields, or three or more, fail outright.
                        result.AddResult(False)
                    End If

                    'ソートフィルなのかどうかの確認
                    For row As Integer = 4 To lo.ListRows.Count + 2
                        ' Each row is compared with the one below it. With 5 list rows the loop
                        ' runs rows 4 to 7 and reads up to row 8, so rows 4 to 8 are covered.
                        Dim cell1 As Excel.Range = targetSheet.Range("F" & row)
                        Dim cell2 As Excel.Range = targetSheet.Range("E" & row)
                        ' When two F values are equal, E must be strictly greater. A tie in both
                        ' columns fails.
                        If CType(cell1.Text, Integer) > CType(targetSheet.Range("F" & (row + 1)).Text, Integer) Then
                            result.AddResult(True)
                        ElseIf CType(cell1.Text, Integer) = CType(targetSheet.Range("F" & (row + 1)).Text, Integer) Then
                            result.AddResult(CType(cell2.Text, Integer) > CType(targetSheet.Range("E" & (row + 1)).Text, Integer))
                        Else
                            result.AddResult(False)
                        End If
                    Next


                End If
            Else
                result.AddResult(False)
            End If
        Catch ex As Exception
            ' This is also reached when a cell's Text cannot be converted to Integer, for example
            ' blank or non-numeric text. That case fails the whole mark instead of ending it with
            ' an error.
            result.AddResult(False)
            logger.Warn("QE03")
        End Try

        logger.Info("QE02")
        Return result.IsRight

    End Function

End Class
