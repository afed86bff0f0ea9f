' Grades the totals in column D of the 改善ポイント sheet. The D6 formula decides which of three
' accepted SUM spellings is in use, and D7 and D8 must then use that same spelling on their own
' rows. D5, D9, E6, E7 and E8 must not start with "=SUM", so the sums sit only in rows 6 to 8 of
' column D. A missing sheet or any exception records a failure.
Imports Microsoft.Office.Interop

Public Class Q4_16
    Inherits Q4Base
    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Sub New()
    End Sub

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        Try
            logger.Info("QE01")
            Dim sheetNumber As Integer = findSheetNumber("改善ポイント")
            If (sheetNumber > 0) Then
                Dim wSheet As Excel.Worksheet
                wSheet = _Excel.App.ActiveWorkbook.Sheets(sheetNumber)

                ' D6 only picks the spelling. For example, "=SUM(C6,B6)" selects the second
                ' branch, after which D7 must read "=SUM(C7,B7)" and a range form there fails.
                If clsExcelQuest.CompFormula(wSheet.Range("D6").Formula, "=SUM(B6:C6)") Then
                    '検証②
                    result.AddResult(clsExcelQuest.CompFormula(wSheet.Range("D7").Formula, "=SUM(B7:C7)"))
                    '検証③
                    result.AddResult(clsExcelQuest.CompFormula(wSheet.Range("D8").Formula, "=SUM(B8:C8)"))
                ElseIf clsExcelQuest.CompFormula(wSheet.Range("D6").Formula, "=SUM(C6,B6)") Then
                    '検証②
                    result.AddResult(clsExcelQuest.CompFormula(wSheet.Range("D7").Formula, "=SUM(C7,B7)"))
                    '検証③
                    result.AddResult(clsExcelQuest.CompFormula(wSheet.Range("D8").Formula, "=SUM(C8,B8)"))
                ElseIf clsExcelQuest.CompFormula(wSheet.Range("D6").Formula, "=SUM(B6,C6)") Then
                    '検証②
                    result.AddResult(clsExcelQuest.CompFormula(wSheet.Range("D7").Formula, "=SUM(B7,C7)"))
                    '検証③
                    result.AddResult(clsExcelQuest.CompFormula(wSheet.Range("D8").Formula, "=SUM(B8,C8)"))
                Else
                    ' An unrecognised D6 formula adds one failure, and the neighbour checks below
                    ' still run.
                    result.AddResult(False)
                End If

                ' 検証④
                result.AddResult(Not clsOfficeQuest.BeginWith(wSheet.Range("D5").Formula, "=SUM"))
                ' 検証⑤
                result.AddResult(Not clsOfficeQuest.BeginWith(wSheet.Range("D9").Formula, "=SUM"))

                '検証⑥
                result.AddResult(Not clsOfficeQuest.BeginWith(wSheet.Range("E6").Formula, "=SUM"))

                '検証⑦
                result.AddResult(Not clsOfficeQuest.BeginWith(wSheet.Range("E7").Formula, "=SUM"))

                '検証⑨
                result.AddResult(Not clsOfficeQuest.BeginWith(wSheet.Range("E8").Formula, "=SUM"))
            Else
                result.AddResult(False)
            End If
        Catch ex As Exception
            result.AddResult(False)
            logger.Warn("QE03")
        End Try
        logger.Info("QE02")

        Return result.IsRight
    End Function
End Class
