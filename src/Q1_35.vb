Option Compare Text

Imports log4net
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel

Public Class Q1_35
    Inherits Q1Base
    ''' <summary>
    ''' The logger is named after the declaring type, so its entries carry this class's name.
    ''' </summary>
    Private logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    '宿泊先リスト (R3.3.23)
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult

        Try
            logger.Info("QE01")

            Dim intSheetNum As Integer = findSheetNumber("宿泊先リスト")

            ' If no sheet is found, nothing is added to result, and the return depends only on how
            ' IsRight treats an empty result.
            If intSheetNum > 0 Then
                ' Sheets is indexed from 1 here, with the number findSheetNumber returned.
                Dim targetSheet As Excel._Worksheet = _Excel.App.ActiveWorkbook.Sheets(intSheetNum)

                ' B9 and B10 must both be "K" before the rest is checked. Otherwise the task fails
                ' once.
                If CStr(targetSheet("B9").Formula) = "K" AndAlso CStr(targetSheet("B10").Formula) = "K" Then
                    ' Formula yields a formula's text rather than its value, so a cell computing
                    ' "I" through a formula fails. Option Compare Text makes this comparison
                    ' case-insensitive, so "i" passes.
                    result.AddResult(CStr(targetSheet("B4").Formula) = "I")
                    result.AddResult(CStr(targetSheet("B5").Formula) = "I")
                    result.AddResult(CStr(targetSheet("B6").Formula) = "I")
                    result.AddResult(CStr(targetSheet("B7").Formula) = "K")
                    result.AddResult(CStr(targetSheet("B8").Formula) = "K")
                    result.AddResult(CStr(targetSheet("B11").Formula) = "N")
                    result.AddResult(CStr(targetSheet("B12").Formula) = "N")
                    result.AddResult(CStr(targetSheet("B13").Formula) = "N")
                    result.AddResult(CStr(targetSheet("B14").Formula) = "S")
                    result.AddResult(CStr(targetSheet("B15").Formula) = "S")
                    result.AddResult(CStr(targetSheet("B16").Formula) = "S")
                Else
                    result.AddResult(False)
                End If
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            ' Any exception, including a COM error partway through, adds one False after the
            ' checks already recorded.
            result.AddResult(False)
        End Try

        ' This is logged after both normal and failed paths, before returning.
        logger.Info("QE02")

        Return result.IsRight
    End Function
End Class
