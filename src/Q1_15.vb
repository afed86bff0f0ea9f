' Passes when both the Author and Last author built-in properties of the active workbook, read
' through GetDocumentPropertyValue, come back empty; no sheet lookup is involved.
Option Compare Text

Imports MOS365.clsOfficeQuest
Imports Microsoft.Office.Interop


Public Class Q1_15
    Inherits MOS365.Q1Base

    Dim logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult()

        Try
            logger.Info("QE01")
            Dim wb As Excel.Workbook = _Excel.App.ActiveWorkbook
            result.AddResult(clsExcelQuest.GetDocumentPropertyValue(wb.BuiltinDocumentProperties, "Author") = "")
            result.AddResult(clsExcelQuest.GetDocumentPropertyValue(wb.BuiltinDocumentProperties, "Last author") = "")
        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        End Try

        logger.Info("QE02")
        Return result.IsRight

    End Function

End Class
