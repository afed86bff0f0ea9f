' Manages and marks a task whose output is a PDF in the study folder on the desktop, accepted
' under either a full-width or a half-width katakana spelling of the same file name. While the
' exam is still running for quest numbers 6 to 9, AfterProject moves any such PDF into a backup
' folder under the history folder. BeforeProject copies those backed-up files back into the study
' folder. AfterClose closes Office and deletes every copy in both places. Mark ends Acrobat and
' Reader processes, reads the PDF through clsPdfData and checks its page count and the leading
' binary text of its first and last pages.
Imports MOS365.clsOfficeQuest
Imports Microsoft.Office.Interop
Imports System.IO


Public Class Q1_09
    Inherits MOS365.Q1Base

    Dim logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>
    ''' Restores PDFs that AfterProject stashed, and does nothing unless isTask is set. Each
    ''' spelling is handled separately, so only the copies present in backup are brought back.
    ''' </summary>
    Public Overrides Sub BeforeProject(ByVal isTask As Boolean)
        If Not isTask Then
            Return
        End If
        Dim dir_path As String = System.IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
        Dim backupPath As String = System.IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")
        Dim pdfPath As String = System.IO.Path.Combine(dir_path, "イギリス語学留学.pdf")
        Dim backupPdfPath As String = System.IO.Path.Combine(backupPath, "イギリス語学留学.pdf")
        Dim pdfPath2 As String = System.IO.Path.Combine(dir_path, "ｲｷﾞﾘｽ語学留学.pdf")
        Dim backupPdfPath2 As String = System.IO.Path.Combine(backupPath, "ｲｷﾞﾘｽ語学留学.pdf")
        ' The two-argument File.Copy does not overwrite, so this step expects the study folder not
        ' to hold the file already; AfterProject deletes it there after backing it up.
        If System.IO.File.Exists(backupPdfPath) Then
            System.IO.File.Copy(backupPdfPath, pdfPath)
        End If
        If System.IO.File.Exists(backupPdfPath2) Then
            System.IO.File.Copy(backupPdfPath2, pdfPath2)
        End If

    End Sub

    ''' <summary>
    ''' Runs only for task runs. Reader processes are ended first so that neither PDF is held open
    ''' when it is copied and deleted below.
    ''' </summary>
    Public Overrides Sub AfterProject(ByVal isTask As Boolean)
        If Not isTask Then
            Return
        End If
        For Each process In GetObject("winmgmts:root\cimv2").ExecQuery("select * from Win32_Process where Name='AcroRD32.exe' Or Name='Acrobat.exe'")
            process.Terminate
        Next

        Dim dir_path As String = System.IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
        Dim backupPath As String = System.IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")
        ' The PDF is stashed only for quest numbers 6 to 9 inclusive, and only while fomExam
        ' reports that the exam has not ended, so a finished exam leaves the file in place.
        If Me._ExamQuest.QuestNo >= 6 And Me._ExamQuest.QuestNo <= 9 Then
            Dim pdfPath As String = System.IO.Path.Combine(dir_path, "イギリス語学留学.pdf")
            Dim backupPdfPath As String = System.IO.Path.Combine(backupPath, "イギリス語学留学.pdf")
            Dim pdfPath2 As String = System.IO.Path.Combine(dir_path, "ｲｷﾞﾘｽ語学留学.pdf")
            Dim backupPdfPath2 As String = System.IO.Path.Combine(backupPath, "ｲｷﾞﾘｽ語学留学.pdf")
            If My.Forms.fomExam.ExamEnd = False Then
                If System.IO.File.Exists(pdfPath) Then
                    ' Any old backup is deleted first because Copy cannot overwrite it. Copying
                    ' and then deleting moves the file, so a later BeforeProject restores this
                    ' latest version.
                    If System.IO.File.Exists(backupPdfPath) Then
                        System.IO.File.Delete(backupPdfPath)
                    End If
                    System.IO.File.Copy(pdfPath, backupPdfPath)
                    System.IO.File.Delete(pdfPath)
                End If
                If System.IO.File.Exists(pdfPath2) Then
                    If System.IO.File.Exists(backupPdfPath2) Then
                        System.IO.File.Delete(backupPdfPath2)
                    End If
                    System.IO.File.Copy(pdfPath2, backupPdfPath2)
                    System.IO.File.Delete(pdfPath2)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs without an isTask check. Office is closed and the base cleanup runs before any file is
    ''' removed. Then each of the four paths, covering both spellings on the desktop and in backup,
    ''' is deleted if present.
    ''' </summary>
    Public Overrides Sub AfterClose()
        Dim dir_path As String = System.IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
        Dim backupPath As String = System.IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")
        Call _App.CloseOffice(False)
        MyBase.AfterClose()
        Dim pdfPath As String = System.IO.Path.Combine(dir_path, "イギリス語学留学.pdf")
        Dim pdfPath2 As String = System.IO.Path.Combine(dir_path, "ｲｷﾞﾘｽ語学留学.pdf")
        Dim backupPdfPath As String = System.IO.Path.Combine(backupPath, "イギリス語学留学.pdf")
        Dim backupPdfPath2 As String = System.IO.Path.Combine(backupPath, "ｲｷﾞﾘｽ語学留学.pdf")
        If System.IO.File.Exists(pdfPath) Then
            clsCommon.DeleteFile(pdfPath, 0)
        End If
        If System.IO.File.Exists(pdfPath2) Then
            clsCommon.DeleteFile(pdfPath2, 0)
        End If
        If System.IO.File.Exists(backupPdfPath) Then
            clsCommon.DeleteFile(backupPdfPath, 0)
        End If
        If System.IO.File.Exists(backupPdfPath2) Then
            clsCommon.DeleteFile(backupPdfPath2, 0)
        End If

    End Sub

    ''' <summary>
    ''' Returns result.IsRight over the checks appended below; any exception appends False instead.
    ''' </summary>
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult()

        Try
            logger.Info("QE01")

            '既存のAcrobatプロセスを停止する
            For Each process In GetObject("winmgmts:root\cimv2").ExecQuery("select * from Win32_Process where Name='AcroRD32.exe' Or Name='Acrobat.exe'")
                process.Terminate
            Next
            'ファイルの作成確認
            Dim fileInfo1 As System.IO.FileInfo = My.Computer.FileSystem.GetFileInfo(IO.Path.Combine(Me.StudyCurrentFolderPath, "イギリス語学留学.pdf"))
            Dim fileInfo2 As System.IO.FileInfo = My.Computer.FileSystem.GetFileInfo(IO.Path.Combine(Me.StudyCurrentFolderPath, "ｲｷﾞﾘｽ語学留学.pdf"))
            ' The full-width name takes precedence: the half-width file is examined only when the
            ' full-width one is absent, never both.
            If fileInfo1.Exists = True Then
                Dim pdfData As New clsPdfData
                pdfData.GetPdfData(IO.Path.Combine(Me.StudyCurrentFolderPath, "イギリス語学留学.pdf"))
                result.AddResult(pdfData.IsExists)
                ' The first page must start with one binary prefix and the last page with another.
                ' For a 2-page PDF those are pages 0 and 1, for a 3-page PDF pages 0 and 2, and
                ' any other page count fails.
                If pdfData.Page = 2 Then
                    result.AddResult(pdfData.BinaryString(0).StartsWith("0120157011019700030"))
                    result.AddResult(pdfData.BinaryString(1).StartsWith("0301620301720302320"))
                ElseIf pdfData.Page = 3 Then
                    result.AddResult(pdfData.BinaryString(0).StartsWith("0120157011019700030"))
                    result.AddResult(pdfData.BinaryString(2).StartsWith("0301620301720302320"))
                Else
                    result.AddResult(False)
                End If

            ElseIf fileInfo2.Exists = True Then
                ' Same checks as the full-width branch, applied to the half-width file.
                Dim pdfData As New clsPdfData
                pdfData.GetPdfData(IO.Path.Combine(Me.StudyCurrentFolderPath, "ｲｷﾞﾘｽ語学留学.pdf"))
                result.AddResult(pdfData.IsExists)
                If pdfData.Page = 2 Then
                    result.AddResult(pdfData.BinaryString(0).StartsWith("0120157011019700030"))
                    result.AddResult(pdfData.BinaryString(1).StartsWith("0301620301720302320"))
                ElseIf pdfData.Page = 3 Then
                    result.AddResult(pdfData.BinaryString(0).StartsWith("0120157011019700030"))
                    result.AddResult(pdfData.BinaryString(2).StartsWith("0301620301720302320"))
                Else
                    result.AddResult(False)
                End If

            Else
                ' Neither spelling exists in the study folder, so the task fails.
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
