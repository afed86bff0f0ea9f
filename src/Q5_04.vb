' Verifies that A5:A203 of 第4四半期 holds the serial numbers 1 to 199 under a "No." header in A4,
' with A204 left empty, and that column B does not repeat those numbers. Each test goes into a
' clsResult whose IsRight is returned.
Option Compare Text
Imports Microsoft.Office.Interop

Public Class Q5_04 : Inherits Q5Base
    Dim logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>
    ''' チェック実処理
    ''' </summary>
    ''' <returns>True:OK False:NG</returns>
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        Dim idx As Integer
        Dim sheet As Excel._Worksheet

        Try
            logger.Info("QE01")
            idx = findSheetNumber("第4四半期")
            If idx > 0 Then
                sheet = _Excel.App.ActiveWorkbook.Sheets(idx)
                ' Row i must show i-4, so row 5 gives "1" and row 203 gives "199". Because Formula
                ' is read rather than the value, numbers filled by a formula such as =A5+1 fail.
                For i As Integer = 5 To 203
                    Dim aStr As String = sheet.Range("A" & i).Formula
                    result.AddResult(aStr = CStr(i - 4))
                    Dim bStr As String = sheet.Range("B" & i).Formula
                    result.AddResult(Not bStr = CStr(i - 4))
                Next
                Dim A4str As String = sheet.Range("A4").Formula
                result.AddResult(A4str = "No.")
                Dim A204str As String = sheet.Range("A204").Formula
                result.AddResult(A204str = "")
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
