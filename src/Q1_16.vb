' Checks two things on the 売上一覧 sheet: no conditional-formatting rules remain anywhere in its used
' range, and the headers in G3 and J3 still read 売上数量 and 粗利.
Option Compare Text

Imports MOS365.clsOfficeQuest
Imports Microsoft.Office.Interop


Public Class Q1_16
    Inherits MOS365.Q1Base

    Dim logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult()

        Try
            logger.Info("QE01")
            Dim sheetnumber As Integer = Me.findSheetNumber("売上一覧")
            If sheetnumber > 0 Then
                Dim targetSheet As Excel._Worksheet = CType(_Excel.App.ActiveWorkbook.Sheets(sheetnumber), Excel._Worksheet)
                result.AddResult(targetSheet.UsedRange.FormatConditions.Count = 0)
                ' The two header cells count as a single result, so either one being wrong fails
                ' it.
                result.AddResult((CType(targetSheet.Range("G3").Value, String) = "売上数量" And CType(targetSheet.Range("J3").Value, String) = "粗利"))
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
