' Grades the "試験結果" sheet with a single check: H2 must hold =COUNTA(C5:C44), compared through
' clsExcelQuest.CompFormula. BeforeOpen closes Office before the base open runs. A missing sheet
' or any exception records a failure.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel

''' <summary>型定義</summary>
Public Class Q3_15
    Inherits Q3Base

    ''' <summary>クラス名</summary>
    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>起動前処理</summary>
    Public Overrides Sub BeforeOpen(Optional ByVal isRestore As Boolean = False)
        ' Office is closed before the base open runs.
        _Excel.CloseOffice()
        MyBase.BeforeOpen(isRestore)

    End Sub

    ''' <summary>採点</summary>
    ''' <returns>正誤</returns>
    Protected Overrides Function Mark() As Boolean

        Dim result As New clsResult

        Try
            logger.Info("QE01")


            Dim sheetNumber As Integer = Me.findSheetNumber("試験結果")

            If sheetNumber > 0 Then
                With DirectCast(_Excel.App.ActiveWorkbook.Sheets(sheetNumber), Excel._Worksheet)
                    ' Only the C5:C44 form is tested here; no alternative formula is tried.
                    result.AddResult(clsExcelQuest.CompFormula(.Range("H2").Formula, "=COUNTA(C5:C44)"))

                End With
            Else
                ' A non-positive sheet number means no "試験結果" sheet, which counts as a failure.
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
