''' <summary>
''' The menu: the program's main form.
''' </summary>
Public Class fomStartMenu
    Inherits Form

    Public Exam As clsExam

    Public Sub New()
        Me.Text = clsMos.AppConstName
        Me.Icon = clsMosBase.GetMainIcon()
    End Sub
End Class
