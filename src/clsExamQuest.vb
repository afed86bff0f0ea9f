''' <summary>
''' One task of an exam: which exam and task it is, its project, its text and its mark.
''' </summary>
Public Class clsExamQuest
    Public Property ExamNo As Short
    Public Property QuestNo As Short
    Public Property CategoryNo As Short
    Public Property Text As String = ""
    Public Property IsMarked As Boolean
    Public Property IsRight As Boolean
End Class
