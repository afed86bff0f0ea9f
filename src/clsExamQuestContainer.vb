''' <summary>
''' 問題データコンテナー：1つのプロジェクト（出題元の試験、プロジェクト番号、元のブック、その問題）
''' </summary>
Public Class clsExamQuestContainer
    Public Property ExamNo As Short
    Public Property CategoryNo As Short
    Public Property SourceFileName As String = ""
    Public Property Quests As New List(Of clsExamQuest)

    ''' <summary>
    ''' バックアップの container ノードから復元する。問題は exam.Quests の同じオブジェクトを使う。
    ''' </summary>
    ''' <returns>成功の場合True</returns>
    Public Function SetQuestXml(ByVal exam As clsExam, ByVal node As XmlNode) As Boolean
        Try
            ExamNo = CShort(node.Attributes("exam").Value)
            CategoryNo = CShort(node.Attributes("category").Value)
            SourceFileName = node.Attributes("file").Value
            ' The list holds the same objects as exam.Quests, in exam order, so the exam must be
            ' restored first. If no quest matches, the method returns False.
            Quests = exam.Quests.Where(Function(q) q.ExamNo = ExamNo AndAlso q.CategoryNo = CategoryNo).ToList()
        Catch ex As Exception
            Return False
        End Try
        Return Quests.Count > 0
    End Function

    ''' <summary>
    ''' バックアップ用の container ノードを生成する
    ''' </summary>
    Public Function GetResultXml(ByVal doc As XmlDocument) As XmlElement
        ' No quest children are written, because SetQuestXml rebuilds them from the exam.
        Dim node As XmlElement = doc.CreateElement("container")
        node.SetAttribute("exam", CStr(ExamNo))
        node.SetAttribute("category", CStr(CategoryNo))
        node.SetAttribute("file", SourceFileName)
        Return node
    End Function
End Class
