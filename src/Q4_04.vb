' Grades the workbook's document properties and comments. Once the 集計 sheet is found, the built-in
' Title, Author and Last author properties must read as empty strings, and the 商品一覧 sheet must
' hold at least one comment. Each check is added to a clsResult, and Mark returns its IsRight.
Option Compare Text

Imports Microsoft.Office.Interop.Excel
Imports Scripting

Public Class Q4_04
    Inherits Q4Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger(
                             System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim objResult as New clsResult()     ' 正否
        Try
            logger.Info("QE01")

            dim iSheetNum As Integer = findSheetNumber("集計")
            ' Only iSheetNum is tested below; if this number is not a valid sheet index, the
            ' Sheets lookup throws and the Catch records a failure.
            Dim iProductSheetNum As Integer = findSheetNumber("商品一覧")

            ' ----------------------
            ' 正答条件のファイル・シートと異なる場合は終了
            ' ----------------------
            If iSheetNum > 0 Then

                Dim objWorkbook As Workbook = _Excel.App.ActiveWorkbook
                Dim objProductWorksheet As _Worksheet = objWorkbook.Sheets(iProductSheetNum)

                objResult.AddResult(clsExcelQuest.GetDocumentPropertyValue(objWorkbook.BuiltinDocumentProperties, "Title") = "")
                objResult.AddResult(clsExcelQuest.GetDocumentPropertyValue(objWorkbook.BuiltinDocumentProperties, "Author") = "")
                objResult.AddResult(clsExcelQuest.GetDocumentPropertyValue(objWorkbook.BuiltinDocumentProperties, "Last author") = "")

                ' Any number of comments passes; only an empty Comments collection fails.
                If objProductWorksheet.Comments.Count = 0 Then
                    objResult.AddResult(False)
                Else
                    objResult.AddResult(True)
                End If
            Else
                objResult.AddResult(False)
            End If

        Catch ex As Exception
            logger.Warn("QE03")
            objResult.AddResult(False)

        End Try

        logger.Info("QE02")
        Return objResult.IsRight


    End Function

End Class
