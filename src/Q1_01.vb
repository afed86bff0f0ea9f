' Grades Excel formatting tasks against the active workbook and prepares Excel and the registry
' around each task. Q1Base handles setup. BeforeProject creates a backup folder and turns on
' number-as-text error checking. BeforeOpen and AfterClose bracket the session by escaping and
' later restoring the typed-URL store. Each Q1_0x subclass overrides Mark: it finds a sheet by
' name, adds one boolean per checked property to a clsResult, and returns its IsRight. A missing
' sheet or any exception adds a single False result instead.
Option Compare Text

Imports log4net
Imports Microsoft.Office.Interop

Public Class Q1Base
    Inherits clsExcelQuest
    Dim _fomStartMenu As fomStartMenu = fomStartMenu
    Private _TmpInternetExplorerTypedUrls As New clsOfficeQuest.InternetExplorerTypedURLs

    Public Overrides Sub BeforeProject(ByVal isTask As Boolean)
        ' GetHistoryFolderPath already creates the history folder, so the CreateDirectory below
        ' only adds the settingBackup and backup-time levels.
        Dim folder As String = IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "settingBackup", GetBackupTime())
        If IO.Directory.Exists(folder) = False Then
            IO.Directory.CreateDirectory(folder)
        End If
        ' The setting goes into the running Excel instance and is also written as a DWord under
        ' clsMos.OfficeErrorCheckingKey.
        _Excel.App.ErrorCheckingOptions.NumberAsText = True
        clsCommon.SetRegValue(clsMos.OfficeErrorCheckingKey, "NumberAsText", True, Microsoft.Win32.RegistryValueKind.DWord)
    End Sub

    Public Overrides Sub BeforeOpen(Optional isRestore As Boolean = False)
        ' A failure in the base BeforeOpen is swallowed so that the Escape(True) call below still
        ' runs.
        Try
            MyBase.BeforeOpen(isRestore)
        Catch ex As Exception
        End Try
        _TmpInternetExplorerTypedUrls.Escape(True)
    End Sub
    Public Overrides Sub AfterClose()
        MyBase.AfterClose()
        ' Restore runs after the base AfterClose, pairing with the Escape(True) made in
        ' BeforeOpen.
        _TmpInternetExplorerTypedUrls.Restore()
    End Sub

End Class
Public Class Q1_01
    Inherits Q1Base

    Private logger As log4net.ILog = LogManager.GetLogger("LQ101")

    ''' <summary>
    ''' Checks rows 3 to 19 of columns F:H, with row 3 as a header and rows 4 to 19 as body rows.
    ''' Row 3 adds 16 results: 2 font, 2 color and style, 8 border, 2 fill and 2 alignment. Each
    ''' body row adds 20, because alignment is checked per cell (6). The whole pass adds 16 + 16 ×
    ''' 20 = 336 results.
    ''' </summary>
    Protected Overrides Function Mark() As Boolean
        Dim result As clsResult = New clsResult()
        Try
            logger.Info("QE01")
            Dim idx As Integer = findSheetNumber("課題別得点")
            If idx > 0 Then
                Dim WS As Excel.Worksheet = _Excel.App.ActiveWorkbook.Sheets(idx)
                ' A sheet holding any ListObject gets one False result instead of the cell checks,
                ' so the range must not be converted to a table.
                If WS.ListObjects.Count = 0 Then
                    For i As Integer = 3 To 19
                        ' The three cells are read as one range, so font, border and fill are
                        ' judged on the range as a whole rather than cell by cell.
                        Dim range As Excel.Range = WS("F" & i & ":H" & i)
                        Dim font As Excel.Font = range.Font
                        result.AddResult(font.Size = 11)
                        result.AddResult(font.Name.ToString = "游ゴシック")
                        ' The header row and the body rows expect different font colors and
                        ' font-style literals.
                        If i = 3 Then
                            result.AddResult(font.Color = &HFFFFFF)
                            result.AddResult(font.FontStyle.ToString = "太字")
                        Else
                            result.AddResult(font.Color = &H0)
                            result.AddResult(font.FontStyle.ToString = "標準")
                        End If
                        Dim border As Excel.Borders = range.Borders

                        ' Only the four outer edges of F:H are examined, each for color and for a
                        ' continuous line, so the internal vertical borders between F, G and H are
                        ' never read.
                        For Each b As Excel.XlBordersIndex In {Excel.XlBordersIndex.xlEdgeTop, Excel.XlBordersIndex.xlEdgeLeft, Excel.XlBordersIndex.xlEdgeBottom, Excel.XlBordersIndex.xlEdgeRight}
                            If i = 3 Then
                                If b = Excel.XlBordersIndex.xlEdgeBottom Then
                                    result.AddResult(border(b).Color = &H8EA9DB)
                                Else
                                    result.AddResult(border(b).Color = &H8EA9DB)
                                End If
                            ElseIf i = 19 Then
                                If b = Excel.XlBordersIndex.xlEdgeTop Then
                                    result.AddResult(border(b).Color = &H8EA9DB)
                                Else
                                    result.AddResult(border(b).Color = &H8EA9DB)
                                End If
                            Else
                                If b = Excel.XlBordersIndex.xlEdgeTop OrElse b = Excel.XlBordersIndex.xlEdgeBottom Then
                                    result.AddResult(border(b).Color = &H8EA9DB)
                                Else
                                    result.AddResult(border(b).Color = &H8EA9DB)
                                End If
                            End If
                            result.AddResult(border(b).LineStyle = Excel.XlLineStyle.xlContinuous)
                        Next
                        Dim interior As Excel.Interior = range.Interior
                        If i = 3 Then
                            result.AddResult(interior.Color = &H235BF7)
                            result.AddResult(interior.Pattern = Excel.XlPattern.xlSolid)
                        Else
                            result.AddResult(interior.Color = &HDBE5F1)
                            result.AddResult(interior.Pattern = Excel.XlPattern.xlSolid)
                        End If

                        If i = 3 Then
                            result.AddResult(range.HorizontalAlignment = Excel.Constants.xlCenter)
                            result.AddResult(range.VerticalAlignment = Excel.Constants.xlCenter)
                        Else
                            ' Body cells are aligned per column: F and G left, H centered, and all
                            ' three vertically centered.
                            result.AddResult(WS("F" & i).HorizontalAlignment = Excel.Constants.xlLeft)
                            result.AddResult(WS("F" & i).VerticalAlignment = Excel.Constants.xlCenter)
                            result.AddResult(WS("G" & i).HorizontalAlignment = Excel.Constants.xlLeft)
                            result.AddResult(WS("G" & i).VerticalAlignment = Excel.Constants.xlCenter)
                            result.AddResult(WS("H" & i).HorizontalAlignment = Excel.Constants.xlCenter)
                            result.AddResult(WS("H" & i).VerticalAlignment = Excel.Constants.xlCenter)
                        End If

                    Next
                Else
                    result.AddResult(False)
                End If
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

