' Checks number formats on the 改善ポイント sheet. G28:G37 must use one of eight accepted one-decimal
' formats, and F28:F37 must use exactly "0.0". Option Compare Text makes these string comparisons
' case-insensitive, so "[red]" would match "[Red]".
Option Compare Text
Imports Microsoft.Office.Interop

Public Class Q4_19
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

                ' For a multi-cell range, NumberFormat yields a single string only when every cell
                ' shares the same format; mixed formats give Null instead, which cannot satisfy
                ' this check. The accepted set covers plain, trailing-space, parenthesised, red
                ' and triangle-marked negative variants.
                result.AddResult((CStr(wSheet.Range("G28:G37").NumberFormat) = "0.0_);[Red](0.0)") OrElse
                                 (CStr(wSheet.Range("G28:G37").NumberFormat) = "0.0_);(0.0)") OrElse
                                 (CStr(wSheet.Range("G28:G37").NumberFormat) = "0.0;[Red]0.0") OrElse
                                 (CStr(wSheet.Range("G28:G37").NumberFormat) = "0.0_ ") OrElse
                                 (CStr(wSheet.Range("G28:G37").NumberFormat) = "0.0_ ;[Red]-0.0 ") OrElse
                                 (CStr(wSheet.Range("G28:G37").NumberFormat) = "0.0;""△ ""0.0") OrElse
                                 (CStr(wSheet.Range("G28:G37").NumberFormat) = "0.0;""▲ ""0.0") OrElse
                                 (CStr(wSheet.Range("G28:G37").NumberFormat) = "0.0")
                )

                ' Whenever the final term's "0.0" holds, all seven inequality terms hold too, so
                ' this passes only for exactly "0.0". For example, "0.0_ " fails.
                result.AddResult((CStr(wSheet.Range("F28:F37").NumberFormat) <> "0.0_);[Red](0.0)") AndAlso
                                 (CStr(wSheet.Range("F28:F37").NumberFormat) <> "0.0_);(0.0)") AndAlso
                                 (CStr(wSheet.Range("F28:F37").NumberFormat) <> "0.0;[Red]0.0") AndAlso
                                 (CStr(wSheet.Range("F28:F37").NumberFormat) <> "0.0_ ") AndAlso
                                 (CStr(wSheet.Range("F28:F37").NumberFormat) <> "0.0_ ;[Red]-0.0 ") AndAlso
                                 (CStr(wSheet.Range("F28:F37").NumberFormat) <> "0.0;""△ ""0.0") AndAlso
                                 (CStr(wSheet.Range("F28:F37").NumberFormat) <> "0.0;""▲ ""0.0") AndAlso
                                 (CStr(wSheet.Range("F28:F37").NumberFormat) = "0.0")
                                )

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
