' Marks whether cell E22 on the 価格調査 sheet counts the 最安値 column, accepting either the structured
' reference 価格調査[最安値] or the plain range E4:E20. A missing sheet or an exception records a
' failure.
Imports Microsoft.Office.Interop.Excel

Public Class Q4_35
    Inherits Q4Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim res As New clsResult


        Try

            logger.Info("QE01")

            Dim tmpSheetNo As Integer
            tmpSheetNo = findSheetNumber("価格調査")
            If (tmpSheetNo > 0) Then
                Dim tmpSheet As _Worksheet
                Dim tmpBook As Workbook = _Excel.App.ActiveWorkbook
                tmpSheet = tmpBook.Sheets(tmpSheetNo)
                ' Only the formula text of E22 is inspected, not its computed value.
                res.AddResult(CompFormula(tmpSheet.Range("E22").Formula, "=COUNT(価格調査[最安値])") OrElse CompFormula(tmpSheet.Range("E22").Formula, "=COUNT(E4:E20)"))

            Else
                res.AddResult(False)
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            res.AddResult(False)
        End Try
        logger.Info("QE02")

        Return res.IsRight

    End Function

End Class
