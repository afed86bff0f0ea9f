' Grades the sort of the single table on the detail worksheet in two ways: first the table's
' stored sort fields, then the actual row order. The accepted fields are either one key (column B
' ascending) or three keys (B ascending, C ascending, F descending). The row walk then checks,
' inside each of five listed B values, that adjacent rows ascend by C and, on equal C, descend by
' F. A sheet without exactly one table adds no result here. Text that CInt cannot convert throws
' and lands in the Catch as a failure.
Option Compare Text

Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Excel

Public Class Q2_32
    Inherits Q2Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim retv As New clsResult

        Try
            logger.Info("QE01")

            Dim sn As Integer = findSheetNumber("売上明細")
            If sn > 0 Then

                Dim sheet As _Worksheet
                sheet = _Excel.App.ActiveWorkbook.Sheets.Item(sn)
                ' The table is examined only when it is the sheet's sole table.
                If sheet.ListObjects.Count = 1 Then
                    Dim ltb As ListObject = sheet.ListObjects.Item(1)
                    retv.AddResult(ltb.Sort.Header = XlYesNoGuess.xlYes)

                    ' The single-key case checks the same first key as the three-key case; any
                    ' other field count fails.
                    If ltb.Sort.SortFields.Count = 1 Then
                        retv.AddResult(ltb.Sort.SortFields.Item(1).Order = XlSortOrder.xlAscending)
                        retv.AddResult(ltb.Sort.SortFields.Item(1).SortOn = XlSortOn.xlSortOnValues)
                        ' Key.Column is the worksheet column number of the key range, so 2, 3 and
                        ' 6 mean columns B, C and F, the same cells the row walk reads.
                        retv.AddResult(ltb.Sort.SortFields.Item(1).Key.Column = 2)
                    ElseIf ltb.Sort.SortFields.Count = 3 Then
                        retv.AddResult(ltb.Sort.SortFields.Item(1).Order = XlSortOrder.xlAscending)
                        retv.AddResult(ltb.Sort.SortFields.Item(1).SortOn = XlSortOn.xlSortOnValues)
                        retv.AddResult(ltb.Sort.SortFields.Item(1).Key.Column = 2)

                        retv.AddResult(ltb.Sort.SortFields.Item(2).Order = XlSortOrder.xlAscending)
                        retv.AddResult(ltb.Sort.SortFields.Item(2).SortOn = XlSortOn.xlSortOnValues)
                        retv.AddResult(ltb.Sort.SortFields.Item(2).Key.Column = 3)

                        ' 千の位ミス、200万と4千万とか・・・
                        retv.AddResult(ltb.Sort.SortFields.Item(3).Order = XlSortOrder.xlDescending)
                        retv.AddResult(ltb.Sort.SortFields.Item(3).SortOn = XlSortOn.xlSortOnValues)
                        retv.AddResult(ltb.Sort.SortFields.Item(3).Key.Column = 6)
                    Else
                        retv.AddResult(False)
                    End If

                    ' Data rows are taken to start at row 4, so a table of 250 rows is walked over
                    ' rows 4 to 253. On the last row, i + 1 is the row below the table, and it is
                    ' compared only if its B text matches.
                    For i As Integer = 4 To ltb.ListRows.Count + 3
                        Dim cellB As Range = sheet.Range("B" & i)
                        Dim cellC As Range = sheet.Range("C" & i)
                        Dim cellF As Range = sheet.Range("F" & i)
                        ' Each row is compared only with the next row of the same B value, so the
                        ' order between groups is left to the sort-field checks above. Rows whose
                        ' B text is none of the five are skipped.
                        If cellB.Text = "インドネシア" Then
                            If sheet.Range("B" & (i + 1)).Text = "インドネシア" Then
                                ' For example, C values 3 then 5 pass and 5 then 3 fail. With 4
                                ' and 4 the tie goes to F, where 900 then 800 passes and 800 then
                                ' 900 fails.
                                retv.AddResult(CInt(cellC.Text) <= CInt(sheet.Range("C" & (i + 1)).Text))
                                If CInt(cellC.Text) = CInt(sheet.Range("C" & (i + 1)).Text) Then
                                    retv.AddResult(CInt(cellF.Text) >= CInt(sheet.Range("F" & (i + 1)).Text))
                                End If
                            End If
                        ElseIf cellB.Text = "シンガポール" Then
                            If sheet.Range("B" & (i + 1)).Text = "シンガポール" Then
                                retv.AddResult(CInt(cellC.Text) <= CInt(sheet.Range("C" & (i + 1)).Text))
                                If CInt(cellC.Text) = CInt(sheet.Range("C" & (i + 1)).Text) Then
                                    retv.AddResult(CInt(cellF.Text) >= CInt(sheet.Range("F" & (i + 1)).Text))
                                End If
                            End If
                        ElseIf cellB.Text = "タイ" Then
                            If sheet.Range("B" & (i + 1)).Text = "タイ" Then
                                retv.AddResult(CInt(cellC.Text) <= CInt(sheet.Range("C" & (i + 1)).Text))
                                If CInt(cellC.Text) = CInt(sheet.Range("C" & (i + 1)).Text) Then
                                    retv.AddResult(CInt(cellF.Text) >= CInt(sheet.Range("F" & (i + 1)).Text))
                                End If
                            End If
                        ElseIf cellB.Text = "ベトナム" Then
                            If sheet.Range("B" & (i + 1)).Text = "ベトナム" Then
                                retv.AddResult(CInt(cellC.Text) <= CInt(sheet.Range("C" & (i + 1)).Text))
                                If CInt(cellC.Text) = CInt(sheet.Range("C" & (i + 1)).Text) Then
                                    retv.AddResult(CInt(cellF.Text) >= CInt(sheet.Range("F" & (i + 1)).Text))
                                End If
                            End If
                        ElseIf cellB.Text = "マレーシア" Then
                            If sheet.Range("B" & (i + 1)).Text = "マレーシア" Then
                                retv.AddResult(CInt(cellC.Text) <= CInt(sheet.Range("C" & (i + 1)).Text))
                                If CInt(cellC.Text) = CInt(sheet.Range("C" & (i + 1)).Text) Then
                                    retv.AddResult(CInt(cellF.Text) >= CInt(sheet.Range("F" & (i + 1)).Text))
                                End If
                            End If
                        End If
                    Next


                End If

            Else
                retv.AddResult(False)
            End If

        Catch ex As Exception
            logger.Info("QE03")
            retv.AddResult(False)
        End Try

        logger.Info("QE02")
        Return retv.IsRight
    End Function

End Class
