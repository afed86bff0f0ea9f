' Grades the table style options of the first table on the sheet named 商品リスト. The first-column
' style must be on, while the total row, the last-column style and banded columns must be off. Any
' further tables on the sheet are not looked at, and a missing sheet or table records False.
Imports log4net
Imports Microsoft.Office.Interop.Excel

Public Class Q3_28
    Inherits Q3Base
    Private logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim res As New clsResult

        Try
            logger.Info("QE01")
            Dim tableSheetNumber As Integer = findSheetNumber("商品リスト")
            If tableSheetNumber > 0 Then
                Dim ws As _Worksheet = _Excel.App.ActiveWorkbook.Sheets(tableSheetNumber)
                If ws.ListObjects.Count > 0 Then

                    ' The table's Range is taken and its ListObject read back, so every check
                    ' below reads ListObjects(1).
                    Dim tbl As Range = ws.ListObjects(1).Range

                    ' タブ「テーブルツール」-「デザイン」
                    ' 「テーブルスタイルのオプション」-「スタイル」- □最初の列 を有効に
                    res.AddResult(tbl.ListObject.ShowTableStyleFirstColumn)
                    ' 「テーブルスタイルのオプション」-「種類」- □集計行 を無効に
                    res.AddResult(Not tbl.ListObject.ShowTotals)
                    ' 「テーブルスタイルのオプション」-「スタイル」- □最後の列 を無効に
                    res.AddResult(Not tbl.ListObject.ShowTableStyleLastColumn)
                    ' 「テーブルスタイルのオプション」-「スタイル」- ✔縞模様(列) を無効に
                    res.AddResult(Not tbl.ListObject.ShowTableStyleColumnStripes)
                Else
                    res.AddResult(False)
                End If
            Else
                res.AddResult(False)
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            res.AddResult(False)
        End Try
        logger.Info("QE02")
        Return res.IsRight
    End Function
End Class
