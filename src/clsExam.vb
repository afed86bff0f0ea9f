''' <summary>
''' 試験：試験番号（1～5、ランダムは99）、出題順の問題、開始日時と経過時間。
''' data\&lt;n&gt;\category.xml がプロジェクト（問題の範囲と元のブック）を、text.xml が問題文を持つ。
''' </summary>
Public Class clsExam
    ''' <summary>
    ''' Holds 1 to 5 for a fixed exam or clsMosBase.ExamRandomNo for the random one, and IsRandom is
    ''' always derived from it, both in Load and in SetResultQuestList.
    ''' </summary>
    Public Property ExamNo As Short
    Public Property IsRandom As Boolean
    Public Property Quests As New List(Of clsExamQuest)
    Public Property timeStr As String = Nothing
    ''' <summary>
    ''' Elapsed time kept as a DateTime so that its Ticks round-trip through the useTime attribute;
    ''' for example, 90 seconds is 900000000 ticks.
    ''' </summary>
    Public Property UseTime As DateTime

    ''' <summary>
    ''' Only Load assigns this list, so GetContainerList returns Nothing before the first Load and
    ''' keeps the old list after SetResultQuestList.
    ''' </summary>
    Private _Containers As List(Of clsExamQuestContainer) = Nothing
    Private Shared ReadOnly _Random As New Random

    ''' <summary>
    ''' 試験を読み込む。99はランダム試験：試験1～5のプロジェクトを丸ごと
    ''' clsMos._RandomQuestPatterns のどれか（問題数→プロジェクト数）に合わせて選ぶ。
    ''' </summary>
    ''' <returns>成功の場合True</returns>
    Public Function Load(ByVal examNo As Short) As Boolean
        ' Every exam's text.xml is loaded, even for a fixed exam, because SetQuestXml indexes
        ' these roots by each quest's ExamNo - 1. An unreadable file gives a Nothing root, and
        ' Load fails only when a quest of that exam needs it.
        Dim roots As New List(Of XmlNode)
        Try
            For idx As Short = 1 To clsMosBase.ExamQty
                roots.Add(clsXml.GetRootNode(clsXml.LoadXml(clsMosBase.GetExamTextFilePath(idx), False)))
            Next
            ' Me is needed because the parameter of the same name hides the property.
            Me.ExamNo = examNo
            IsRandom = (examNo = clsMosBase.ExamRandomNo)
            If IsRandom Then
                Dim all As New List(Of clsExamQuestContainer)
                For idx As Short = 1 To clsMosBase.ExamQty
                    all.AddRange(_LoadContainers(idx))
                Next
                ' One pattern is drawn with equal chance. For {5: 3, 6: 2}, three five-task
                ' projects and two six-task projects are drawn from all exams. If fewer such
                ' projects exist, Take returns fewer without error.
                Dim pattern As Dictionary(Of Integer, Integer) = clsMos._RandomQuestPatterns(_Random.Next(clsMos._RandomQuestPatterns.Count))
                _Containers = New List(Of clsExamQuestContainer)
                For Each kv As KeyValuePair(Of Integer, Integer) In pattern
                    ' Ordering by a fresh random key shuffles the matching projects, so Take keeps
                    ' a random subset.
                    _Containers.AddRange(all.Where(Function(c) c.Quests.Count = kv.Key).OrderBy(Function(c) _Random.Next()).Take(kv.Value))
                Next
                ' Shuffled again so that the projects are not grouped by task count.
                _Containers = _Containers.OrderBy(Function(c) _Random.Next()).ToList()
            Else
                _Containers = _LoadContainers(examNo)
            End If
            ' Flattened in project order. The quest objects are shared with _Containers, so a mark
            ' set through either one shows in both.
            Quests = _Containers.SelectMany(Function(c) c.Quests).ToList()
            ' A missing category.xml or attribute throws and makes this False, but ExamNo,
            ' IsRandom, _Containers and Quests may already have changed.
            Return SetQuestXml(roots, Nothing)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' 読み込んだ試験の出題順のプロジェクト。問題は Quests と同じオブジェクト。
    ''' （バックアップからの再開では clsBackup.ReadBackupContainerListXml が同じものを返す）
    ''' </summary>
    Public Function GetContainerList() As List(Of clsExamQuestContainer)
        Return _Containers
    End Function

    ''' <summary>
    ''' exam ノードから試験番号、ランダムフラグ、開始日時、経過時間と問題ごとの結果を復元する
    ''' </summary>
    Public Function SetResultQuestList(ByVal examNode As XmlNode) As Boolean
        Try
            ' A missing no, exam, category, marked or right attribute throws and returns False.
            ' timeStr and useTime are optional; a missing useTime gives DateTime.MinValue.
            ExamNo = CShort(examNode.Attributes("no").Value)
            IsRandom = (ExamNo = clsMosBase.ExamRandomNo)
            timeStr = examNode.Attributes("timeStr")?.Value
            UseTime = New DateTime(CLng(If(examNode.Attributes("useTime")?.Value, "0")))
            ' The list is replaced before the loop, so a failure partway through leaves a partial
            ' list. Text stays "" until SetQuestXml or SetExamXml runs.
            Quests = New List(Of clsExamQuest)
            For Each node As XmlNode In examNode.SelectNodes("quest")
                Quests.Add(New clsExamQuest With {
                    .ExamNo = CShort(node.Attributes("exam").Value),
                    .QuestNo = CShort(node.Attributes("no").Value),
                    .CategoryNo = CShort(node.Attributes("category").Value),
                    .IsMarked = CBool(node.Attributes("marked").Value),
                    .IsRight = CBool(node.Attributes("right").Value)})
            Next
        Catch ex As Exception
            Return False
        End Try
        ' An exam node with no quest children counts as a failure.
        Return Quests.Count > 0
    End Function

    ''' <summary>
    ''' 問題文を各問題の試験の text.xml（questRoots(試験番号 - 1)）から設定する
    ''' </summary>
    Public Function SetQuestXml(ByVal questRoots As List(Of XmlNode), ByVal examNode As XmlNode) As Boolean
        ' An exam number outside the list's range throws here and is not caught. The first quest
        ' without text stops the loop, and earlier quests keep the text they were given.
        For Each quest As clsExamQuest In Quests
            If Not _SetText(quest, questRoots(quest.ExamNo - 1)) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' ランダム以外の試験の問題文をその試験の text.xml から設定する
    ''' </summary>
    Public Function SetExamXml(ByVal examRoot As XmlNode) As Boolean
        ' Every quest is looked up in one root, whatever its ExamNo, so this fits only when all
        ' quests come from that exam.
        For Each quest As clsExamQuest In Quests
            If Not _SetText(quest, examRoot) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' exam ノードを生成する。isBackup の場合は再開用に開始日時と経過時間も書く。
    ''' </summary>
    Public Function GetResultXml(ByVal doc As XmlDocument, ByVal isBackup As Boolean) As XmlElement
        ' No random flag is written, because IsRandom is rebuilt from no when the node is read.
        Dim examNode As XmlElement = doc.CreateElement("exam")
        examNode.SetAttribute("no", CStr(ExamNo))
        If isBackup Then
            If Not IsNothing(timeStr) Then examNode.SetAttribute("timeStr", timeStr)
            examNode.SetAttribute("useTime", CStr(UseTime.Ticks))
        End If
        For Each quest As clsExamQuest In Quests
            Dim node As XmlElement = doc.CreateElement("quest")
            node.SetAttribute("exam", CStr(quest.ExamNo))
            node.SetAttribute("no", CStr(quest.QuestNo))
            node.SetAttribute("category", CStr(quest.CategoryNo))
            ' CStr gives "True" or "False", which CBool in SetResultQuestList reads back.
            node.SetAttribute("marked", CStr(quest.IsMarked))
            node.SetAttribute("right", CStr(quest.IsRight))
            examNode.AppendChild(node)
        Next
        Return examNode
    End Function

    ''' <summary>
    ''' category.xml のプロジェクト（category: no, file, first～last の問題）を読み込む
    ''' </summary>
    Private Shared Function _LoadContainers(ByVal examNo As Short) As List(Of clsExamQuestContainer)
        Dim list As New List(Of clsExamQuestContainer)
        ' A missing file gives a Nothing root, and SelectNodes below then throws to the caller.
        Dim root As XmlNode = clsXml.GetRootNode(clsXml.LoadXml(clsMosBase.GetExamCategoryFilePath(examNo), False))
        For Each node As XmlNode In root.SelectNodes("category")
            Dim container As New clsExamQuestContainer With {.ExamNo = examNo,
                .CategoryNo = CShort(node.Attributes("no").Value), .SourceFileName = node.Attributes("file").Value}
            ' The range is inclusive: first=3 and last=6 give tasks 3, 4, 5 and 6. If first is
            ' greater than last, the project has no tasks.
            For questNo As Short = CShort(node.Attributes("first").Value) To CShort(node.Attributes("last").Value)
                ' CategoryNo is copied onto each quest so that clsExamQuestContainer.SetQuestXml
                ' can regroup the quests by ExamNo and CategoryNo.
                container.Quests.Add(New clsExamQuest With {.ExamNo = examNo, .QuestNo = questNo, .CategoryNo = container.CategoryNo})
            Next
            list.Add(container)
        Next
        Return list
    End Function

    Private Shared Function _SetText(ByVal quest As clsExamQuest, ByVal root As XmlNode) As Boolean
        If IsNothing(root) Then Return False
        ' The number is formatted without padding, so task 6 matches no='6' but not no='06'.
        Dim node As XmlNode = root.SelectSingleNode(String.Format("quest[@no='{0}']", quest.QuestNo))
        If IsNothing(node) Then Return False
        ' InnerText joins all descendant text and drops the markup.
        quest.Text = node.InnerText
        Return True
    End Function

End Class
