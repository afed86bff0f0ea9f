' Grades MAX formulas on the "試験結果" sheet. Row 46 must hold =MAX over rows 5 to 44 for each of
' columns D to H, and row 45 in those columns must not start with =MAX. D46 acts as a gate: E46 to
' H46 are checked only when it matches, otherwise a single failure is recorded. The row 45 checks
' run either way.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel

''' <summary>型定義</summary>
Public Class Q3_16
    Inherits Q3Base

    ''' <summary>クラス名</summary>
    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>採点</summary>
    ''' <returns>正誤</returns>
    Protected Overrides Function Mark() As Boolean

        Dim result As New clsResult

        Try
            logger.Info("QE01")


            Dim sheetNumber As Integer = Me.findSheetNumber("試験結果")

            If sheetNumber > 0 Then
                
                With DirectCast(_Excel.App.ActiveWorkbook.Sheets(sheetNumber), Excel._Worksheet)
                    '行末選択
                    If clsExcelQuest.CompFormula(.Range("D46").Formula, "=MAX(D5:D44)") Then
                        result.AddResult(clsExcelQuest.CompFormula(.Range("E46").Formula, "=MAX(E5:E44)"))
                        result.AddResult(clsExcelQuest.CompFormula(.Range("F46").Formula, "=MAX(F5:F44)"))
                        result.AddResult(clsExcelQuest.CompFormula(.Range("G46").Formula, "=MAX(G5:G44)"))
                        result.AddResult(clsExcelQuest.CompFormula(.Range("H46").Formula, "=MAX(H5:H44)"))
                    Else
                        ' A wrong D46 stands for the whole row, so E46 to H46 are not inspected.
                        result.AddResult(False)
                    End If

                    '途中文字
                    result.AddResult(Not clsOfficeQuest.BeginWith(.Range("D45").Formula, "=MAX"))
                    ' Row 45 lies between the data, which ends at row 44, and the answer row 46. A
                    ' MAX started there fails even when row 46 is also right.
                    result.AddResult(Not clsOfficeQuest.BeginWith(.Range("E45").Formula, "=MAX"))
                    result.AddResult(Not clsOfficeQuest.BeginWith(.Range("F45").Formula, "=MAX"))
                    result.AddResult(Not clsOfficeQuest.BeginWith(.Range("G45").Formula, "=MAX"))
                    result.AddResult(Not clsOfficeQuest.BeginWith(.Range("H45").Formula, "=MAX"))

                End With

            Else
                result.AddResult(False)
            End If

        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        End Try
        logger.Info("QE02")

        Return result.IsRight
    End Function
End Class
