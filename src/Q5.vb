' Grades exam tasks by inspecting the workbook that is active in the shared Excel instance,
' _Excel.App.ActiveWorkbook. Each class overrides Mark. It finds its sheet through
' findSheetNumber, reads cells, shapes, page setup, tables or document properties, and adds one
' Boolean per check to a clsResult, whose IsRight is then returned. Every Mark logs QE01 on entry
' and QE02 on exit. An exception is logged as QE03 and recorded as a failed check instead of
' escaping. Option Compare Text makes every string comparison with = case-insensitive, and that
' includes the expected formulas, titles and number formats below. Q5_19 also overrides
' BeforeProject and AfterProject, which save three column widths of another sheet to a text file
' and remove the Result copy once the exam has ended.
Option Compare Text
Option Explicit On

Imports log4net
Imports System.Reflection
Imports System.IO
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel

''' <summary>
''' グラフを作成することができる
''' </summary>
Public Class Q5_11
    Inherits Q5Base
    ''' <summary>
    ''' Each class keeps its own logger named after its declaring type, so log lines show which
    ''' question was being graded.
    ''' </summary>
    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim subResult As New clsResult
        Try
            logger.Info("QE01")
            ' findSheetNumber gives the sheet's position for indexing Sheets; a value of zero or
            ' less means the sheet was not found and the question fails at once.
            Dim sheetNum As Integer = findSheetNumber("売上集計")
            If sheetNum > 0 Then
                Dim sheet As Excel._Worksheet = _Excel.App.ActiveWorkbook.Sheets(sheetNum)
                ' Shapes are walked by a 1-based index. A shape that is not a chart adds no
                ' result, so the outcome rests only on the charts present.
                If sheet.Shapes.Count > 0 Then
                    For i As Integer = 1 To sheet.Shapes.Count
                        If sheet.Shapes.Item(i).Type = Microsoft.Office.Core.MsoShapeType.msoChart Then
                            Dim chartObj As Excel.Chart = CType(sheet.Shapes.Item(i).OLEFormat.Object, Excel.ChartObject).Chart
                            ' Title, style and colour are judged together as one result, with the
                            ' style number and colour number compared exactly as Excel reports
                            ' them. Reading ChartTitle on a chart without a title raises an error,
                            ' and the Catch records a failure.
                            If chartObj.ChartTitle.Text = "売上構成比" AndAlso CInt(chartObj.ChartStyle) = 253 AndAlso CInt(chartObj.ChartColor) = 10 Then
                                subResult.AddResult(True)
                            Else
                                subResult.AddResult(False)
                            End If
                            ' Alt text is a separate result for each chart, so a chart can pass
                            ' the styling check and still fail here.
                            subResult.AddResult(sheet.Shapes.Item(i).AlternativeText = "売上構成比グラフ")
                        End If
                    Next
                Else
                    ' A sheet with no shapes at all fails, since no chart could have been created.
                    subResult.AddResult(False)
                End If
            Else
                subResult.AddResult(False)
            End If
        Catch ex As System.Exception
            logger.Warn("QE03")
            ' Adding False here means an error partway through cannot leave only the passing
            ' results that were recorded before it.
            subResult.AddResult(False)
        End Try
        logger.Info("QE02")
        Return subResult.IsRight
    End Function
End Class

''' <summary>
''' レポートを作成することができる
''' </summary>
Public Class Q5_12
    Inherits Q5Base
    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim subResult As New clsResult
        Try
            logger.Info("QE01")
            Dim book As Excel.Workbook = _Excel.App.ActiveWorkbook
            Dim findSheet As Boolean = False
            ' Every sheet is scanned because the report sheet is not looked up by name. A sheet
            ' that is not a worksheet fails the typed loop conversion, and the Catch handles it.
            For Each sheet As Excel.Worksheet In book.Sheets
                ' B1 holds the report heading. Text is the displayed string, and a heading for
                ' either workbook file name is accepted.
                If CStr(sheet.Range("B1").Text) = "mogi5-project2.xlsx の互換性レポート" OrElse CStr(sheet.Range("B1").Text) = "mogi5-12.xlsx の互換性レポート" Then
                    findSheet = True
                End If
            Next
            ' Only one result is added whatever the number of sheets, and it is true when any
            ' sheet matched.
            subResult.AddResult(findSheet)
        Catch ex As System.Exception
            logger.Warn("QE03")
            subResult.AddResult(False)
        End Try
        logger.Info("QE02")
        Return subResult.IsRight
    End Function

