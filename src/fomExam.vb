''' <summary>
''' The exam form: the current project's task texts, the countdown and the moves between projects.
''' </summary>
Public Class fomExam
    Inherits Form

    Public Enum ReviewModes
        None = 0
    End Enum

    Public ExamEnd As Boolean = False
    Public timeStr As String = Nothing

    Public Sub New()
        Me.Text = clsMos.AppConstName
        Me.Icon = clsMosBase.GetMainIcon()
    End Sub
End Class
