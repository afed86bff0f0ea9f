' Grades Excel practice tasks: each class overrides Mark, finds a worksheet by name through
' findSheetNumber, reads its table, page setup, chart or cell formatting through Excel interop,
' and adds each check to a clsResult whose IsRight becomes the returned verdict. A sheet that is
' not found, or any exception during the inspection, records False, and QE01 and QE02 log entries
' bracket each run. Q3_33 and Q3_34 also override lifecycle hooks: one closes Excel before the
' base open step, the other places a text file on the desktop before a task and removes it
' afterwards. Under Option Compare Text, string equality in this file ignores case.
Option Compare Text

Imports log4net
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop

Public Class Q3_31
    Inherits Q3Base
    ''' <summary>
    ''' The logger is named after the declaring class, so each grader's log entries carry its own
    ''' type.
    ''' </summary>
    Dim logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult

        Dim xml As String = ""
        Try
            logger.Info("QE01")

            ' findSheetNumber returns a sheet index, and only a positive value counts as found;
            ' zero or less leads to a single False result.
            Dim sheetNum = findSheetNumber("0701")  'シートインデックス取得
            If sheetNum > 0 Then
                Dim sheet As Excel._Worksheet = _Excel.App.ActiveWorkbook.Sheets(sheetNum)
                'テーブルスタイル
                If sheet.ListObjects.Count = 1 Then
                    ' Exactly one table must exist. The checks read only the first sort field of
                    ' the table's Sort object, so a table with no sort field makes SortFields(1)
                    ' fail, and the Catch records False.
                    Dim List = sheet.ListObjects(1)
                    result.AddResult(List.Sort.Header = Excel.XlYesNoGuess.xlYes) 'リストに見出しがある
                    result.AddResult(List.Sort.SortFields(1).Order = Excel.XlSortOrder.xlAscending) '昇順並び替え
                    result.AddResult(List.Sort.SortFields(1).SortOn = Excel.XlSortOn.xlSortOnValues) '値で並び替え 
                    ' Key.Column is the worksheet column number of the key range, so 5 means
                    ' column E wherever the table starts.
                    result.AddResult(List.Sort.SortFields(1).Key.Column = 5) 'キー列（5列目）

                    ' Data rows are taken to begin at row 4 under a header in row 3, so with 74
                    ' list rows the loop visits rows 4 through 77 and compares each row with the
                    ' one below it.
                    For count = 4 To List.ListRows.Count + 3 '値の並び順
                        Dim cellE As Excel.Range = sheet.Range("E" & count)
                        Dim cellF As Excel.Range = sheet.Range("F" & count)

                        ' Within a run of equal E values, the F amounts must not decrease. A pair
                        ' that crosses from F to M, or that reaches the row after the table, adds
                        ' no result. Example: E4=F with 1200 and E5=F with 900 records False. Text
                        ' comparison also lets a lowercase f or m match.
                        If cellE.Text = "F" AndAlso sheet.Range("E" & count + 1).Text = "F" Then
                            ' Val reads the leading number of each value, so text with no leading
                            ' digits counts as 0.
                            result.AddResult(Val(cellF.Value) <= Val(sheet.Range("F" & count + 1).Value))
                        ElseIf cellE.Text = "M" AndAlso sheet.Range("E" & count + 1).Text = "M" Then
                            result.AddResult(Val(cellF.Value) <= Val(sheet.Range("F" & count + 1).Value))
                        End If
                    Next count
                Else
                    result.AddResult(False)
                End If
            Else
                result.AddResult(False)
            End If

        Catch ex As Exception
            ' Any interop error ends the whole task as failed instead of passing the exception on
            ' to the caller.
            result.AddResult(False)
            logger.Warn("QE03")
        Finally
            DeleteExcelXML(xml) 'ZIP形式で作成した場合展開したフォルダを削除する
        End Try
        logger.Info("QE02")
        ' IsRight condenses the recorded checks into the single pass or fail answer that Mark
        ' returns.
        Return result.IsRight
    End Function
End Class

