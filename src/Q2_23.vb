''' <summary>
''' Marks the table style options of the first table on the 年間申込者数 sheet. Mark locates the sheet
''' with findSheetNumber, takes ListObjects(1), and records six option flags in clsResult. The
''' last-column highlight must be on and the other five options must be off. A missing sheet, a
''' missing table or an exception records False instead.
''' </summary>
Public Class Q2_23
    Inherits Q2Base
    Dim logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    Protected Overrides Function Mark() As Boolean
        Dim objResult As New clsResult        '結果用
        Dim xlObjSheet As Microsoft.Office.Interop.Excel.Worksheet    '操作するシートオブジェクト
        Dim xlObjListObject As Microsoft.Office.Interop.Excel.ListObject
        Try
            logger.Info("QE01")
            Dim SheetNumber As Integer = findSheetNumber("年間申込者数")    '指定するシート名
            If SheetNumber > 0 Then
                xlObjSheet = _Excel.App.ActiveWorkbook.Sheets(SheetNumber)
                If xlObjSheet.ListObjects.Count > 0 Then    'テーブルが存在する場合
                    xlObjListObject = xlObjSheet.ListObjects(1)
                    ' Range.ListObject leads back to the same table, so each flag is in effect
                    ' read from xlObjListObject itself.
                    objResult.AddResult(xlObjListObject.Range.ListObject.ShowTableStyleLastColumn = True)    '「最終列を強調表示」ON
                    objResult.AddResult(xlObjListObject.Range.ListObject.ShowTableStyleRowStripes = False)    '「縞模様（奇数行）」OFF
                    objResult.AddResult(xlObjListObject.Range.ListObject.ShowTableStyleColumnStripes = False)    '「縞模様（奇数列）」OFF
                    objResult.AddResult(xlObjListObject.Range.ListObject.ShowAutoFilterDropDown = False)    '「フィルターボタン」OFF
                    objResult.AddResult(xlObjListObject.Range.ListObject.ShowTotals = False)    '「集計行」OFF
                    objResult.AddResult(xlObjListObject.Range.ListObject.ShowTableStyleFirstColumn = False)    '「最初の列を強調表示」OFF
                Else    'テーブルが存在しない場合
                    ' A sheet without a table gives a single False rather than six separate
                    ' results.
                    objResult.AddResult(False)
                End If
            Else
                objResult.AddResult(False)
            End If
        Catch ex As Exception
            objResult.AddResult(False)
            logger.Warn("QE03")
        End Try
        logger.Info("QE02")
        Return objResult.IsRight
    End Function
End Class
