' Grades the formatting of cell B13 on one named worksheet. B13 may not span columns, must be
' aligned general or centered horizontally and centered vertically, and must carry no indent. Each
' check goes into retv, whose IsRight is returned; a missing sheet or any exception adds a False
' result.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Excel

Public Class Q2_29
    Inherits Q2Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim retv As New clsResult

        Try
            logger.Info("QE01")
            Dim sn As Integer = findSheetNumber("人気エリアアンケート")
            If sn > 0 Then
                Dim sh As _Worksheet
                sh = _Excel.App.ActiveWorkbook.Sheets.Item(sn)

                ' MergeArea of an unmerged cell is the cell itself, so one column passes; a merge
                ' over rows only would pass too.
                retv.AddResult(sh.Range("B13").MergeArea.Columns.Count = 1)
                retv.AddResult(sh.Range("B13").HorizontalAlignment = XlHAlign.xlHAlignGeneral OrElse sh.Range("B13").HorizontalAlignment = XlHAlign.xlHAlignCenter)
                retv.AddResult(sh.Range("B13").VerticalAlignment = XlVAlign.xlVAlignCenter)
                retv.AddResult(sh.Range("B13").IndentLevel = 0)

            Else
                retv.AddResult(False)
            End If

        Catch ex As Exception
            retv.AddResult(False)
            logger.Warn("QE03")
        End Try

        logger.Info("QE02")
        Return retv.IsRight
    End Function


End Class