End Class

''' <summary>
''' 「用紙サイズ」を「A4」、「印刷の向き」を「横」に設定
''' </summary>
Public Class Q5_13
    Inherits Q5Base
    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim subResult As New clsResult
        Try
            logger.Info("QE01")
            Dim sheetNum As Integer = findSheetNumber("月刊誌")
            If sheetNum > 0 Then
                ' Paper size and orientation each add their own result, so both must be set on
                ' 月刊誌.
                Dim ps As Excel.PageSetup = _Excel.App.ActiveWorkbook.Sheets(sheetNum).PageSetup
                subResult.AddResult(ps.PaperSize = Excel.XlPaperSize.xlPaperA4)                 ' 用紙サイズ : A4
                subResult.AddResult(ps.Orientation = Excel.XlPageOrientation.xlLandscape)       ' 印刷の向き：横
                ps = Nothing
            Else
                subResult.AddResult(False)
            End If
        Catch ex As System.Exception
            logger.Warn("QE03")
            subResult.AddResult(False)
        End Try
        logger.Info("QE02")
        Return subResult.IsRight
    End Function

End Class

''' <summary>
''' フォントを太字、水平位置を中央揃え、垂直位置を上下中央
''' </summary>
Public Class Q5_14
    Inherits Q5Base
    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim subResult As New clsResult
        Try
            logger.Info("QE01")
            Dim sheetNum As Integer = findSheetNumber("月刊誌")
            If sheetNum > 0 Then
                Dim targetRng As Excel.Range = _Excel.App.ActiveWorkbook.Sheets(sheetNum).Range("A1")
                ' A merge area one column wide means A1 is not merged across columns, so the
                ' heading has to be centred by alignment settings rather than by merging.
                subResult.AddResult(targetRng.MergeArea.Columns.Count = 1)                          ' セル結合されている場合の範囲
                subResult.AddResult(targetRng.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter)  ' 水平位置を中央揃え
                subResult.AddResult(targetRng.VerticalAlignment = Excel.XlVAlign.xlVAlignCenter)    ' 垂直位置を上下中央
                Dim font As Excel.Font = targetRng.Font                                             ' フォント
                ' FontStyle is the style name Excel reports. It must read exactly 太字, so a
                ' combined style such as bold italic gives another name and fails.
                subResult.AddResult(font.FontStyle.ToString = "太字")                                '           太字
            Else
                subResult.AddResult(False)
            End If
        Catch ex As System.Exception
            logger.Warn("QE03")
            subResult.AddResult(False)
        End Try
        logger.Info("QE02")
        Return subResult.IsRight
    End Function
End Class

