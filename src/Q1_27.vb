' Grades the number format of D4:G7 on the 料金表 sheet. The whole block must carry one of two
' formats: with a thousands separator or without. Either form must end in the trailing-space
' padding pattern.
Imports Microsoft.Office.Interop
Imports log4net

Public Class Q1_27
    Inherits Q1Base
    Private logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean

        Dim ret As New clsResult
        Try
            logger.Info("QE01")
            Dim sheet_no As Integer = findSheetNumber("料金表")
            If sheet_no > 0 Then
                Dim ws As Excel._Worksheet = CType(_Excel.App.ActiveWorkbook.Sheets(sheet_no), Excel._Worksheet)
                ' Excel reports no single format for a range whose cells differ, so a mixed block
                ' does not pass.
                ret.AddResult(CStr(ws.Range("D4:G7").NumberFormat).Equals("#,##0_ ") OrElse
                              CStr(ws.Range("D4:G7").NumberFormat).Equals("0_ "))
            Else
                ret.AddResult(False)
            End If
        Catch ex As Exception
            ret.AddResult(False)
            logger.Warn("QE03")
        End Try

        logger.Info("QE02")

        Return ret.IsRight

    End Function

End Class
