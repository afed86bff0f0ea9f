Option Compare Text

Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Excel

Public Class Q2_31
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

                For i As Integer = 4 To 258

                    Dim cellH As Range = sheet.Range("H" & i)
                    ' Four forms are accepted: a structured [@…] reference or the row's own F
                    ' cell, with the comparison written either way round. For i = 7 the A1 forms
                    ' are =IF(F7>100,…) and =IF(100<F7,…).
                    retv.AddResult(clsExcelQuest.CompFormula(cellH.Formula, "=IF([@数量]>100,""在庫確認"","""")") OrElse clsExcelQuest.CompFormula(cellH.Formula, "=IF(100<[@数量],""在庫確認"","""")") OrElse clsExcelQuest.CompFormula(cellH.Formula, "=IF(F" & i & ">100,""在庫確認"","""")") OrElse clsExcelQuest.CompFormula(cellH.Formula, "=IF(100<F" & i & ",""在庫確認"","""")"))

                    retv.AddResult(cellH.Text = "在庫確認" OrElse cellH.Text = "")
                    retv.AddResult(sheet.Range("I" & i).Formula = "")
                    ' H259 does not depend on i; it must be empty so that the formula is not
                    ' filled past row 258.
                    retv.AddResult(sheet.Range("H259").Formula = "")

                    ' Stops at the first row that leaves retv failing, so later rows are not read.
                    If Not retv.IsRight Then Exit For
                Next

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
