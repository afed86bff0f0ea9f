' Checks the three page-header sections of 売上一覧 against fixed header codes. Option Compare Text
' makes each = comparison case-insensitive, so "&a" would match "&A".
Option Compare Text

Imports MOS365.clsOfficeQuest
Imports Microsoft.Office.Interop


Public Class Q1_14
    Inherits MOS365.Q1Base

    Dim logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult()

        Try
            logger.Info("QE01")
            Dim sheetnumber As Integer = Me.findSheetNumber("売上一覧")
            If sheetnumber > 0 Then
                Dim sls As Excel.PageSetup = CType(_Excel.App.ActiveWorkbook.Sheets(sheetnumber), Excel._Worksheet).PageSetup
                ' Excel header codes: &B toggles bold around the text, &P inserts the page number
                ' and &A the sheet name.
                result.AddResult(sls.CenterHeader = "&B 機密&B")
                result.AddResult(sls.RightHeader = "&P ページ")
                result.AddResult(sls.LeftHeader = "&A")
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
