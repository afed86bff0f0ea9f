' Grades whether C4:C15 on the 商品 sheet was named 商品名, and manages the files around the exercise.
' BeforeProject and AfterProject act only when isTask is False. Before the exercise, the CSV is
' copied in and the PDF is restored from the history backup folder. Afterwards, Acrobat processes
' are ended, Office is closed, the CSV is deleted and, unless the exam has ended, the PDF is moved
' into backup. AfterClose deletes both PDF copies, and Mark grades the first workbook name that
' refers to the range.
Option Compare Text

Imports log4net

''' <summary>
''' 問30
''' 商品シートのセル範囲C4:C15の名前を「商品名」とする。
''' </summary>
Public Class Q5_30
    Inherits Q5Base

    Private logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Public Overrides Sub BeforeProject(ByVal isTask As Boolean)

        If isTask = False Then
            Dim studyDocumentPath As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
            Dim resourceFolder As String = clsMosBase.GetResourcesFolderPath(5)

            Dim filePath As String = IO.Path.Combine(studyDocumentPath, "顧客.csv")
            clsCommon.CopyFile(IO.Path.Combine(resourceFolder, "顧客.csv"), filePath)

            Dim backupFolder As String = IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")
            Dim filePath1 As String = IO.Path.Combine(studyDocumentPath, "請求書.pdf")
            Dim filePathB As String = IO.Path.Combine(backupFolder, "請求書.pdf")
            If IO.File.Exists(filePathB) Then
                ' File.Copy without the overwrite flag throws if a study copy of the PDF already
                ' exists at filePath1.
                IO.File.Copy(filePathB, filePath1)
            End If
        End If

    End Sub

    Public Overrides Sub AfterProject(ByVal isTask As Boolean)

        If isTask = False Then


            ' The PDF viewer processes are ended through WMI first, so the PDF is not held open
            ' when it is copied and deleted below.
            For Each p As Object In GetObject("winmgmts:root\cimv2").ExecQuery("select * from Win32_Process where Name='AcroRD32.exe' Or Name='Acrobat.exe'")
                p.Terminate()
            Next

            Dim studyDocumentPath As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
            Dim backupFolder As String = IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")

            ' Excel を閉じる
            _App.CloseOffice(False)

            ' 前回のファイルを削除
            Dim filePath As String = IO.Path.Combine(studyDocumentPath, "顧客.csv")
            If IO.File.Exists(filePath) Then
                clsCommon.DeleteFile(filePath, 0)
            End If

            Dim filePath1 As String = IO.Path.Combine(studyDocumentPath, "請求書.pdf")
            Dim filePathB As String = IO.Path.Combine(backupFolder, "請求書.pdf")
            ' The copy and delete below move the study PDF into backup, where BeforeProject
            ' restores it from. The old backup is deleted first because File.Copy does not
            ' overwrite.
            If fomExam.ExamEnd = False Then
                If IO.File.Exists(filePath1) Then
                    ' バックアップを消す
                    If IO.File.Exists(filePathB) Then
                        IO.File.Delete(filePathB)
                    End If
                    ' 上書きコピー
                    IO.File.Copy(filePath1, filePathB)
                    ' 消す
                    IO.File.Delete(filePath1)
                End If
            End If

        End If

    End Sub
    Public Overrides Sub AfterClose()

        Dim studyDocumentPath As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
        Dim backupFolder As String = IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")

        ' Excel を閉じる
        _App.CloseOffice(False)
        MyBase.AfterClose()

        ' 前回のファイルを削除
        Dim filePath1 As String = IO.Path.Combine(studyDocumentPath, "請求書.pdf")
        Dim filePathB As String = IO.Path.Combine(backupFolder, "請求書.pdf")
        ' Both the study copy and the backup are removed, so a later BeforeProject finds nothing
        ' to restore.
        If IO.File.Exists(filePath1) Then
            clsCommon.DeleteFile(filePath1, 0)
        End If
        If IO.File.Exists(filePathB) Then
            clsCommon.DeleteFile(filePathB, 0)
        End If

    End Sub

    '===========================================================================
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult

        Try

            logger.Info("QE01")
            ' (1) 商品名
            Dim sheetNo As Integer = findSheetNumber("商品")
            If sheetNo > 0 Then
                Dim appWorkbook As Microsoft.Office.Interop.Excel.Workbook = _Excel.App.ActiveWorkbook

                ' 名前を探す
                Dim nameCount As Integer = appWorkbook.Names.Count
                ' Names is 1-based in Excel interop. The loop exits at the first name whose
                ' reference matches, so later names on the same range are never graded. If no name
                ' matches, no result is added here.
                For i As Integer = 1 To nameCount
                    Dim name As Microsoft.Office.Interop.Excel.Name = appWorkbook.Names.Item(i)
                    Dim val As String = name.Value
                    ' Value holds the refers-to text. Option Compare Text makes this = comparison,
                    ' and the NameLocal comparisons below, text comparisons that ignore case.
                    If val = "=商品!$C$4:$C$15" Then
                        ' The name passes whether it is at workbook level or scoped to any of the
                        ' four listed sheets, since a sheet-scoped name shows its sheet prefix in
                        ' NameLocal.
                        result.AddResult((name.NameLocal = "請求書!商品名") OrElse
                            (name.NameLocal = "売上!商品名") OrElse
                            (name.NameLocal = "顧客!商品名") OrElse
                            (name.NameLocal = "商品!商品名") OrElse
                            (name.NameLocal = "商品名"))
                        Exit For
                    End If
                Next i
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
