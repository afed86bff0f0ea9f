''' <summary>
''' The menu, the program's main form: an exam (1 to 5 or the random exam) or one task for practice,
''' and the resume of an interrupted exam.
''' </summary>
Public Class fomStartMenu
    Inherits Form

    Public Exam As clsExam
    Public StudyFolder As New clsMosBase.clsStudyFolder

    Friend lstExam As New ListBox With {.Dock = DockStyle.Top, .Height = 110}
    Friend cmbTask As New ComboBox With {.Dock = DockStyle.Top, .DropDownStyle = ComboBoxStyle.DropDownList}
    Friend WithEvents btnExam As New Button With {.Text = "試験開始", .Dock = DockStyle.Top}
    Friend WithEvents btnTask As New Button With {.Text = "タスク練習", .Dock = DockStyle.Top}

    Public Sub New()
        Me.Text = clsMos.AppConstName
        Me.Icon = clsMosBase.GetMainIcon()
        Me.ClientSize = New Size(320, 220)
        For examNo As Integer = 1 To clsMosBase.ExamQty
            lstExam.Items.Add(String.Format("模擬試験{0}", examNo))
        Next
        lstExam.Items.Add("ランダム試験")
        cmbTask.Items.Add("")
        For questNo As Integer = 1 To 35
            cmbTask.Items.Add(String.Format("タスク{0}", questNo))
        Next
        Me.Controls.AddRange({btnTask, cmbTask, btnExam, lstExam})
    End Sub

    ''' <summary>
    ''' The exam number chosen in the list: 1 to 5, ExamRandomNo, or 0 when nothing is chosen.
    ''' </summary>
    Private ReadOnly Property _SelectedExamNo As Short
        Get
            If lstExam.SelectedIndex < 0 Then Return 0
            If lstExam.SelectedIndex >= clsMosBase.ExamQty Then Return clsMosBase.ExamRandomNo
            Return CShort(lstExam.SelectedIndex + 1)
        End Get
    End Property

    Protected Overrides Sub OnShown(e As EventArgs)
        MyBase.OnShown(e)
        If clsBackup.IsExist Then
            If My.Forms.dlgMessage.ShowDialog("中断した試験があります。再開しますか？", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                ResumeExam()
            Else
                clsBackup.DeleteBackupXml()
            End If
        End If
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        StudyFolder.Close()
        MyBase.OnFormClosed(e)
    End Sub

    Private Sub btnExam_Click(sender As Object, e As EventArgs) Handles btnExam.Click
        If _SelectedExamNo = 0 Then
            My.Forms.dlgMessage.ShowDialog("試験を選択してください。", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If
        StartExam(_SelectedExamNo)
    End Sub

    Private Sub btnTask_Click(sender As Object, e As EventArgs) Handles btnTask.Click
        If _SelectedExamNo = 0 OrElse _SelectedExamNo = clsMosBase.ExamRandomNo OrElse cmbTask.SelectedIndex < 1 Then
            My.Forms.dlgMessage.ShowDialog("模擬試験とタスクを選択してください。", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If
        StartTask(_SelectedExamNo, CShort(cmbTask.SelectedIndex))
    End Sub

    ''' <summary>
    ''' Starts exam examNo (1 to 5, or ExamRandomNo) at its first project.
    ''' </summary>
    Public Function StartExam(ByVal examNo As Short) As Boolean
        Dim newExam As New clsExam
        If Not newExam.Load(examNo) OrElse Not _OpenEmptyStudyFolder() Then Return False
        Exam = newExam
        _ShowExam(Sub(frm) frm.StartExam(Exam, Exam.GetContainerList(), 0, StudyFolder.Path, False))
        Return True
    End Function

    ''' <summary>
    ''' Opens task questNo of exam examNo on its own, for practice.
    ''' </summary>
    Public Function StartTask(ByVal examNo As Short, ByVal questNo As Short) As Boolean
        Dim newExam As New clsExam
        If Not newExam.Load(examNo) OrElse Not _OpenEmptyStudyFolder() Then Return False
        Dim quest As clsExamQuest = newExam.Quests.Find(Function(q) q.QuestNo = questNo)
        If quest Is Nothing Then Return False
        Exam = newExam
        _ShowExam(Sub(frm) frm.StartTask(Exam, quest, StudyFolder.Path))
        Return True
    End Function

    ''' <summary>
    ''' Carries on the exam kept in backup.xml, at the project where it stopped, with the time it had used.
    ''' </summary>
    Public Function ResumeExam() As Boolean
        Dim backup As New clsBackup
        Dim backupExam As clsExam = backup.ReadBackupXml()
        Dim containerList As List(Of clsExamQuestContainer) = Nothing
        Try
            If backupExam IsNot Nothing Then containerList = backup.ReadBackupContainerListXml(backupExam)
        Catch ex As NullReferenceException
        End Try
        If containerList Is Nothing OrElse containerList.Count = 0 Then
            My.Forms.dlgMessage.ShowDialog("中断した試験を再開できませんでした。", MessageBoxButtons.OK, MessageBoxIcon.Error)
            clsBackup.DeleteBackupXml()
            Return False
        End If
        Dim index As Integer = backup.ReadBackupQuestContainerIndexXml()
        If Not StudyFolder.Open() Then Return False
        Exam = backupExam
        _ShowExam(Sub(frm) frm.StartExam(Exam, containerList, index, StudyFolder.Path, True))
        Return True
    End Function

    ''' <summary>
    ''' Opens the study folder for a new exam or task, emptied of an earlier one's files.
    ''' </summary>
    Private Function _OpenEmptyStudyFolder() As Boolean
        Return StudyFolder.Open() AndAlso StudyFolder.Clear()
    End Function

    Private Sub _ShowExam(ByVal start As Action(Of fomExam))
        Dim frm As fomExam = My.Forms.fomExam
        AddHandler frm.FormClosed, Sub() Me.Show()
        Me.Hide()
        start(frm)
    End Sub
End Class