''' <summary>
''' 集計行を表示
''' SUBTOTAL関数ですか？
''' </summary>
Public Class Q5_15
    Inherits Q5Base
    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim subResult As New clsResult
        Try
            logger.Info("QE01")
            Dim sheetNum As Integer = findSheetNumber("月刊誌")
            ' When 月刊誌 is not found, no result is added in this branch.
            If sheetNum > 0 Then
                Dim ws As Excel._Worksheet = _Excel.App.ActiveWorkbook.Sheets(sheetNum)
                Dim targetRng As Excel.Range = ws.Range("A3:E15")
                ' Without a table on the sheet there can be no totals row, so a single failing
                ' result is recorded.
                If ws.ListObjects.Count > 0 Then
                    ' ListObject is the table holding the range. If A3:E15 is not inside a table
                    ' it is Nothing, reading ShowTotals raises an error, and the Catch records a
                    ' failure. The header sits in row 3 and the data in rows 4 to 15, which puts
                    ' the totals row in row 16.
                    subResult.AddResult(targetRng.ListObject.ShowTotals)    ' 集計行を表示
                    ' Three forms of the average are accepted. One is the SUBTOTAL form with
                    ' function 101, which averages and skips hidden rows. The others are a plain
                    ' AVERAGE over D4:D15 and AVERAGE on the column reference. E16 below follows
                    ' the same pattern.
                    subResult.AddResult((ws.Range("D16").Formula = "=SUBTOTAL(101,[売上部数])") _
                                            OrElse (ws.Range("D16").Formula = "=AVERAGE(D4:D15)") _
                                            OrElse (ws.Range("D16").Formula = "=AVERAGE([売上部数])")) ' 「売上部数」
                    subResult.AddResult((ws.Range("E16").Formula = "=SUBTOTAL(101,[売上金額])") _
                                            OrElse (ws.Range("E16").Formula = "=AVERAGE(E4:E15)") _
                                            OrElse (ws.Range("E16").Formula = "=AVERAGE([売上金額])")) ' 「売上金額」
                    '  SubTotal関数が使われていた場合
                    subResult.AddResult(clsExcelQuest.CompFormula(ws.Range("B16").Formula, ""))                  ' 「雑誌コード」は空白セル
                    ' B16 and C16 are each compared through CompFormula against an empty string,
                    ' so these totals cells are expected to hold nothing.
                    subResult.AddResult(clsExcelQuest.CompFormula(ws.Range("C16").Formula, ""))                 ' 「雑誌名」は空白セル
                Else
                    subResult.AddResult(False)
                End If
            End If
        Catch ex As System.Exception
            logger.Warn("QE03")
            subResult.AddResult(False)
        End Try
        logger.Info("QE02")
        Return subResult.IsRight
    End Function
End Class

''' <summary>
'''  テーブルに「増刊号」と入力する
'''  コメントの追加
''' </summary>
Public Class Q5_16
    Inherits Q5Base
    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim subResult As New clsResult
        Try
            logger.Info("QE01")
            Dim sheetNum As Integer = findSheetNumber("増刊号")
            If sheetNum > 0 Then
                Dim ws As Excel._Worksheet = _Excel.App.ActiveWorkbook.Sheets(sheetNum)
                ' When the sheet has no table, no result is added.
                If ws.ListObjects.Count > 0 Then
                    Dim tbl As Excel.Range = ws.ListObjects(1).Range
                    ' Comparing Address strings requires the first table to span exactly A3:E11,
                    ' so a table that does not reach row 11 fails.
                    subResult.AddResult(tbl.Address = ws.Range("A3:E11").Address) '           テーブルは A3:E11
                    subResult.AddResult(ws.Range("A4").Formula = "K2001F")                  '  A4  K2001F
                    subResult.AddResult(ws.Range("B4").Formula = "満腹・食べ歩き　寿司特集")  '  B4
                    ' Formula returns constants as text, so numbers are compared as strings such
                    ' as "980" and "2220".
                    subResult.AddResult(ws.Range("C4").Formula = "980")                       '  C4  980
                    subResult.AddResult(ws.Range("D4").Formula = "2220")                       '  D4  2220
                    ' E4 must use the structured-reference form for the current row, not an
                    ' A1-style product like =C4*D4.
                    subResult.AddResult(ws.Range("E4").Formula = "=[@価格]*[@売上部数]")       '  E4  =[@価格]*[@売上部数]
                    ' G4 and G5 are read through Text, so each bullet line must be shown in its
                    ' own cell exactly as written.
                    subResult.AddResult(CStr(ws.Range("G4").Text) = "・コミックが好調")
                    subResult.AddResult(CStr(ws.Range("G5").Text) = "・インテリア系は不調")
                End If
            End If
        Catch ex As System.Exception
            logger.Warn("QE03")
            subResult.AddResult(False)
        End Try
        logger.Info("QE02")
        Return subResult.IsRight
    End Function