Public Class Q1_02
    Inherits Q1Base

    Private logger As log4net.ILog = LogManager.GetLogger("LQ102")

    ''' <summary>
    ''' Compares the C4 formula text as a whole; under Option Compare Text the comparison ignores
    ''' letter case.
    ''' </summary>
    Protected Overrides Function Mark() As Boolean
        Dim result As clsResult = New clsResult()
        Try
            logger.Info("QE01")
            Dim idx As Integer = findSheetNumber("進捗管理")
            If idx > 0 Then
                Dim WS As Excel.Worksheet = _Excel.App.ActiveWorkbook.Sheets(idx)
                result.AddResult(WS("C4").Formula = "=COUNTA(課題別得点!D4:D19)")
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

Public Class Q1_03
    Inherits Q1Base

    Private logger As log4net.ILog = LogManager.GetLogger(Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>
    ''' Every chart shape on the sheet must pass all four checks; shapes of other types are skipped
    ''' without adding a result.
    ''' </summary>
    Protected Overrides Function Mark() As Boolean
        Dim result As clsResult = New clsResult()
        Try
            logger.Info("QE01")
            Dim idx As Integer = findSheetNumber("進捗管理")
            If idx > 0 Then
                Dim WS As Excel.Worksheet = _Excel.App.ActiveWorkbook.Sheets(idx)
                If WS.Shapes.Count > 0 Then
                    For i As Integer = 1 To WS.Shapes.Count
                        If WS.Shapes.Item(i).Type = Microsoft.Office.Core.MsoShapeType.msoChart Then
                            ' OLEFormat.Object of a chart shape is its ChartObject, whose Chart
                            ' carries the title, type and style.
                            Dim chart As Excel.Chart = CType(WS.Shapes.Item(i).OLEFormat.Object, Microsoft.Office.Interop.Excel.ChartObject).Chart
                            ' Two literals are accepted; they differ only in the width of the
                            ' katakana characters.
                            result.AddResult(WS.Shapes.Item(i).AlternativeText = "課題提出状況のグラフ" OrElse WS.Shapes.Item(i).AlternativeText = "課題提出状況のｸﾞﾗﾌ")
                            result.AddResult(chart.ChartTitle.Text = "課題提出状況")
                            result.AddResult(chart.ChartType = Excel.XlChartType.xlBarClustered)
                            result.AddResult(CDbl(chart.ChartStyle) = 219)
                        End If
                    Next
                Else
                    result.AddResult(False)
                End If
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
