' Checks that each cell from K2 to K36 on the sales sheet multiplies its own J cell by O1 with the
' row of O1 fixed, and that K37 stays empty. The form written in K2 decides which of four accepted
' patterns every row must follow.
Option Compare Text

Imports log4net
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel

Public Class Q1_32
    Inherits Q1Base
    Private logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    '旅行代理店（R3.3.23）
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        Try
            logger.Info("QE01")

            Dim intSheetNum As Integer = findSheetNumber("10月売上")
            If intSheetNum > 0 Then
                Dim ws As Excel._Worksheet = _Excel.App.ActiveWorkbook.Sheets(intSheetNum)
                For row As Integer = 2 To 36 Step 1
                    Dim cell As Range = ws("K" & row)
                    ' K2 picks the pattern each row is compared against. For row 5 with K2 written
                    ' as "=$O$1*J2", the expected formula is "=$O$1*J5". Option Compare Text lets
                    ' lower-case references match too, and any other K2 form adds False for every
                    ' row.
                    If CStr(ws("K2").Formula) = "=J2*$O$1" Then
                        result.AddResult(CompFormula(CStr(cell.Formula), "=J" & row & "*$O$1"))
                    ElseIf CStr(ws("K2").Formula) = "=J2*O$1" Then
                        result.AddResult(CompFormula(CStr(cell.Formula), "=J" & row & "*O$1"))
                    ElseIf CStr(ws("K2").Formula) = "=$O$1*J2" Then
                        result.AddResult(CompFormula(CStr(cell.Formula), "=$O$1*J" & row & ""))
                    ElseIf CStr(ws("K2").Formula) = "=O$1*J2" Then
                        result.AddResult(CompFormula(CStr(cell.Formula), "=O$1*J" & row & ""))
                    Else
                        result.AddResult(False)
                    End If
                Next
                result.AddResult(CStr(ws("K37").Text) = "")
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
