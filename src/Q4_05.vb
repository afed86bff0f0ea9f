' Grades text wrapping on the 団体総合 sheet across B3:H23. Column B from row 4 down must wrap, every
' other cell must not wrap, and no cell value may contain a line feed. The chart in the first
' shape is deselected before the cells are read. Each cell adds two results to a clsResult whose
' IsRight is returned.
Option Compare Text

Imports Microsoft.Office.Interop.Excel
Imports VBIDE = Microsoft.Vbe.Interop

Public Class Q4_05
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

                Dim objWorksheet As _Worksheet = _Excel.App.ActiveWorkbook.Sheets(iSheetNum)
                Dim strArrColumn() As String = {"B", "C", "D", "E", "F", "G", "H"}
                ' The first shape must be a chart object; otherwise the cast throws and the Catch
                ' records a failure.
                Dim objChart As Microsoft.Office.Interop.Excel.Chart = CType(objWorksheet.Shapes.Item(1).OLEFormat.Object, Microsoft.Office.Interop.Excel.ChartObject).Chart
                ' When a chart is active, deselecting it and selecting J2 leaves a cell as the
                ' active selection before the cell checks run.
                If _Excel.App.ActiveChart IsNot Nothing Then
                    objChart.Deselect()
                    objWorksheet.Range("J2").Select()
                End If

                ' 21 rows × 7 columns × 2 checks gives 294 results.
                For iRow As Integer = 3 To 23
                    For iColumn As Integer = 0 To 6
                        With objWorksheet.Range(strArrColumn(iColumn) & iRow)
                            If iColumn = 0 AndAlso iRow >= 4 Then
                                objResult.AddResult(CBool(.WrapText))
                            Else
                                objResult.AddResult(Not CBool(.WrapText))
                            End If
                            ' InStr on an empty cell returns 0, so blank cells pass this check.
                            objResult.AddResult(InStr(.Value, vbLf) <= 0)
                        End With
                    Next
                Next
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