End Class

''' <summary>
''' C4:C10 にドルの会計表示形式を設定
''' </summary>
Public Class Q5_17
    Inherits Q5Base
    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim subResult As New clsResult
        Try
            logger.Info("QE01")
            Dim sheetNum As Integer = findSheetNumber("輸入雑誌")
            If sheetNum > 0 Then
                Dim ws As Excel._Worksheet = _Excel.App.ActiveWorkbook.Sheets(sheetNum)
                ' NumberFormat on a multi-cell range yields one string only when all cells share a
                ' format; otherwise it comes back null, CStr fails, and the Catch records a
                ' failure. The two accepted strings differ only in the zero section.
                subResult.AddResult((CStr(ws.Range("C4:C10").NumberFormat) = "_-\$* #,##0.00_ ;_-\$* -#,##0.00 ;_-\$* ""-""??_ ;_-@_ " _
                                     OrElse CStr(ws.Range("C4:C10").NumberFormat) = "_-\$* #,##0.00_ ;_-\$* -#,##0.00 ;_-\$* ""-""_ ;_-@_ "))
            Else
                subResult.AddResult(False)
            End If
        Catch ex As System.Exception
            subResult.AddResult(False)
            logger.Warn("QE03")
        End Try
        logger.Info("QE02")
        Return subResult.IsRight
    End Function
End Class

''' <summary>
'''  カテゴリを「雑誌;売上」または「売上;雑誌」に変更
''' </summary>
Public Class Q5_18
    Inherits Q5Base
    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim subResult As New clsResult
        Try
            logger.Info("QE01")
            Dim book As Excel.Workbook = _Excel.App.ActiveWorkbook
            ' When the Category property is Nothing, no result is added. The property is fetched
            ' again for each comparison.
            If clsExcelQuest.GetDocumentPropertyValue(book.BuiltinDocumentProperties, "Category") IsNot Nothing Then
                ' Equals is used rather than =, so Option Compare Text does not apply and the text
                ' must match exactly. The two terms may appear in either order.
                subResult.AddResult(clsExcelQuest.GetDocumentPropertyValue(book.BuiltinDocumentProperties, "Category").Equals("雑誌;売上") _
                                    OrElse clsExcelQuest.GetDocumentPropertyValue(book.BuiltinDocumentProperties, "Category").Equals("売上;雑誌"))
            End If
        Catch ex As System.Exception
            subResult.AddResult(False)
            logger.Warn("QE03")
        End Try
        logger.Info("QE02")
        Return subResult.IsRight
    End Function
End Class

