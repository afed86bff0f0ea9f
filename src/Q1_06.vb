' Grades cell formatting on one worksheet and carries a PDF through the question's lifecycle
' hooks. BeforeProject restores the PDF from a backup folder under the history path. AfterProject
' closes Acrobat and, while the exam is still running, moves the study copy back into that backup.
' AfterClose closes Office and deletes every copy. Each hook handles the same file name in both
' full-width and half-width katakana, so either spelling is carried along.
Imports System.Reflection.Emit
Imports System.Runtime.InteropServices.WindowsRuntime
Imports Ionic.Zip
Imports System.IO
Imports Microsoft.Office.Interop
Public Class Q1_06
    Inherits Q1Base
    Private logger As log4net.ILog = log4net.LogManager.GetLogger(Reflection.MethodBase.
        GetCurrentMethod().DeclaringType)

    ''' <summary>
    ''' Runs only when isTask is False. Each backup copy that exists is copied into the study
    ''' folder. File.Copy is called without the overwrite flag, so it throws if the study copy is
    ''' already there.
    ''' </summary>
    Public Overrides Sub BeforeProject(ByVal isTask As Boolean)
        'Take out Task!!!
        If isTask = False Then
            Dim strStudyFolder As String = System.IO.Path.Combine(
                        Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory),
                        clsMos._StudyDocumentsFolderName,
                        clsMos._StudyFolderName)
            Dim strBackFolder As String = System.IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")

            Dim strPath1 As String = System.IO.Path.Combine(strStudyFolder, "イギリス語学留学.pdf")
            Dim strPath2 As String = System.IO.Path.Combine(strBackFolder, "イギリス語学留学.pdf")
            Dim strPath3 As String = System.IO.Path.Combine(strStudyFolder, "ｲｷﾞﾘｽ語学留学.pdf")
            Dim strPath4 As String = System.IO.Path.Combine(strBackFolder, "ｲｷﾞﾘｽ語学留学.pdf")
            If (System.IO.File.Exists(strPath2)) Then
                System.IO.File.Copy(strPath2, strPath1)
            End If
            If (System.IO.File.Exists(strPath4)) Then
                System.IO.File.Copy(strPath4, strPath3)
            End If
        End If
    End Sub
    Public Overrides Sub AfterProject(ByVal isTask As Boolean)
        If isTask = False Then
            'Close acrobat reader
            For Each objEachProcess In GetObject("winmgmts:root\cimv2").ExecQuery(
                                       "select * from Win32_Process where Name='AcroRD32.exe' Or Name='Acrobat.exe'")
                objEachProcess.Terminate()
            Next

            '最終,結果check
            Dim strStudyFolder As String = System.IO.Path.Combine(
                        Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory),
                        clsMos._StudyDocumentsFolderName,
                        clsMos._StudyFolderName)
            Dim strBackFolder As String = System.IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")

            Dim strPath1 As String = System.IO.Path.Combine(strStudyFolder, "イギリス語学留学.pdf")
            Dim strPath2 As String = System.IO.Path.Combine(strBackFolder, "イギリス語学留学.pdf")
            Dim strPath3 As String = System.IO.Path.Combine(strStudyFolder, "ｲｷﾞﾘｽ語学留学.pdf")
            Dim strPath4 As String = System.IO.Path.Combine(strBackFolder, "ｲｷﾞﾘｽ語学留学.pdf")
            ' The study copy is saved back only while the exam has not ended, so BeforeProject,
            ' which copies from these same backup paths, can find it again.
            If fomExam.ExamEnd = False Then

                If (System.IO.File.Exists(strPath1)) Then
                    ' Any older backup is deleted first because File.Copy without overwrite fails
                    ' on an existing target. The copy followed by the delete acts as a move,
                    ' leaving no PDF in the study folder.
                    If (System.IO.File.Exists(strPath2)) Then
                        System.IO.File.Delete(strPath2)
                    End If
                    System.IO.File.Copy(strPath1, strPath2)
                    System.IO.File.Delete(strPath1)
                End If
                If (System.IO.File.Exists(strPath3)) Then
                    If (System.IO.File.Exists(strPath4)) Then
                        System.IO.File.Delete(strPath4)
                    End If
                    System.IO.File.Copy(strPath3, strPath4)
                    System.IO.File.Delete(strPath3)
                End If
            End If
        End If
    End Sub
    Public Overrides Sub AfterClose()
        Dim strStudyFolder As String = System.IO.Path.Combine(
                    Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory),
                    clsMos._StudyDocumentsFolderName,
                    clsMos._StudyFolderName)
        Dim strBackFolder As String = System.IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")

        _App.CloseOffice(False)
        MyBase.AfterClose()

        ' Here strPath1 and strPath2 are the two study copies and strPath3 and strPath4 the
        ' backups, unlike the numbering in BeforeProject and AfterProject.
        Dim strPath1 As String = System.IO.Path.Combine(strStudyFolder, "イギリス語学留学.pdf")
        Dim strPath2 As String = System.IO.Path.Combine(strStudyFolder, "ｲｷﾞﾘｽ語学留学.pdf")
        Dim strPath3 As String = System.IO.Path.Combine(strBackFolder, "イギリス語学留学.pdf")
        Dim strPath4 As String = System.IO.Path.Combine(strBackFolder, "ｲｷﾞﾘｽ語学留学.pdf")

        ' All four files are removed regardless of isTask or exam state, through
        ' clsCommon.DeleteFile.
        If (System.IO.File.Exists(strPath1)) Then
            clsCommon.DeleteFile(strPath1, 0)
        End If
        If (System.IO.File.Exists(strPath2)) Then
            clsCommon.DeleteFile(strPath2, 0)
        End If
        If (System.IO.File.Exists(strPath3)) Then
            clsCommon.DeleteFile(strPath3, 0)
        End If
        If (System.IO.File.Exists(strPath4)) Then
            clsCommon.DeleteFile(strPath4, 0)
        End If
    End Sub
    'Mark
    Protected Overrides Function Mark() As Boolean
        Dim intIndex As Integer
        Dim oResult = New clsResult()
        Try
            logger.Info("QE01")
            ' findSheetNumber gives a positive index when the sheet is present. Otherwise a single
            ' False result is recorded and no cell is checked.
            intIndex = Me.findSheetNumber("留学案内")
            If intIndex > 0 Then
                Dim wSheet As Excel._Worksheet = CType(_Excel.App.ActiveWorkbook.Sheets(intIndex), Excel._Worksheet)
                ' Each of rows 4 to 7 adds six results, 24 in all: three checks that differ
                ' between row 4 and the rest, then three shared ones.
                For intRow As Integer = 4 To 7
                    ' Rows 5 to 7 must wrap text, hold no line feed, and have a row height of
                    ' exactly 42 or 42.1 points. A height of 42.05, for example, fails both
                    ' equality tests and records False.
                    If intRow > 4 Then
                        With wSheet.Range("B" & intRow.ToString())
                            oResult.AddResult(CBool(.WrapText))
                            ' An empty cell converts to an empty string, so InStr returns 0 and
                            ' this check passes.
                            oResult.AddResult(InStr(CStr(.Value), vbLf, CompareMethod.Text) <= 0)
                            If CDbl(.RowHeight) = 42 OrElse CDbl(.RowHeight) = 42.1 Then
                                oResult.AddResult(True)
                            Else
                                oResult.AddResult(False)
                            End If
                        End With

                    Else
                        ' Row 4 is the inverse case: wrap text must be off and the height must be
                        ' anything other than 42 or 42.1, while the line-feed check is the same.
                        With wSheet.Range("B" & intRow.ToString())
                            oResult.AddResult(Not CBool(.WrapText))
                            oResult.AddResult(InStr(CStr(.Value), vbLf, CompareMethod.Text) <= 0)
                            If CDbl(.RowHeight) = 42 OrElse CDbl(.RowHeight) = 42.1 Then
                                oResult.AddResult(False)
                            Else
                                oResult.AddResult(True)
                            End If

                        End With
                    End If
                    With wSheet.Range("B" & intRow.ToString())
                        'B4～B7  コラム マージ　確認 8個
                        oResult.AddResult(.MergeArea.Columns.Count = 8)

                        oResult.AddResult(CInt(.HorizontalAlignment) = Excel.XlHAlign.xlHAlignGeneral)
                        oResult.AddResult(CInt(.Orientation) = Excel.XlOrientation.xlHorizontal)
                    End With
                Next
            Else
                oResult.AddResult(False)
            End If

        Catch ex As Exception
            ' Any interop or conversion failure records one False entry instead of propagating.
            ' Entries added before the exception stay in the result.
            oResult.AddResult(False)
            logger.Warn("QE03")
        End Try
        logger.Info("QE02")
        Return oResult.IsRight
    End Function
    End Class
