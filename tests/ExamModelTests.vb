''' <summary>
''' The exam model: data files, the random exam and the backup of an exam in progress.
''' </summary>
Public Class ExamModelTests
    Private ReadOnly _Study As String = StudyPath()


    <Fact>
    Public Sub EveryExamLoadsFromItsDataFilesWithItsTaskClasses()
        ' Every exam number from 1 to ExamQty must load; the random exam number is tested
        ' separately.
        For examNo As Short = 1 To clsMosBase.ExamQty
            Dim exam As New clsExam
            Assert.True(exam.Load(examNo))
            ' Each exam holds 35 tasks numbered 1 to 35 in order.
            Assert.Equal(Enumerable.Range(1, 35), exam.Quests.Select(Function(q) CInt(q.QuestNo)))
            For Each container In exam.GetContainerList()
                ' Every project's source workbook must be present in that exam's data folder.
                Assert.True(File.Exists(clsMosBase.GetExamFilePath(examNo, container.SourceFileName)))
            Next
            For Each quest In exam.Quests
                Assert.NotEqual("", quest.Text)
                ' Assembly.GetType returns Nothing for an unknown name, so each task's class name
                ' must name a type in the program.
                Assert.NotNull(GetType(clsExam).Assembly.GetType(quest.ClassName))
            Next
        Next
        ' Extra files that some exams use, written as "exam/file"; Split yields the exam number
        ' and the file name.
        For Each side In {"2/会員名簿.txt", "3/uriage.txt", "4/売上.xml", "5/顧客.csv"}
            Dim parts = side.Split("/"c)
            Assert.True(File.Exists(Path.Combine(clsMosBase.GetResourcesFolderPath(CShort(parts(0))), parts(1))), side)
        Next
    End Sub

    <Fact>
    Public Sub RandomExamIsWholeProjectsFollowingAPattern()
        Dim exam As New clsExam
        Assert.True(exam.Load(clsMosBase.ExamRandomNo))
        Assert.True(exam.IsRandom)
        Dim containers = exam.GetContainerList()
        ' Maps each project size to how many projects have that size: projects of 6, 6 and 5 tasks
        ' give {6: 2, 5: 1}.
        Dim sizes = containers.GroupBy(Function(c) c.Quests.Count).ToDictionary(Function(g) g.Key, Function(g) g.Count())
        ' The sizes must equal one allowed pattern exactly, with the same number of distinct sizes
        ' and the same count for each.
        Assert.Contains(clsMos._RandomQuestPatterns, Function(p) p.Count = sizes.Count AndAlso p.All(Function(kv) sizes.ContainsKey(kv.Key) AndAlso sizes(kv.Key) = kv.Value))
        Assert.Equal(35, exam.Quests.Count)
        ' Flattening the projects in order gives back the exam's task list in the same order.
        Assert.Equal(exam.Quests, containers.SelectMany(Function(c) c.Quests))
        Assert.All(exam.Quests, Sub(q) Assert.NotEqual("", q.Text))
    End Sub

    <Theory>
    <InlineData(CShort(3))>
    <InlineData(CShort(99))>
    Public Sub BackupGivesBackTheExamInProgress(examNo As Short)
        ' Clears any backup left by an earlier run, so the read below can only see this one.
        clsBackup.DeleteBackupXml()
        Dim exam As New clsExam
        Assert.True(exam.Load(examNo))
        exam.timeStr = "20240102030405"
        ' An elapsed time of 1234 seconds, that is 20 minutes 34 seconds.
        exam.UseTime = New DateTime(1234 * TimeSpan.TicksPerSecond)
        ' One task is marked and right, one only marked, and the rest untouched, so each flag must
        ' survive for each task.
        exam.Quests(1).IsMarked = True
        exam.Quests(1).IsRight = True
        exam.Quests(2).IsMarked = True
        Dim containers = exam.GetContainerList()
        ' Saved with container index 2 and no review mode; both are read back below.
        Assert.True(New clsBackup().WriteBackupXml(exam, containers, fomExam.ReviewModes.None, 2))

        Dim backup As New clsBackup
        Dim restored = backup.ReadBackupXml()
        Dim restoredContainers = backup.ReadBackupContainerListXml(restored)
        Assert.Equal(examNo, restored.ExamNo)
        Assert.Equal(exam.IsRandom, backup.ReadBackupRandomModeXml())
        Assert.Equal(2, backup.ReadBackupQuestContainerIndexXml())
        Assert.Equal(fomExam.ReviewModes.None, backup.ReadBackupReviewModeXml())
        Assert.Equal(exam.timeStr, restored.timeStr)
        Assert.Equal(exam.UseTime, restored.UseTime)
        Assert.Equal(exam.Quests.Select(Function(q) (q.ClassName, q.Text, q.IsMarked, q.IsRight)),
                     restored.Quests.Select(Function(q) (q.ClassName, q.Text, q.IsMarked, q.IsRight)))
        Assert.Equal(containers.Select(Function(c) (c.ExamNo, c.CategoryNo, c.SourceFileName)),
                     restoredContainers.Select(Function(c) (c.ExamNo, c.CategoryNo, c.SourceFileName)))
        ' The restored projects must hold the restored exam's tasks, in the same order.
        Assert.Equal(restored.Quests, restoredContainers.SelectMany(Function(c) c.Quests))
        clsBackup.DeleteBackupXml()
    End Sub

End Class
