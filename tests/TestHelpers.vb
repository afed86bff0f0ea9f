Imports Excel = Microsoft.Office.Interop.Excel

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the tests share: a desktop and application data folder of their own (so the learner's are
''' untouched), the answer to the program's message dialogs, and the marking of one task.
''' </summary>
Friend Module TestHelpers
    Friend ReadOnly Home As String = Path.Combine(Path.GetTempPath(), "MOS365.Tests." & Guid.NewGuid().ToString("N"))

    Sub New()
        Environment.SetEnvironmentVariable("XDG_DESKTOP_DIR", Path.Combine(Home, "Desktop"))
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Home, "AppData"))
    End Sub

    ''' <summary>
    ''' The study folder on the test desktop, made when missing.
    ''' </summary>
    Function StudyPath() As String
        Dim folder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    ''' <summary>
    ''' A worksheet named name, added after the workbook's last sheet.
    ''' </summary>
    Function AddSheet(ByVal wb As Excel.Workbook, ByVal name As String) As Excel.Worksheet
        Dim ws As Excel.Worksheet = If(wb.Sheets.Count = 0, wb.Sheets.Add(), wb.Sheets.Add(After:=wb.Sheets(wb.Sheets.Count)))
        ws.Name = name
        Return ws
    End Function

    ''' <summary>
    ''' A small workbook file of the given parts (name, text, name, text ...), for the tasks that read
    ''' the saved workbook's XML.
    ''' </summary>
    Function Xlsx(ByVal ParamArray parts As String()) As String
        Directory.CreateDirectory(Home)
        Dim file As String = Path.Combine(Home, Guid.NewGuid().ToString("N") & ".xlsx")
        Using zip As New Ionic.Zip.ZipFile
            For i As Integer = 0 To parts.Length - 1 Step 2
                zip.AddEntry(parts(i), parts(i + 1), Text.Encoding.UTF8)
            Next
            zip.Save(file)
        End Using
        Return file
    End Function

    ''' <summary>
    ''' Answers the program's message dialogs as they open, and returns their texts.
    ''' </summary>
    Function AnswerMessages(ByVal action As Action, Optional ByVal answer As DialogResult = DialogResult.OK) As List(Of String)
        Dim texts As New List(Of String)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   Dim dlg As dlgMessage = MOS365.My.MyProject.Forms.dlgMessage
                                   If dlg.Visible Then
                                       texts.Add(dlg.MessageText)
                                       dlg.DialogResult = answer
                                   End If
                               End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Stop()
            timer.Dispose()
        End Try
        Return texts
    End Function

    ''' <summary>
    ''' Marks task questNo of exam examNo as the program does: the task object made from its class name
    ''' and joined to an Excel window whose workbook, opened from the study folder (as fileName, from
    ''' sourceFile when given, else an empty file), stage fills first. True when marked right.
    ''' </summary>
    Function MarkTask(ByVal examNo As Short, ByVal questNo As Short, ByVal stage As Action(Of Excel.Workbook),
                      Optional ByVal fileName As String = Nothing, Optional ByVal sourceFile As String = Nothing) As Boolean
        Dim quest As New clsExamQuest With {.ExamNo = examNo, .QuestNo = questNo}
        Dim path As String = IO.Path.Combine(StudyPath(), If(fileName, String.Format("mogi{0}-{1:D2}.xlsx", examNo, questNo)))
        If sourceFile IsNot Nothing Then
            File.Copy(sourceFile, path, True)
        ElseIf Not File.Exists(path) Then
            File.WriteAllBytes(path, {})
        End If
        Dim app As New clsExcelWindow
        app.OpenOffice()
        app.OpenFile(path)
        stage(app.App.ActiveWorkbook)
        NewTask(app, quest).SetMark(False)
        app.CloseOffice()
        Return quest.IsMarked AndAlso quest.IsRight
    End Function

    ''' <summary>
    ''' The task object of quest, made from its class name and joined to app, the exam form and the
    ''' study folder, as the exam form makes it.
    ''' </summary>
    Function NewTask(ByVal app As clsOfficeWindow, ByVal quest As clsExamQuest) As clsOfficeQuest
        Dim task As clsOfficeQuest = CType(Activator.CreateInstance(GetType(clsMos).Assembly.GetType(quest.ClassName, True)), clsOfficeQuest)
        task.Init(app, MOS365.My.MyProject.Forms.fomExam, quest, StudyPath())
        Return task
    End Function
End Module
