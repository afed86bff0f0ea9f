' Marks the 販売店別集計 sheet of the active workbook by the text-wrap settings of columns A to C in
' rows 1 and 2. Only the header cell B1 may wrap, and it must do so without a typed line break.
Option Compare Text

Imports MOS365.clsOfficeQuest
Imports Microsoft.Office.Interop


Public Class Q1_10
    Inherits MOS365.Q1Base

    Dim logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult()

        Try
            logger.Info("QE01")
            ' A value above zero means the sheet was found; anything else fails the task.
            Dim sheetnumber As Integer = Me.findSheetNumber("販売店別集計")
            If sheetnumber > 0 Then
                Dim targetSheet As Excel._Worksheet = CType(_Excel.App.ActiveWorkbook.Sheets(sheetnumber), Excel._Worksheet)
                For rowNumber As Integer = 1 To 2
                    Dim rangeB As Excel.Range = targetSheet.Range("B" & rowNumber.ToString)
                    Dim rangeA As Excel.Range = targetSheet.Range("A" & rowNumber.ToString)
                    Dim rangeC As Excel.Range = targetSheet.Range("C" & rowNumber.ToString)
                    'タイトル行（ヘッダー）
                    If rowNumber = 1 Then
                        result.AddResult(CType(rangeB.WrapText, Boolean))
                        ' InStr returns 0 when vbLf is absent, and also when B1 is empty. So B1
                        ' passes only if its wrapping comes from the WrapText setting rather than
                        ' from an Alt+Enter line break.
                        result.AddResult(InStr(CType(rangeB.Value, String), vbLf) <= 0)
                    Else
                        ' B2 must not wrap, and cells A and C must not wrap in either row.
                        result.AddResult(Not CType(rangeB.WrapText, Boolean))
                    End If
                    result.AddResult(Not CType(rangeA.WrapText, Boolean))
                    result.AddResult(Not CType(rangeC.WrapText, Boolean))

                Next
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
