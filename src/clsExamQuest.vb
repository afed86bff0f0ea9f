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

    ''' <summary>
    ''' 採点クラス名（例: MOS365.Q1_06）
    ''' </summary>
    Public ReadOnly Property ClassName As String
        Get
            Return String.Format("MOS365.Q{0}_{1:00}", ExamNo, QuestNo)
        End Get
    End Property
End Class
