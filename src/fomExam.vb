''' <summary>
''' The exam form: the current project's task texts, the countdown, the moves between projects and the
''' end of the exam. It also hosts one task on its own for practice (IsTask).
''' </summary>
Public Class fomExam
    Inherits Form

    Public Enum ReviewModes
        None = 0
    End Enum

    ' True once the exam has ended; the tasks' hooks and marks choose their folders by it.
    Public ExamEnd As Boolean = False
    ' The exam's start stamp, a folder name under settingBackup.
    Public timeStr As String = Nothing

    Public Exam As clsExam
    Public ContainerList As List(Of clsExamQuestContainer)
    Public ContainerIndex As Integer
    Public IsTask As Boolean
    Public ExamTimer As clsExamTimer
    Public ResultForm As fomResult

    Friend _App As clsOfficeWindow
    Private _StudyPath As String
    ' Every task object of the session, in the order their BeforeOpen ran.
    Private _Quests As New List(Of clsOfficeQuest)
    Private _QuestObjects As New Dictionary(Of clsExamQuest, clsOfficeQuest)
    Private _TickCount As Integer
    ' The ribbon's visibility before the session (each look starts an Excel of its own).
    Private _RibbonVisible As Boolean = True

    Friend lblProject As New Label With {.Dock = DockStyle.Top, .Height = 24}
    Friend lblTime As New Label With {.Dock = DockStyle.Top, .Height = 24}
    Friend txtTask As New TextBox With {.Dock = DockStyle.Fill, .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Vertical}
    Friend WithEvents btnPrev As New Button With {.Text = "前のプロジェクト", .Dock = DockStyle.Left, .Width = 140}
    Friend WithEvents btnNext As New Button With {.Text = "次のプロジェクト", .Dock = DockStyle.Left, .Width = 140}
    Friend WithEvents btnEnd As New Button With {.Text = "試験終了", .Dock = DockStyle.Right, .Width = 120}
    Private WithEvents _Tick As New Timer With {.Interval = 1000}

    Public Sub New()
        Me.Text = clsMos.AppConstName
        Me.Icon = clsMosBase.GetMainIcon()
        Me.ClientSize = New Size(760, 220)
        Dim pnlButtons As New Panel With {.Dock = DockStyle.Bottom, .Height = 32}
        pnlButtons.Controls.AddRange({btnEnd, btnNext, btnPrev})
        Me.Controls.AddRange({txtTask, lblTime, lblProject, pnlButtons})
    End Sub

    ''' <summary>
    ''' Starts the exam at project index: the tasks' BeforeOpen, Excel, then the project's workbook.
    ''' isRestore is True when the exam is carried on from backup.xml.
    ''' </summary>
    Public Sub StartExam(ByVal exam As clsExam, ByVal containerList As List(Of clsExamQuestContainer), ByVal index As Integer,
                         ByVal studyPath As String, ByVal isRestore As Boolean)
        Me.Exam = exam
        Me.ContainerList = containerList
        Me.ContainerIndex = index
        _Start(studyPath, New clsExamTimer(False), isRestore)
    End Sub

    ''' <summary>
    ''' Opens one task on its own, in task mode, in a workbook named after the task.
    ''' </summary>
    Public Sub StartTask(ByVal exam As clsExam, ByVal quest As clsExamQuest, ByVal studyPath As String)
        Dim source As clsExamQuestContainer = exam.GetContainerList().Find(Function(c) c.Quests.Contains(quest))
        Dim container As New clsExamQuestContainer With {.ExamNo = source.ExamNo, .CategoryNo = source.CategoryNo, .SourceFileName = source.SourceFileName}
        container.Quests.Add(quest)
        Me.Exam = exam
        Me.ContainerList = New List(Of clsExamQuestContainer) From {container}
        Me.ContainerIndex = 0
        Me.IsTask = True
        btnPrev.Visible = False
        btnNext.Visible = False
        btnEnd.Text = "採点"
        _Start(studyPath, New clsExamTimer(True), False)
    End Sub

    Private Sub _Start(ByVal studyPath As String, ByVal timer As clsExamTimer, ByVal isRestore As Boolean)
        ExamEnd = False
        _StudyPath = studyPath
        If isRestore AndAlso Not String.IsNullOrEmpty(Exam.timeStr) Then
            timeStr = Exam.timeStr
        Else
            timeStr = Now.ToString("yyyyMMddHHmmss")
            Exam.timeStr = timeStr
        End If
        _App = CType(Activator.CreateInstance(clsMos.GetOfficeType()), clsOfficeWindow)
        For Each container As clsExamQuestContainer In ContainerList
            For Each quest As clsExamQuest In container.Quests
                Dim obj As clsOfficeQuest = CType(Activator.CreateInstance(Type.GetType(quest.ClassName, True)), clsOfficeQuest)
                obj.Init(_App, Me, quest, studyPath)
                _Quests.Add(obj)
                _QuestObjects(quest) = obj
            Next
        Next
        _RibbonVisible = clsMos.getCmdbarDispStatus("Ribbon")
        If Not _RibbonVisible Then clsMos.setCmdbarDispStatus("Ribbon", True)
        For Each obj As clsOfficeQuest In _Quests
            obj.BeforeOpen(isRestore)
        Next
        ExamTimer = timer
        ExamTimer.Start()
        If isRestore Then ExamTimer.UseTime = Exam.UseTime
        _OpenProject(isRestore)
        lblTime.Text = ExamTimer.GetTimeString()
        _Tick.Start()
        Me.Show()
    End Sub

    Private Function _ProjectQuests() As List(Of clsOfficeQuest)
        Return ContainerList(ContainerIndex).Quests.ConvertAll(Function(q) _QuestObjects(q))
    End Function

    ''' <summary>
    ''' Copies the project's workbook into the study folder on the first visit, opens it and runs the
    ''' tasks' open hooks.
    ''' </summary>
    Private Sub _OpenProject(ByVal isRestore As Boolean)
        Dim container As clsExamQuestContainer = ContainerList(ContainerIndex)
        Dim fileName As String
        If IsTask Then
            fileName = clsMosBase.ExamFileName(container.SourceFileName, container.ExamNo, container.Quests(0).QuestNo)
        Else
            fileName = clsMosBase.ExamFileNameNew(container.SourceFileName, container.ExamNo, container.CategoryNo)
        End If
        Dim path As String = IO.Path.Combine(_StudyPath, fileName)
        If Not IO.File.Exists(path) Then IO.File.Copy(clsMosBase.GetExamFilePath(container.ExamNo, container.SourceFileName), path)
        _App.OpenOffice(isRestore)
        _App.OpenFile(path)
        For Each obj As clsOfficeQuest In _ProjectQuests()
            obj.AfterOpen(isRestore)
            obj.AfterLoad(isRestore)
        Next
        For Each obj As clsOfficeQuest In _ProjectQuests()
            obj.BeforeProject(IsTask)
        Next
        If IsTask Then
            lblProject.Text = String.Format("模擬試験{0} タスク{1}", container.ExamNo, container.Quests(0).QuestNo)
        Else
            lblProject.Text = String.Format("プロジェクト {0}/{1}", ContainerIndex + 1, ContainerList.Count)
        End If
        txtTask.Text = String.Join(vbCrLf, container.Quests.ConvertAll(Function(q) String.Format("タスク{0}: {1}", q.QuestNo, q.Text)))
        btnPrev.Enabled = ContainerIndex > 0
        btnNext.Enabled = ContainerIndex < ContainerList.Count - 1
        _WriteBackup()
    End Sub

    ''' <summary>
    ''' Marks the project's tasks, saves and closes its workbook, then runs the after-project hooks;
    ''' isEnd: the exam ends here, so ExamEnd turns True once the marks are taken.
    ''' </summary>
    Private Sub _CloseProject(ByVal isTimeOut As Boolean, ByVal isEnd As Boolean)
        Dim quests As List(Of clsOfficeQuest) = _ProjectQuests()
        For Each obj As clsOfficeQuest In quests
            obj.SetMark(isTimeOut)
        Next
        quests(0).Save()
        For Each obj As clsOfficeQuest In quests
            obj.BeforeClose()
        Next
        _App.CloseFile()
        ExamEnd = isEnd
        For Each obj As clsOfficeQuest In quests
            obj.AfterProject(IsTask)
        Next
    End Sub

    ''' <summary>
    ''' Moves to the project at index.
    ''' </summary>
    Public Sub MoveProject(ByVal index As Integer)
        If index < 0 OrElse index >= ContainerList.Count OrElse index = ContainerIndex Then Return
        _CloseProject(False, False)
        ContainerIndex = index
        _OpenProject(False)
    End Sub

    ''' <summary>
    ''' Ends the exam (or the practised task): the current project is marked and closed, Excel quits,
    ''' the tasks' AfterClose runs in reverse order, the backup is deleted and the results are shown.
    ''' </summary>
    Public Sub EndExam(ByVal isTimeOut As Boolean)
        _Tick.Stop()
        ExamTimer.Pause()
        _CloseProject(isTimeOut, True)
        _App.CloseOffice(False)
        For i As Integer = _Quests.Count - 1 To 0 Step -1
            _Quests(i).AfterClose()
        Next
        If Not _RibbonVisible Then clsMos.setCmdbarDispStatus("Ribbon", False)
        If Not IsTask Then clsBackup.DeleteBackupXml()
        ResultForm = New fomResult
        ResultForm.ShowResult(Exam, ContainerList, ExamTimer)
        ResultForm.Show()
        Me.Close()
    End Sub

    Private Sub _WriteBackup()
        If IsTask Then Return
        Exam.UseTime = ExamTimer.UseTime
        Call New clsBackup().WriteBackupXml(Exam, ContainerList, ReviewModes.None, ContainerIndex)
    End Sub

    Private Sub _Tick_Tick(sender As Object, e As EventArgs) Handles _Tick.Tick
        lblTime.Text = ExamTimer.GetTimeString()
        If Not IsTask AndAlso ExamTimer.IsTimeOver Then
            EndExam(True)
            Return
        End If
        _TickCount += 1
        If _TickCount Mod 60 = 0 Then _WriteBackup()
    End Sub

    Private Sub btnPrev_Click(sender As Object, e As EventArgs) Handles btnPrev.Click
        MoveProject(ContainerIndex - 1)
    End Sub

    Private Sub btnNext_Click(sender As Object, e As EventArgs) Handles btnNext.Click
        MoveProject(ContainerIndex + 1)
    End Sub

    Private Sub btnEnd_Click(sender As Object, e As EventArgs) Handles btnEnd.Click
        If IsTask OrElse My.Forms.dlgMessage.ShowDialog("試験を終了しますか？", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            EndExam(False)
        End If
    End Sub
End Class