Public Class Q3_32
    Inherits Q3Base
    Dim logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        Try
            logger.Info("QE01")

            Dim sheetNum = findSheetNumber("0701")  'シートインデックス取得
            If sheetNum > 0 Then
                ' The sheet is cast to _Worksheet to reach PageSetup. Both footer sections are
                ' compared as stored codes, where &P is Excel's page-number field and &A its
                ' sheet-name field.
                Dim ps As Excel.PageSetup = CType(_Excel.App.ActiveWorkbook.Sheets(sheetNum), Excel._Worksheet).PageSetup    'ページ設定
                result.AddResult(ps.CenterFooter = "&P ページ") 'フッター中央
                result.AddResult(ps.RightFooter = "&A")         'フッター右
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

Public Class Q3_33
    Inherits Q3Base
    Dim logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>
    ''' Closes the running Excel before the base preparation, and always calls the base with False,
    ''' whatever isRestore was.
    ''' </summary>
    Public Overrides Sub BeforeOpen(Optional isRestore As Boolean = False) '#61527対応
        'Excelを閉じる
        _Excel.CloseOffice(False)
        '元処理
        MyBase.BeforeOpen(False)
    End Sub


    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        Try
            logger.Info("QE01")

            Dim sheetNum = findSheetNumber("時間帯別") 'シートインデックス取得
            If sheetNum > 0 Then
                Dim sheet As Excel._Worksheet = _Excel.App.ActiveWorkbook.Sheets(sheetNum)

                ' Only chart shapes are counted, because the sheet may also hold pictures or other
                ' shapes.
                Dim chartCount As Integer = 0
                If sheet.Shapes.Count > 0 Then
                    '図の数チェック #60601
                    For cnt As Integer = 1 To sheet.Shapes.Count
                        If sheet.Shapes.Item(cnt).Type = MsoShapeType.msoChart Then chartCount += 1
                    Next
                End If

                ' Exactly two charts are required, and any other count records one False. Only the
                ' first shape is then inspected; if it is not a chart, nothing is added in this
                ' branch.
                If sheet.Shapes.Count > 0 And chartCount = 2 Then
                    If sheet.Shapes.Item(1).Type = MsoShapeType.msoChart Then
                        result.AddResult(sheet.Shapes.Item(1).Visible = True)   '可視チェック #58484

                        ' A chart shape's OLEFormat.Object is its ChartObject container, whose
                        ' Chart gives access to the axes, the legend and the series.
                        Dim oleObj As Excel.ChartObject = sheet.Shapes.Item(1).OLEFormat.Object
                        Dim chart As Excel.Chart = oleObj.Chart

                        ' Axes raises an error for an axis the chart does not have, so a missing
                        ' primary value axis sends the run to the Catch and to False before any
                        ' check below is recorded.
                        Dim axis As Excel.Axis = chart.Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary)
                        Dim sc As Excel.SeriesCollection = chart.SeriesCollection()

                        result.AddResult(chart.HasTitle)                                                '1
                        result.AddResult(chart.HasLegend)                                               '2
                        result.AddResult(chart.Legend.Position = Excel.XlLegendPosition.xlLegendPositionRight)  '3 
                        result.AddResult(Not IsNothing(chart.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary))) '4 
                        result.AddResult(Not IsNothing(chart.Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary))) '5 
                        result.AddResult(axis.HasMajorGridlines)                                        '6

                        ' Every series must show data labels placed to the right. A series without
                        ' labels adds a False, so a chart with two series needs both labeled.
                        For Each series As Excel.Series In sc 'データラベル  
                            Dim datalabel As Excel.DataLabels = series.DataLabels
                            If series.HasDataLabels Then
                                result.AddResult(datalabel.Position = Excel.XlDataLabelPosition.xlLabelPositionRight)
                            Else
                                result.AddResult(False)
                            End If
                        Next series
                    End If

                Else
                    result.AddResult(False)
                End If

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

Public Class Q3_34
    Inherits Q3Base

    Dim logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>
    ''' Runs only for task runs. After the base step, uriage.txt is copied from resources folder 3
    ''' into the study folder on the desktop, a path built from the desktop directory and the two
    ''' clsMos folder names.
    ''' </summary>
    Public Overrides Sub BeforeProject(isTask As Boolean)

        If isTask = True Then
            MyBase.BeforeProject(isTask)

            Dim _uriageDesktopPath As String = IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)    'デスクトップフォルダパス
            Dim _uriageResourcesPath As String = clsMosBase.GetResourcesFolderPath(3)   '資材フォルダ #61525対応

            Dim _uriageFilePath As String = IO.Path.Combine(_uriageDesktopPath, "uriage.txt") '購入データtxtファイルのフルパス 
            clsCommon.CopyFile(IO.Path.Combine(_uriageResourcesPath, "uriage.txt"), _uriageFilePath)   '購入データtxtファイルコピー #61525対応
        End If
    End Sub

    ''' <summary>
    ''' Mirrors BeforeProject for task runs: it rebuilds the same desktop path and, if the copy
    ''' still exists, ends Office before deleting it.
    ''' </summary>
    Public Overrides Sub AfterProject(isTask As Boolean)

        If isTask = True Then
            MyBase.AfterProject(isTask)

            Dim _uriageFilePath As String = IO.Path.Combine(IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName), "uriage.txt") '購入データtxtファイルのフルパス
            If IO.File.Exists(_uriageFilePath) Then
                _App.CloseOffice(False)  'オフィスプロセス終了
                clsCommon.DeleteFile(_uriageFilePath, 0)   '購入データtxtファイル削除
            End If
        End If
    End Sub

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        Try
            logger.Info("QE01")
            Dim sheetNum = findSheetNumber("0702") 'シートインデックス取得
            If sheetNum > 0 Then
                Dim sheet As Excel._Worksheet = _Excel.App.ActiveWorkbook.Sheets(sheetNum)
                ' A single table must exist before the header and numbering checks run. An empty
                ' B2 passes, because a blank cell's Nothing value equals the empty string in VB.
                If sheet.ListObjects.Count = 1 Then
                    ' 2.問題なし
                    result.AddResult(sheet.Range("B2").Value = "")
                    ' 3.問題なし
                    result.AddResult(sheet.Range("B3").Value = "No.")
                    ' 4.問題なし
                    result.AddResult(sheet.Range("C3").Value = "購入時間")
                    ' 5.問題なし
                    result.AddResult(sheet.Range("D3").Value = "年代")
                    ' 6.問題なし
                    result.AddResult(sheet.Range("E3").Value = "性別")
                    ' 7.問題なし
                    result.AddResult(sheet.Range("F3").Value = "購入金額")

                    ' Column B must number rows 4 to 77 as 1 through 74. The displayed Text is
                    ' compared with count - 3 as a number, so row 4 needs 1 and row 77 needs 74.
                    For count = 4 To 77 Step +1
                        ' 8.問題なし
                        result.AddResult(sheet.Range("B" & count).Text = count - 3)
                    Next count
                Else
                    result.AddResult(False)
                End If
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

Public Class Q3_35
    Inherits Q3Base
    Dim logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean

        Dim result As New clsResult
        Try
            logger.Info("QE01")
            Dim sheetNum = findSheetNumber("時間帯別") 'シートインデックス取得
            If sheetNum > 0 Then
                Dim sheet As Excel._Worksheet = _Excel.App.ActiveWorkbook.Sheets(sheetNum)

                ' Each property is read across the whole header range C3:O3, so those cells must
                ' agree on no fill, the font name, the bold style name, size 11 and color 0, which
                ' is black.
                result.AddResult(sheet.Range("C3:O3").Interior.ColorIndex = Excel.XlColorIndex.xlColorIndexNone) '項目の色
                result.AddResult(sheet.Range("C3:O3").Font.Name = "游ゴシック") 'フォント名
                result.AddResult(sheet.Range("C3:O3").Font.FontStyle = "太字") 'スタイル
                result.AddResult(sheet.Range("C3:O3").Font.Size = 11) 'サイズ 
                result.AddResult(sheet.Range("C3:O3").Font.Color = 0) '色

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
