' Grades four Excel exam questions, one class each, by overriding Q5Base.Mark to inspect the
' active workbook or an exported PDF. Each check pushes booleans into a clsResult, and Mark
' returns its IsRight. A sheet that findSheetNumber cannot locate, or any exception, adds a False
' result. Q5_35 also manages the exported PDF across a project: BeforeProject restores it from
' backup, AfterProject moves it to backup, and AfterClose deletes both copies. Option Compare Text
' makes every string =, <= and StartsWith-free comparison here case-insensitive, text-based
' ordering.
Option Compare Text

Imports System.Runtime.InteropServices
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop

Imports Microsoft.Office.Interop.Excel
Imports Microsoft.Vbe.Interop
Imports log4net

''' <summary>
''' Checks how the single table on the sales sheet has been sorted, both through its saved sort
''' settings and through the resulting row order.
''' </summary>
Public Class Q5_32
    Inherits Q5Base


    Private logger As log4net.ILog =
    log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType)

    ''' <summary>
    ''' Exits with no table check at all when the sheet holds zero or several tables; only the
    ''' header and sort-field branches add results then.
    ''' </summary>
    Protected Overrides Function Mark() As Boolean
        Dim result = New clsResult()

        Try
            logger.Info("QE01")
            ' A number of zero or less means the sheet was not found.
            Dim sheetNum = Me.findSheetNumber("売上")
            If sheetNum > 0 Then

                Dim wsObj As _Worksheet = CType(_Excel.App.ActiveWorkbook.Sheets(sheetNum), _Worksheet)

                'テーブルは1個
                If wsObj.ListObjects.Count = 1 Then
                    Dim listObj As ListObject = wsObj.ListObjects(1)

                    ' The table's sort must treat its first row as a header.
                    result.AddResult(listObj.Sort.Header = XlYesNoGuess.xlYes)
                    '並べ替えは1レベル
                    If listObj.Sort.SortFields.Count = 1 Then
                        ' One sort level is accepted only when it is ascending on values in
                        ' worksheet column 4 (D); Key.Column is the absolute worksheet column, not
                        ' the table column.
                        result.AddResult(listObj.Sort.SortFields(1).Order = XlSortOrder.xlAscending) '昇順
                        result.AddResult(listObj.Sort.SortFields(1).SortOn = Microsoft.Office.Interop.Excel.XlSortOn.xlSortOnValues) '値
                        result.AddResult(listObj.Sort.SortFields(1).Key.Column = 4) '列

                    ElseIf listObj.Sort.SortFields.Count = 3 Then
                        ' Three levels must be D ascending, then F ascending, then J descending,
                        ' all on values; any other level count fails below.
                        result.AddResult(listObj.Sort.SortFields(1).Order = XlSortOrder.xlAscending) '昇順
                        result.AddResult(listObj.Sort.SortFields(1).SortOn = Microsoft.Office.Interop.Excel.XlSortOn.xlSortOnValues) '値
                        result.AddResult(listObj.Sort.SortFields(1).Key.Column = 4) '列

                        result.AddResult(listObj.Sort.SortFields(2).Order = XlSortOrder.xlAscending) '昇順
                        result.AddResult(listObj.Sort.SortFields(2).SortOn = Microsoft.Office.Interop.Excel.XlSortOn.xlSortOnValues) '値
                        result.AddResult(listObj.Sort.SortFields(2).Key.Column = 6) '列

                        result.AddResult(listObj.Sort.SortFields(3).Order = XlSortOrder.xlDescending) '降順
                        result.AddResult(listObj.Sort.SortFields(3).SortOn = Microsoft.Office.Interop.Excel.XlSortOn.xlSortOnValues) '値
                        result.AddResult(listObj.Sort.SortFields(3).Key.Column = 10) '列
                    Else
                        result.AddResult(False)
                    End If


                    ' Data rows are assumed to start at worksheet row 4. With 10 list rows, i runs
                    ' 4 to 13, and row 13 is compared with row 14 just below the table, where a
                    ' blank D cell matches no code and adds nothing.
                    For i As Integer = 4 To listObj.ListRows.Count + 3
                        Dim range As Range = wsObj.Range("D" & i)
                        Dim range2 As Range = wsObj.Range("F" & i)
                        Dim range3 As Range = wsObj.Range("J" & i)
                        ' Only adjacent rows sharing one of the codes A1001 to A1028 in column D
                        ' are compared. Pairs with other codes add no result.
                        For no As Integer = 1001 To 1028
                            If CStr(range.Text) = "A" & no AndAlso CStr(wsObj.Range("D" & i + 1).Text) = "A" & no Then
                                ' F values are compared as displayed text under Option Compare
                                ' Text, so the order checked is textual, not numeric or by date.
                                result.AddResult(CStr(range2.Text) <= CStr(wsObj.Range("F" & i + 1).Text))
                                If CStr(range2.Text) = CStr(wsObj.Range("F" & i + 1).Text) Then
                                    ' Only when F ties must J be non-increasing. CInt throws on
                                    ' non-numeric text, which lands in the Catch and fails the
                                    ' question.
                                    result.AddResult(CInt(range3.Text) >= CInt(wsObj.Range("J" & i + 1).Text))
                                End If
                            End If
                        Next
                    Next

                End If
            Else
                result.AddResult(False)
            End If


        Catch ex As Exception
            ' Any COM or conversion error counts as a wrong answer rather than propagating.
            logger.Warn("QE03")
            result.AddResult(False)
        End Try
        logger.Info("QE02")
        Return result.IsRight
    End Function


