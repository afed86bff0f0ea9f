' Passes when the active workbook's built-in Comments property, read through
' GetDocumentPropertyValue, contains 営業所別売上 anywhere. An exception adds False.
Option Compare Text
Imports log4net
Imports Excel = Microsoft.Office.Interop.Excel

Public Class Q3_07
    Inherits Q3Base

    Private logger As ILog
    Sub New()
        logger = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType)
    End Sub
    Protected Overrides Function Mark() As Boolean
        Dim result As clsResult = New clsResult
        Try
            logger.Info("QE01")
            Dim curbook As Excel.Workbook
            curbook = _Excel.App.ActiveWorkbook
            ' The asterisks make Like a substring match, and Option Compare Text makes the match
            ' ignore case.
            result.AddResult(GetDocumentPropertyValue(curbook.BuiltinDocumentProperties, "Comments") Like "*営業所別売上*")

        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        End Try
        logger.Info("QE02")
        Return result.IsRight
    End Function

End Class
