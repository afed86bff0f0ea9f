' Prepares, marks and cleans up a question that imports 会員名簿.txt into the 会員名簿 sheet. Unlike
' Q2_20, BeforeProject copies the text file from the resources folder to the desktop study folder,
' and AfterProject closes Office and deletes it, only when isTask is True. Mark requires a table
' on the sheet and checks the six header texts in A1 to F1. It then checks the displayed member
' numbers in A2 to A21.
Option Compare Text
Imports MOS365.clsExcelQuest
Imports MOS365.clsCommon
Public Class Q2_24
    Inherits Q2Base
    Dim logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    Public Overrides Sub BeforeProject(ByVal isTask As Boolean)
        If isTask = True Then
            '学習ファイルがデスクトップ\MOS問題集\Excell365学習ファイルに存在しなければコピー
            '学習ファイルのフルパスを編集
            Dim StudyDistPath As String = System.IO.Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
            Dim ResourcesPath As String = clsMosBase.GetResourcesFolderPath(2) 'Excel2016リソース格納フォルダパス
            Dim FPath As String = System.IO.Path.Combine(StudyDistPath, "会員名簿.txt")
            CopyFile(System.IO.Path.Combine(ResourcesPath, "会員名簿.txt"), FPath)
        End If
    End Sub
    Public Overrides Sub AfterProject(ByVal isTask As Boolean)
        If isTask = True Then
            Dim StudyDistPath As String = System.IO.Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
            Dim TargetCsv As String = System.IO.Path.Combine(StudyDistPath, "会員名簿.txt")
            ' The copy and the delete use the same study-folder path. The delete runs only if the
            ' file exists, and Office is closed first.
            If System.IO.File.Exists(TargetCsv) Then _App.CloseOffice(False) : DeleteFile(TargetCsv, 0)
        End If
    End Sub
    Protected Overrides Function Mark() As Boolean
        Dim objResult As New clsResult        '結果用
        Dim xlObjSheet As Microsoft.Office.Interop.Excel.Worksheet    '操作するシートオブジェクト
        Dim xlObjRange As Microsoft.Office.Interop.Excel.Range    '操作するレンジオブジェクト
        Dim iLine As Long
        Try
            logger.Info("QE01")
            Dim SheetNumber As Integer = findSheetNumber("会員名簿")    '指定するシート名
            If SheetNumber > 0 Then
                xlObjSheet = _Excel.App.ActiveWorkbook.Sheets(SheetNumber)
                If xlObjSheet.ListObjects.Count > 0 Then    'テーブルが存在する場合
                    ' The header checks are late-bound comparisons of Value() with strings, which
                    ' follow Option Compare Text.
                    xlObjRange = xlObjSheet.Cells("A1")    '操作するセル
                    objResult.AddResult(xlObjRange.Value() = "会員番号")
                    xlObjRange = xlObjSheet.Cells("B1")    '操作するセル
                    objResult.AddResult(xlObjRange.Value() = "氏名")
                    xlObjRange = xlObjSheet.Cells("C1")    '操作するセル
                    objResult.AddResult(xlObjRange.Value() = "フリガナ")
                    xlObjRange = xlObjSheet.Cells("D1")    '操作するセル
                    objResult.AddResult(xlObjRange.Value() = "〒")
                    xlObjRange = xlObjSheet.Cells("E1")    '操作するセル
                    objResult.AddResult(xlObjRange.Value() = "住所")
                    xlObjRange = xlObjSheet.Cells("F1")    '操作するセル
                    objResult.AddResult(xlObjRange.Value() = "電話番号")

                    ' Rows 2 to 21 cover twenty members below the header in row 1.
                    For iLine = 2 To 21
                        xlObjRange = xlObjSheet.Cells("A" & iLine)    '操作するセル
                        ' Because + binds tighter than &, the number is computed before it is
                        ' joined to R: iLine 2 gives R90001 and iLine 21 gives R90020. Text is
                        ' used, so the cell's displayed text must match, not its underlying value.
                        objResult.AddResult(xlObjRange.Text() = "R" & iLine + 89999)
                    Next
                Else    'テーブルが存在しない場合
                    objResult.AddResult(False)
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