End Class


''' <summary>
''' Checks the formula entered in G27 of the invoice sheet.
''' </summary>
Public Class Q5_33
    Inherits Q5Base


    Private logger As log4net.ILog =
    log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim result = New clsResult()

        Try
            logger.Info("QE01")
            Dim sheetNum = Me.findSheetNumber("請求書")
            If sheetNum > 0 Then

                Dim wsObj As _Worksheet = CType(_Excel.App.ActiveWorkbook.Sheets(sheetNum), _Worksheet)

                'G27セル
                Dim rangeG27 As Range = wsObj.Range("G27")
                ' Both operand orders of the product are accepted; the match itself is decided by
                ' CompFormula against the expected text.
                result.AddResult(CompFormula(CStr(rangeG27.Formula), "＝税率対象合計＊税率") OrElse CompFormula(CStr(rangeG27.Formula), "＝税率*税率対象合計"))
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


''' <summary>
''' Checks that F9 on the invoice sheet shows the expected address text while carrying no hyperlink.
''' </summary>
Public Class Q5_34
    Inherits Q5Base


    Private logger As log4net.ILog =
    log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim result = New clsResult()

        Try
            logger.Info("QE01")
            Dim sheetNum = Me.findSheetNumber("請求書")
            If sheetNum > 0 Then

                Dim wsObj As _Worksheet = CType(_Excel.App.ActiveWorkbook.Sheets(sheetNum), _Worksheet)

                'F9セル
                Dim rangeF9 As Range = wsObj.Range("F9")
                ' Compares the displayed text, not the underlying value.
                result.AddResult(CStr(rangeF9.Text) = "info-england@xx.xx")
                ' Any hyperlink on the cell fails the question even when its text matches.
                If rangeF9.Hyperlinks.Count = 0 Then
                    result.AddResult(True)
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