''' <summary>
''' グラフ（集合縦棒）を作成する
''' </summary>
Public Class Q5_19
    Inherits Q3Base
    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Public Overrides Sub BeforeProject(isTask As Boolean)
        Dim book As Excel.Workbook = _Excel.App.ActiveWorkbook
        Dim sheetNum As Integer
        Dim sheet As Excel._Worksheet

        ' EnableConnections runs on every call, whether isTask is True or False, before anything
        ' else.
        book.EnableConnections()

        If isTask = False Then
            Dim initDir As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Desktop), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
            Dim backupDir As String = Path.Combine(clsMosBase.GetHistoryFolderPath, "backup")
            Dim setFile As String = "mogi5-project4.txt"
            Dim exportFile As String = ""
            ' While the exam is running, the file goes to a backup folder under the history path,
            ' which is created if missing. After the exam ends, it goes to the study folder on the
            ' desktop.
            If fomExam.ExamEnd = False Then
                If Directory.Exists(backupDir) = False Then
                    Directory.CreateDirectory(backupDir)
                End If

                exportFile = Path.Combine(backupDir, setFile)
            Else
                exportFile = Path.Combine(initDir, setFile)
            End If


            sheetNum = findSheetNumber("予約状況")
            If sheetNum > 0 Then
                sheet = book.Sheets(sheetNum)
                Dim Cwid As Double = sheet.Range("C:C").ColumnWidth
                Dim Bwid As Double = sheet.Range("B:B").ColumnWidth
                Dim Lwid As Double = sheet.Range("L:L").ColumnWidth

                If File.Exists(exportFile) = False Then
                    Dim sw As StreamWriter
                    ' The text is written in Shift_JIS with no trailing newline.
                    sw = New StreamWriter(exportFile, False, System.Text.Encoding.GetEncoding("shift_jis"))
                    'ファイルに書き込む
                    sw.Write(Cwid)
                    sw.Write("," & Bwid)
                    sw.Write("," & Lwid)

                    '閉じる
                    sw.Close()
                End If
            End If
        End If
    End Sub

    Public Overrides Sub AfterProject(isTask As Boolean)

        If isTask = False Then
            Dim backupDir As String = Path.Combine(clsMosBase.GetHistoryFolderPath, "backup")
            Dim resultSourceDir As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, "Result")
            Dim setFile As String = "mogi5-project4.txt"
            Dim exportFile As String = ""


            exportFile = Path.Combine(resultSourceDir, setFile)
            ' Only after the exam has ended is the copy in the desktop Result folder deleted.
            If fomExam.ExamEnd = True Then
                If File.Exists(exportFile) = True Then
                    File.Delete(exportFile)
                End If
            End If
        End If
    End Sub

    Protected Overrides Function Mark() As Boolean

        'グラフ（集合縦棒）が作成されている
        Dim subResult As New clsResult
        Try
            logger.Info("QE01")
            Dim sheetNum As Integer = findSheetNumber("利用料")
            If sheetNum > 0 Then
                Dim sheet As Excel._Worksheet = CType(_Excel.App.ActiveWorkbook.Sheets(sheetNum), Excel._Worksheet)

                ' Chart shapes are counted first so that exactly one chart can be required; two
                ' charts fail even if one of them is correct.
                Dim cnt As Integer = 0
                If sheet.Shapes.Count > 0 Then
                    For i As Integer = 1 To sheet.Shapes.Count
                        If sheet.Shapes.Item(i).Type = Microsoft.Office.Core.MsoShapeType.msoChart Then
                            cnt += 1
                        End If
                    Next
                End If

                If sheet.Shapes.Count > 0 And cnt = 1 Then
                    ' The chart must also be the first shape. If another shape comes before it,
                    ' the question fails even though the count was one.
                    If sheet.Shapes.Item(1).Type = Microsoft.Office.Core.MsoShapeType.msoChart Then

                        ' Visibility, the clustered column type and plotting by columns each add a
                        ' result. With xlColumns, each column of the source range becomes a
                        ' series.
                        subResult.AddResult(sheet.Shapes.Item(1).Visible = Microsoft.Office.Core.MsoTriState.msoTrue) '値を出力　表示されているかのチェック
                        Dim chartObj As Excel.Chart = CType(sheet.Shapes.Item(1).OLEFormat.Object, Excel.ChartObject).Chart
                        Dim ax As Excel.Axis = chartObj.Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary)
                        subResult.AddResult(chartObj.ChartType = Excel.XlChartType.xlColumnClustered)
                        subResult.AddResult(chartObj.PlotBy = Excel.XlRowCol.xlColumns) '値を出力　縦横の選択

                    Else
                        subResult.AddResult(False)
                    End If

                Else
                    subResult.AddResult(False)
                End If
            Else
                subResult.AddResult(False)
            End If

        Catch ex As System.Exception
            logger.Warn("QE03")
            subResult.AddResult(False)
        End Try
        logger.Info("QE02")
        Return subResult.IsRight
    End Function


End Class
