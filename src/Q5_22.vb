''' <summary>
''' Marks the sheet named フリーエリア利用実績 on three points: the COUNT formulas in C38:E38, the absence of
''' COUNT formulas in row 39, and the right borders of C38:E38. Each check adds one boolean to a
''' clsResult, and Mark returns its IsRight value. A missing sheet or any exception adds False
''' instead.
''' </summary>
Public Class Q5_22
    Inherits Q5Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim objRes As New clsResult
        Try
            logger.Info("QE01")

            Dim sheetNo As Integer = findSheetNumber("フリーエリア利用実績")
            ' Zero or less means the sheet was not found, so a single False is the only result
            ' recorded.
            If (sheetNo > 0) Then
                Dim sheet1 As Microsoft.Office.Interop.Excel._Worksheet = _Excel.App.ActiveWorkbook.Sheets(sheetNo)

                ' Row 38 must count rows 6 to 36 in each of columns C, D and E.
                objRes.AddResult(clsExcelQuest.CompFormula(sheet1.Range("C38").Formula, "=COUNT(C6:C36)"))
                objRes.AddResult(clsExcelQuest.CompFormula(sheet1.Range("D38").Formula, "=COUNT(D6:D36)"))
                objRes.AddResult(clsExcelQuest.CompFormula(sheet1.Range("E38").Formula, "=COUNT(E6:E36)"))

                ' Row 39 must not start with =COUNT, which catches a formula filled one row too
                ' far.
                objRes.AddResult(Not(clsOfficeQuest.BeginWith(sheet1.Range("C39").Formula, "=COUNT")))
                ' Each column is tested on its own, so a stray COUNT in only one cell of row 39
                ' still adds a False.
                objRes.AddResult(Not(clsOfficeQuest.BeginWith(sheet1.Range("D39").Formula, "=COUNT")))
                objRes.AddResult(Not(clsOfficeQuest.BeginWith(sheet1.Range("E39").Formula, "=COUNT")))

                ' C38 and D38 need a thick double right edge. E38 is different: its right edge
                ' must be thick but continuous.
                With sheet1.Range("C38")
                    ' Style and weight are read as separate results, so a double edge with any
                    ' weight other than thick still adds one False.
                    objRes.AddResult(.Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeRight).LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlDouble)
                    objRes.AddResult(.Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeRight).Weight = Microsoft.Office.Interop.Excel.XlBorderWeight.xlThick)
                End With

                With sheet1.Range("D38")
                    objRes.AddResult(.Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeRight).LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlDouble)
                    objRes.AddResult(.Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeRight).Weight = Microsoft.Office.Interop.Excel.XlBorderWeight.xlThick)
                End With

                With sheet1.Range("E38")
                    ' A double edge on E38 fails this check even though the same edge passes on
                    ' C38 and D38.
                    objRes.AddResult(.Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeRight).LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous)
                    objRes.AddResult(.Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeRight).Weight = Microsoft.Office.Interop.Excel.XlBorderWeight.xlThick)
                End With

            Else
                objRes.AddResult(False)
            End If
        Catch ex As Exception
            ' Results added before the exception are kept. The remaining checks are skipped, and
            ' this False marks the attempt as failed.
            logger.Warn("QE03")
            objRes.AddResult(False)
        End Try
        logger.Info("QE02")
        Return objRes.IsRight
    End Function
End Class
