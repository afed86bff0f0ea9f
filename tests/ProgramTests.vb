Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' The running program: the menu, the exam form and the results, with Excel's stand-in.
''' </summary>
Public Class ProgramTests
    Implements IDisposable

    ''' <summary>
    ''' The study folder on the test desktop, where each started exam or task writes its workbook
    ''' files and where the tests look for them.
    ''' </summary>
    Private ReadOnly _Study As String = StudyPath()
    ''' <summary>
    ''' The program's default menu instance; Dispose closes it and deletes the backup XML after each
    ''' test, so no test starts with an exam left to resume.
    ''' </summary>
    Private _Menu As fomStartMenu = MOS365.My.MyProject.Forms.fomStartMenu

    Public Sub Dispose() Implements IDisposable.Dispose
        _Menu.Close()
        clsBackup.DeleteBackupXml()
    End Sub

    ''' <summary>
    ''' Read afresh on each call, because starting or resuming an exam can put a new form in the
    ''' default instance; the resume test checks that the resumed form is a different object.
    ''' </summary>
    Private Shared Function _ExamForm() As fomExam
        Return MOS365.My.MyProject.Forms.fomExam
    End Function

    ''' <summary>
    ''' The workbook open in the exam form's application; the cast holds only while that application
    ''' is an Excel window.
    ''' </summary>
    Private Shared Function _Workbook(ByVal frm As fomExam) As Excel.Workbook
        Return CType(frm._App, clsExcelWindow).App.ActiveWorkbook
    End Function

    ' Task 4 of exam 1 (project 1) asks for the scores 39 ... 21 in C4:C11 of 課題別得点.
    Private Shared Sub _AnswerQ1_04(ByVal wb As Excel.Workbook)
        Dim ws As Excel.Worksheet = wb.Sheets.Add()
        ws.Name = "課題別得点"
        ws.Range("C3").Value = "得点"
        Dim scores As Integer() = {39, 37, 36, 36, 25, 24, 24, 21}
        For i As Integer = 0 To scores.Length - 1
            ' C3 holds the header and C4:C11 the eight scores: i = 0 writes 39 to C4, and i = 7
            ' writes 21 to C11.
            ws.Range("C" & (i + 4)).Value = scores(i)
        Next
    End Sub

    <Fact>
    Sub AnExamIsTakenToItsResults()
        ' The ribbon is hidden beforehand, so the checks show that the exam turns it on and that
        ' ending the exam puts it back to hidden; it is shown again afterwards.
        clsMos.setCmdbarDispStatus("Ribbon", False)
        Assert.True(_Menu.StartExam(1))
        Dim frm As fomExam = _ExamForm()
        Assert.True(clsMos.getCmdbarDispStatus("Ribbon"))
        Assert.True(File.Exists(Path.Combine(_Study, "mogi1-project1.xlsx")))
        Assert.Contains("タスク4:", frm.txtTask.Text)
        Assert.True(clsBackup.IsExist)
        _AnswerQ1_04(_Workbook(frm))
        ' Task 4 is answered before leaving project 1. MoveProject(1) opens the second project's
        ' file, whose first task is task 6.
        frm.MoveProject(1)
        Assert.True(File.Exists(Path.Combine(_Study, "mogi1-project2.xlsx")))
        Assert.Contains("タスク6:", frm.txtTask.Text)

        frm.EndExam(False)
        Assert.True(frm.ExamEnd)
        Assert.False(clsBackup.IsExist)
        Assert.False(clsMos.getCmdbarDispStatus("Ribbon"))
        clsMos.setCmdbarDispStatus("Ribbon", True)
        Dim result As fomResult = frm.ResultForm
        ' Only task 4 was answered, so 1 of 35 is right. Items(3) is the fourth row (task 4, ○),
        ' and Items(0), the unanswered first row, is ×.
        Assert.Equal("得点: 1 / 35", result.lblScore.Text)
        Assert.Equal("○", result.lvwResult.Items(3).SubItems(2).Text)
        Assert.Equal("×", result.lvwResult.Items(0).SubItems(2).Text)
        Assert.Matches("^時間: \d\d:\d\d:\d\d$", result.lblTime.Text)
        result.Close()

        ' The next exam starts in an emptied study folder.
        File.WriteAllText(Path.Combine(_Study, "mogi1-project2.xlsx"), "learner's answer")
        Assert.True(_Menu.StartExam(1))
        Assert.False(File.Exists(Path.Combine(_Study, "mogi1-project2.xlsx")))
        _ExamForm().EndExam(False)
    End Sub

    <Fact>
    Sub AnInterruptedExamIsResumedWhereItStopped()
        _Menu.StartExam(2)
        Dim frm As fomExam = _ExamForm()
        frm.MoveProject(2)
        ' A tick is 100 ns, so 600 × 10,000,000 ticks is 600 seconds used; the resumed form must
        ' report between 600 and 660 seconds.
        frm.ExamTimer.UseTime = New DateTime(600L * 10000000)
        frm.MoveProject(1)
        ' The program stops here without ending the exam.
        frm._App.CloseOffice()
        ' The form is disposed without EndExam, so the backup stays behind for ResumeExam on a
        ' fresh menu to read.
        frm.Dispose()

        Dim menu As New fomStartMenu
        Assert.True(menu.ResumeExam())
        Dim resumed As fomExam = _ExamForm()
        Assert.NotSame(frm, resumed)
        Assert.Equal(2, resumed.Exam.ExamNo)
        ' The form moved to index 2 and back to index 1, so it resumes on index 1, and the tasks
        ' of category 3, left on the way, come back marked.
        Assert.Equal(1, resumed.ContainerIndex)
        Assert.True(resumed.Exam.Quests.Where(Function(q) q.CategoryNo = 3).All(Function(q) q.IsMarked))
        Assert.InRange(resumed.ExamTimer.UseTime.TimeOfDay.TotalSeconds, 600, 660)
        Assert.Equal(frm.timeStr, resumed.timeStr)
        resumed.EndExam(False)
        resumed.ResultForm.Close()
        menu.Close()
    End Sub

    <Fact>
    Sub ARandomExamIsMadeOfWholeProjects()
        Assert.True(_Menu.StartExam(clsMosBase.ExamRandomNo))
        Dim frm As fomExam = _ExamForm()
        Assert.True(frm.Exam.IsRandom)
        ' 35 tasks in all, the same total as exam 1 in the first test.
        Assert.Equal(35, frm.ContainerList.Sum(Function(c) c.Quests.Count))
        Dim first As clsExamQuestContainer = frm.ContainerList(0)
        ' The file name comes from the first container's own numbers; for example, exam 3 and
        ' category 2 give mogi3-project2.xlsx.
        Assert.True(File.Exists(Path.Combine(_Study, String.Format("mogi{0}-project{1}.xlsx", first.ExamNo, first.CategoryNo))))
        frm.EndExam(False)
        frm.ResultForm.Close()
    End Sub

    <Fact>
    Sub ATaskIsPractisedOnItsOwn()
        ' A single task uses its own file, mogi1-04.xlsx, and the end button marks it out of 1.
        Assert.True(_Menu.StartTask(1, 4))
        Dim frm As fomExam = _ExamForm()
        Assert.True(frm.IsTask)
        Assert.True(File.Exists(Path.Combine(_Study, "mogi1-04.xlsx")))
        _AnswerQ1_04(_Workbook(frm))
        frm.btnEnd.PerformClick()
        Assert.Equal("得点: 1 / 1", frm.ResultForm.lblScore.Text)
        Assert.False(clsBackup.IsExist)
        frm.ResultForm.Close()
    End Sub

    <Fact>
    Sub TheExamEndsWhenItsTimeIsOver()
        _Menu.StartExam(1)
        Dim frm As fomExam = _ExamForm()
        _AnswerQ1_04(_Workbook(frm))
        ' 3000 seconds is the whole limit: the countdown test shows 60 s used leaving 49:00 of 50
        ' minutes. The form's own timer then ends the exam.
        frm.ExamTimer.UseTime = New DateTime(3000L * 10000000)
        Dim limit As DateTime = Now.AddSeconds(5)
        ' Pumps Windows messages so that the form's timer can tick, for at most five seconds; if
        ' no result form appeared, the assertions below fail.
        While frm.ResultForm Is Nothing AndAlso Now < limit
            Application.DoEvents()
        End While
        Assert.True(frm.ExamEnd)
        Assert.Equal("得点: 1 / 35", frm.ResultForm.lblScore.Text)
        frm.ResultForm.Close()
    End Sub

    <Fact>
    Sub TheCountdownShowsTheTimeLeftThenTheTimeOver()
        Dim timer As New clsExamTimer(False)
        timer.Start()
        timer.UseTime = New DateTime(60L * 10000000)
        ' 60 s used of 3000 s leaves 2940 s, shown as 49 minutes, with a leading space where the
        ' minus sign would go.
        Assert.Equal(" 00:49:00 ", timer.GetTimeString())
        timer.UseTime = New DateTime(6600L * 10000000)
        ' 6600 s used is 3600 s past the 3000 s limit, so one hour shows with a minus sign.
        Assert.Equal("-01:00:00 ", timer.GetTimeString())
        Assert.True(timer.IsTimeOver)
    End Sub

    <Fact>
    Sub AnEmptyChoiceIsRefusedWithAMessage()
        _Menu.Show()
        Assert.Equal({"試験を選択してください。"}, AnswerMessages(Sub() _Menu.btnExam.PerformClick()))
        ' Selects the entry at index ExamQty; the task button still refuses with its own message,
        ' and the menu stays shown.
        _Menu.lstExam.SelectedIndex = clsMosBase.ExamQty
        Assert.Equal({"模擬試験とタスクを選択してください。"}, AnswerMessages(Sub() _Menu.btnTask.PerformClick()))
        Assert.True(_Menu.Visible)
    End Sub

    <Fact>
    Sub ResultsAreNotPrintedWithoutAPrinter()
        Using result As New fomResult
            result.Show()
            ' Checked only on machines with no printer set.
            If Not clsPrint.IsSetPrinter Then
                Assert.Equal({"プリンターが設定されていません。"}, AnswerMessages(Sub() result.btnPrint.PerformClick()))
            End If
        End Using
    End Sub
End Class