''' <summary>
''' Grades a PDF export of the invoice and keeps that PDF out of the study folder between projects
''' by shuttling it to a backup folder.
''' </summary>
Public Class Q5_35
    Inherits Q5Base


    Private logger As log4net.ILog =
    log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType)

    ''' <summary>
    ''' For a task run, copies a previously backed-up PDF into the study folder. File.Copy without
    ''' overwrite throws if the target already exists.
    ''' </summary>
    Public Overrides Sub BeforeProject(isTask As Boolean)
        If isTask Then
            Dim StudyCurrentFolderPath As String = IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
            Dim backupFolder As String = IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")
            Dim targetPath As String = IO.Path.Combine(StudyCurrentFolderPath, "請求書.pdf")
            Dim backupPath As String = IO.Path.Combine(backupFolder, "請求書.pdf")

            If System.IO.File.Exists(backupPath) Then
                IO.File.Copy(backupPath, targetPath)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Terminates Acrobat and Reader processes through WMI before touching the file. For questions
    ''' 30 to 35, and only while the exam is still running, the PDF is moved to backup.
    ''' </summary>
    Public Overrides Sub AfterProject(isTask As Boolean)
        If isTask Then
            For Each objProcess In GetObject("winmgmts:root\cimv2").ExecQuery(
                "select * from Win32_Process where Name='AcroRD32.exe' Or Name='Acrobat.exe'")
                objProcess.Terminate()
            Next

            Dim StudyCurrentFolderPath As String = IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
            Dim backupFolder As String = IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")
            If (_ExamQuest.QuestNo >= 30 And _ExamQuest.QuestNo <= 35) Then
                'PDFファイルがあればバックアップする
                Dim targetPath As String = IO.Path.Combine(StudyCurrentFolderPath, "請求書.pdf")
                Dim backupPath As String = IO.Path.Combine(backupFolder, "請求書.pdf")
                If Not fomExam.ExamEnd AndAlso IO.File.Exists(targetPath) Then
                    ' File.Copy does not overwrite, so an older backup must be removed first.
                    If IO.File.Exists(backupPath) Then IO.File.Delete(backupPath)
                    System.IO.File.Copy(targetPath, backupPath)
                    ' Removing the original leaves the study folder without the PDF until
                    ' BeforeProject restores it.
                    System.IO.File.Delete(targetPath)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Office is closed and base cleanup runs before the PDF and its backup are deleted.
    ''' </summary>
    Public Overrides Sub AfterClose()
        Dim StudyCurrentFolderPath As String = IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
        Dim backupFolder As String = IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")

        _App.CloseOffice(False)
        MyBase.AfterClose()

        Dim targetPath As String = IO.Path.Combine(StudyCurrentFolderPath, "請求書.pdf")
        Dim backupPath As String = IO.Path.Combine(backupFolder, "請求書.pdf")
        If IO.File.Exists(targetPath) Then
            clsCommon.DeleteFile(targetPath, 0)
        End If
        If IO.File.Exists(backupPath) Then
            clsCommon.DeleteFile(backupPath, 0)
        End If

    End Sub

    ''' <summary>
    ''' Grades the exported PDF found in the study folder, whichever project produced it.
    ''' </summary>
    Protected Overrides Function Mark() As Boolean
        Dim result = New clsResult()
        Try
            logger.Info("QE01")
            '全てを終了する
            For Each objProcess In GetObject("winmgmts:root\cimv2").ExecQuery(
               "select * from Win32_Process where Name='AcroRD32.exe' Or Name='Acrobat.exe'")
                ' Closing any PDF viewer first means no viewer holds the file while it is read
                ' below.
                objProcess.Terminate()
            Next

            'PDFファイルがあればチェックする
            Dim pdfInfo As IO.FileInfo = My.Computer.FileSystem.GetFileInfo(IO.Path.Combine(StudyCurrentFolderPath, "請求書.pdf"))
            If pdfInfo.Exists Then
                logger.Info("PDFサイズ" & CStr(pdfInfo.Length))
                Dim pdfData As New clsPdfData()
                pdfData.GetPdfData(IO.Path.Combine(StudyCurrentFolderPath, "請求書.pdf"))
                result.AddResult(pdfData.IsExists)
                ' The export must produce exactly one page.
                result.AddResult(pdfData.Page = 1)
                ' The first page's binary string must begin with this fixed sequence; anything
                ' after the prefix is ignored.
                result.AddResult(pdfData.BinaryString(0).StartsWith("07015601001030601250901250301960301610201500302330201500302220005000046000560005400036000580003602012307015601101660002100019000210002201202310002507070000220001901202140301620302410"))

                ' The full string is logged so a mismatch against the prefix can be inspected.
                logger.Info("PDFバイナリ" & pdfData.BinaryString(0))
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
