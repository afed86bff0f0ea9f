' Checks two built-in document properties of the active workbook. Title must equal 売上集計, and
' Category must equal 限定メニュー written with either full-width or half-width katakana. Both checks go
' into one clsResult, and an exception while reading the properties records a failure.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Core
Imports Excel = Microsoft.Office.Interop.Excel

Public Class Q2_12
    Inherits Q2Base

    ''' <summary> ログ </summary>
    Private ReadOnly logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>採点</summary>
    ''' <remarks>文書のプロパティ確認</remarks>
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult

        Try
            logger.Info("QE01")
            Dim wb As Excel.Workbook = _Excel.App.ActiveWorkbook
            result.AddResult(clsExcelQuest.GetDocumentPropertyValue(wb.BuiltinDocumentProperties, "Title").Equals("売上集計"))               'タイトル
            ' String.Equals compares exactly, so the half-width spelling is listed as its own
            ' alternative.
            result.AddResult(clsExcelQuest.GetDocumentPropertyValue(wb.BuiltinDocumentProperties, "Category").Equals("限定メニュー") OrElse clsExcelQuest.GetDocumentPropertyValue(wb.BuiltinDocumentProperties, "Category").Equals("限定ﾒﾆｭｰ"))               '分類項目

        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        End Try
        logger.Info("QE02")
        Return result.IsRight()

    End Function

End Class
