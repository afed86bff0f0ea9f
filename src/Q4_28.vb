' Checks column B of the sheet named チケット売上: B6:B47 must hold consecutive numbers, B5 the header
' text 月日 and B48 nothing.
Option Compare Text

Imports log4net

Public Class Q4_28
    Inherits Q4Base

    Private logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult

        Try
            logger.Info("QE01")
            Dim sheetIndex = findSheetNumber("チケット売上")

            If sheetIndex > 0 Then
                Dim ws = CType(_Excel.App.ActiveWorkbook.Sheets(sheetIndex), Microsoft.Office.Interop.Excel._Worksheet)

                '連番の検証
                Dim num = 45127
                Dim row = 6
                Do
                    num += +1
                    ' Formula returns a constant as typed, so a cell filled by a formula such as
                    ' =B6+1 fails even if its value is right.
                    If CStr(ws.Range("B" & row).Formula) = CStr(num) Then
                        result.AddResult(True)
                    Else
                        result.AddResult(False)
                        ' Stops at the first mismatch, leaving one False among the results.
                        Exit Do
                    End If

                    row += +1
                Loop While row <= 47

                result.AddResult(CStr(ws.Range("B5").Text) = "月日")
                result.AddResult(CStr(ws.Range("B48").Text) = "")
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
