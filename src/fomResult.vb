''' <summary>
''' The results: each task right or wrong, the score and the time used, and their print.
''' </summary>
Public Class fomResult
    Inherits Form

    Friend lblScore As New Label With {.Dock = DockStyle.Top, .Height = 24}
    Friend lblTime As New Label With {.Dock = DockStyle.Top, .Height = 24}
    Friend lvwResult As New ListView With {.Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True}
    Friend WithEvents btnPrint As New Button With {.Text = "印刷", .Dock = DockStyle.Bottom}

    Public Sub New()
        Me.Text = clsMos.AppConstName
        Me.Icon = clsMosBase.GetMainIcon()
        Me.ClientSize = New Size(620, 860)
        lvwResult.Columns.Add("プロジェクト", 120)
        lvwResult.Columns.Add("タスク", 200)
        lvwResult.Columns.Add("結果", 100)
        ' Controls dock in reverse order, so the button takes the bottom, the score sits above the
        ' time and the list fills the rest.
        Me.Controls.AddRange({lvwResult, lblTime, lblScore, btnPrint})
    End Sub

    Public Sub ShowResult(ByVal exam As clsExam, ByVal containerList As List(Of clsExamQuestContainer), ByVal timer As clsExamTimer)
        Dim total As Integer = 0
        Dim right As Integer = 0
        lvwResult.Items.Clear()
        For i As Integer = 0 To containerList.Count - 1
            For Each quest As clsExamQuest In containerList(i).Quests
                ' A task counts as right only if it was marked and judged right; an unmarked task
                ' shows × but still counts toward the total.
                Dim isRight As Boolean = quest.IsMarked AndAlso quest.IsRight
                ' The project column is the container's 1-based position, so the third container's
                ' tasks show "3".
                lvwResult.Items.Add(New ListViewItem({CStr(i + 1), String.Format("模擬試験{0} タスク{1}", quest.ExamNo, quest.QuestNo), If(isRight, "○", "×")}))
                total += 1
                If isRight Then right += 1
            Next
        Next
        ' With 3 right out of 5 tasks, this reads "得点: 3 / 5".
        lblScore.Text = String.Format("得点: {0} / {1}", right, total)
        lblTime.Text = "時間: " & timer.GetResultTimeString()
    End Sub

    Private Sub btnPrint_Click(sender As Object, e As EventArgs) Handles btnPrint.Click
        ' With no printer set, a notice is shown and nothing is printed.
        If Not clsPrint.IsSetPrinter Then
            My.Forms.dlgMessage.ShowDialog("プリンターが設定されていません。", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        Call New clsPrint().PrintControl(Me)
    End Sub
End Class
