''' <summary>
''' Checks the program's first screens: the question dialog shows one of the questions from
''' clsAuthQuestion. It refuses an empty answer with one message and stays open. After the wrong
''' answer "ABC" it shows one message and sets Abort. The start menu opens titled with the program's
''' name and has an icon.
''' </summary>
Public Class StartTests
    Private ReadOnly _Study As String = StudyPath()

    <Fact>
    Sub TheTextbookQuestionIsAskedAndEveryAnswerRefused()
        Using dlg As New dlgAuth
            dlg.Show()
            Dim questions = New clsAuthQuestion().getAuthQuest().Select(Function(q) q(0))
            Assert.Contains(dlg.lblQuestion.Text, questions)

            Dim texts = AnswerMessages(Sub() dlg.btnOK.PerformClick())
            Assert.Equal({"答えを入力してください。"}, texts)
            Assert.Equal(DialogResult.None, dlg.DialogResult)

            dlg.txtAnswer.Text = "ABC"
            texts = AnswerMessages(Sub() dlg.btnOK.PerformClick())
            Assert.Single(texts)
            Assert.Equal(DialogResult.Abort, dlg.DialogResult)
        End Using
    End Sub

    <Fact>
    Sub TheMenuOpensWithTheProgramsNameAndIcon()
        Dim menu As fomStartMenu = MOS365.My.MyProject.Forms.fomStartMenu
        menu.Show()
        Assert.Equal(clsMos.AppConstName, menu.Text)
        Assert.NotNull(menu.Icon)
        menu.Close()
    End Sub
End Class
