''' <summary>
''' The textbook question asked at start: the program goes on to the menu only when it is answered right.
''' </summary>
Public Class dlgAuth
    Inherits Form

    ' {question, hidden answer}
    Private _Quest As List(Of String)
    Friend lblQuestion As New Label With {.Dock = DockStyle.Top, .Height = 60}
    Friend txtAnswer As New TextBox With {.Dock = DockStyle.Top}
    Friend WithEvents btnOK As New Button With {.Text = "OK", .Dock = DockStyle.Bottom}

    Public Sub New()
        Me.Text = clsMos.AppConstName
        Me.Icon = clsMosBase.GetMainIcon()
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.ClientSize = New Size(420, 120)
        ' Docking is laid out from the last control in the collection back to the first, so the
        ' label takes the top edge and the answer box sits under it.
        Me.Controls.AddRange({txtAnswer, lblQuestion, btnOK})
        Me.AcceptButton = btnOK
        ' Only the first entry of the returned list is used: index 0 is shown and index 1 is
        ' checked against.
        _Quest = New clsAuthQuestion().getAuthQuest()(0)
        lblQuestion.Text = _Quest(0)
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' A blank answer leaves DialogResult unset, so the dialog stays open for another try.
        If txtAnswer.Text.Trim() = "" Then
            My.Forms.dlgMessage.ShowDialog("答えを入力してください。", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If
        If clsAuthAnswerCheck.IsRight(_Quest(1), txtAnswer.Text.Trim()) Then
            ' Setting DialogResult closes the modal form and returns this value to the ShowDialog
            ' caller.
            Me.DialogResult = DialogResult.OK
        Else
            My.Forms.dlgMessage.ShowDialog("答えが正しくありません。プログラムを終了します。", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' Abort also closes the form, so a wrong answer gets no second try.
            Me.DialogResult = DialogResult.Abort
        End If
    End Sub
End Class
