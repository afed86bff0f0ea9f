Imports Microsoft.Win32

''' <summary>
''' The learner's Office settings set aside for an exam session and put back after it. The registry
''' keys the session touches are saved before each test and put back after it.
''' </summary>
Public Class SettingsTests
    Implements IDisposable
    ''' <summary>
    ''' Only these three trees under HKEY_CURRENT_USER are snapshotted, cleared and restored, and
    ''' only they are compared.
    ''' </summary>
    Private Shared ReadOnly _Roots As String() = {"Software\Microsoft\Office\16.0\Excel", "Software\Microsoft\Office\16.0\Common", "Software\Microsoft\Internet Explorer\TypedURLs"}
    ' StudyPath first: it points the desktop and application data into the tests' own folder.
    Private ReadOnly _Study As String = StudyPath()
    ''' <summary>
    ''' Parent of the chart templates folder. Dispose deletes it whole, together with the history
    ''' backup folder.
    ''' </summary>
    Private ReadOnly _TemplatesFolder As String = Path.GetDirectoryName(clsMos.GetTemplatesChartsFolderPath())
    ''' <summary>
    ''' xUnit makes a new instance for each test, so this is the registry as it stood before that
    ''' test ran.
    ''' </summary>
    Private ReadOnly _Saved As Dictionary(Of String, Tuple(Of Object, RegistryValueKind)) = _ReadRegistry()

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(_Study, True)
        For Each folder As String In {_TemplatesFolder, Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")}
            If Directory.Exists(folder) Then Directory.Delete(folder, True)
        Next
        ' The roots are emptied and then rebuilt from the snapshot. A "key|" entry holds Nothing
        ' and only recreates its key, so empty keys return too. A "key|name" entry splits into the
        ' key path and the value name and is written with its saved kind.
        _ClearRegistry()
        For Each v In _Saved
            Dim parts As String() = v.Key.Split("|"c)
            Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(parts(0))
                If v.Value IsNot Nothing Then key.SetValue(parts(1), v.Value.Item1, v.Value.Item2)
            End Using
        Next
    End Sub

    Private Shared Sub _ClearRegistry()
        For Each root As String In _Roots
            Registry.CurrentUser.DeleteSubKeyTree(root, False)
        Next
    End Sub

    ''' <summary>
    ''' "key|" for each key and "key|name" for each value under the roots.
    ''' </summary>
    Private Shared Function _ReadRegistry(Optional ByVal path As String = Nothing,
                                          Optional ByVal into As Dictionary(Of String, Tuple(Of Object, RegistryValueKind)) = Nothing) As Dictionary(Of String, Tuple(Of Object, RegistryValueKind))
        ' One dictionary is shared down the recursion. The top call walks the three roots, and
        ' each nested call walks one subkey path such as root\sub, adding its own entries.
        If into Is Nothing Then into = New Dictionary(Of String, Tuple(Of Object, RegistryValueKind))
        For Each p As String In If(path Is Nothing, _Roots, {path})
            Using key As RegistryKey = Registry.CurrentUser.OpenSubKey(p)
                ' OpenSubKey returns Nothing for a missing key, which then adds no entry, not even
                ' its marker.
                If key Is Nothing Then Continue For
                into(p & "|") = Nothing
                For Each name As String In key.GetValueNames()
                    into(p & "|" & name) = Tuple.Create(key.GetValue(name), key.GetValueKind(name))
                Next
                For Each subName As String In key.GetSubKeyNames()
                    _ReadRegistry(p & "\" & subName, into)
                Next
            End Using
        Next
        Return into
    End Function

    ''' <summary>
    ''' The values under the roots, but for the feature flags the session turns on and leaves on.
    ''' </summary>
    Private Shared Function _Values() As List(Of String)
        ' Key markers are dropped and paths lower-cased. Each value becomes path|name=data:kind,
        ' so a DWord Maximized of 1 ends in "|maximized=1:DWord". Sorting makes the comparison
        ' independent of enumeration order.
        Return _ReadRegistry().Where(Function(v) v.Value IsNot Nothing AndAlso v.Key.IndexOf("ExperimentConfigs", StringComparison.OrdinalIgnoreCase) < 0) _
            .Select(Function(v) v.Key.ToLowerInvariant() & "=" & CStr(v.Value.Item1) & ":" & v.Value.Item2.ToString()).OrderBy(Function(s) s).ToList()
    End Function

    Private Function _Files() As List(Of String)
        If Not Directory.Exists(_TemplatesFolder) Then Return New List(Of String)
        ' Each file becomes its full path, "=", then its text, sorted. A missing folder gives an
        ' empty list, which is what the unset case has before and after the session.
        Return Directory.GetFiles(_TemplatesFolder, "*", SearchOption.AllDirectories).Select(Function(f) f & "=" & File.ReadAllText(f)).OrderBy(Function(s) s).ToList()
    End Function

    ''' <summary>
    ''' Two tasks of one project, the first with an AfterClose of its own, run the hooks of a session in
    ''' the exam form's order, AfterClose in reverse. Set: the user's values; not set: none at all (no
    ''' Excel options key, no template folders).
    ''' </summary>
    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Sub ASessionLeavesTheUsersSettingsAsTheyWere(ByVal isSet As Boolean)
        ' Starts from empty roots, so the unset case really has no keys and the set case has only
        ' the values written below.
        _ClearRegistry()
        Dim chart As String = Path.Combine(clsMos.GetTemplatesChartsFolderPath(), "own.crtx")
        If isSet Then
            clsCommon.SetRegValue(clsMos.OfficeOptionsKey, "Maximized", 1, RegistryValueKind.DWord)
            clsCommon.SetRegValue(clsMos.OfficeOptionsKey, "Pos", "1,2,3,4", RegistryValueKind.String)
            clsCommon.SetRegValue(clsMos.OfficeOptionsKey, "DeveloperTools", 1, RegistryValueKind.DWord)
            clsCommon.SetRegValue(clsMos.OfficeOptionsKey, "CustomTopMargin", 1440, RegistryValueKind.DWord)
            clsCommon.SetRegValue(clsMos.OfficeSecurityKey, "VBAWarnings", 2, RegistryValueKind.DWord)
            clsCommon.SetRegValue(clsMos.OfficeSecurityKey, "AccessVBOM", 0, RegistryValueKind.DWord)
            clsCommon.SetRegValue(clsMos.OfficeErrorCheckingKey, "NumberAsText", 0, RegistryValueKind.DWord)
            clsCommon.SetRegValue("SOFTWARE\Microsoft\Office\16.0\Common\Toolbars\Excel", "QuickAccessToolbarStyle", 16, RegistryValueKind.DWord)
            clsCommon.SetRegValue("SOFTWARE\Microsoft\Office\16.0\Common", "EnableComingSoon", 0, RegistryValueKind.DWord)
            clsCommon.SetRegValue(clsMosBase.InternetExplorerKey & "\TypedURLs", "url1", "http://own.example/", RegistryValueKind.String)
            For Each folder As String In {clsMos.GetTemplatesChartsFolderPath(), clsMos.GetTemplatesDocumentThemesFolderPath(),
                                          clsMos.GetDocumentThemesThemeColorsPath(), clsMos.GetDocumentThemesThemeFontsPath()}
                Directory.CreateDirectory(folder)
                ' Each file's text is its folder's path, so files in different folders never
                ' compare alike.
                File.WriteAllText(Path.Combine(folder, "own.xml"), folder)
            Next
            File.WriteAllText(chart, "own")
        End If
        ' The snapshot is taken after the user's settings are in place and before any hook runs;
        ' the closing assertions compare against it.
        Dim values As List(Of String) = _Values()
        Dim files As List(Of String) = _Files()
        Dim exam As fomExam = MOS365.My.MyProject.Forms.fomExam
        ' Fixed before the tasks are made, since NewTask joins each task to this same default form
        ' instance.
        exam.timeStr = "20240101000000"

        Dim app As New clsExcelWindow
        Dim tasks As New List(Of clsOfficeQuest)
        For Each questNo As Short In {6, 7}
            Dim task As clsOfficeQuest = NewTask(app, New clsExamQuest With {.ExamNo = 1, .QuestNo = questNo})
            ' BeforeOpen runs before Office starts. The later hooks run once the workbook is open,
            ' each over both tasks in list order.
            task.BeforeOpen(False)
            tasks.Add(task)
        Next
        Assert.True(app.OpenOffice(False))
        Dim workbook As String = Path.Combine(_Study, "mogi1-project2.xlsx")
        ' An empty file under the second project's name is enough for OpenFile.
        File.WriteAllBytes(workbook, {})
        Assert.True(app.OpenFile(workbook))
        tasks.ForEach(Sub(t) t.AfterOpen(False))
        tasks.ForEach(Sub(t) t.AfterLoad(False))
        tasks.ForEach(Sub(t) t.BeforeProject(False))

        Try
            ' During the session, NumberAsText and AccessVBOM read 1 in both cases, and
            ' CustomTopMargin is gone. The toolbar style reads &H500, or &H510 when the user had
            ' 16: &H500 Or &H10 = &H510.
            Assert.Equal(1, clsCommon.GetRegValue(clsMos.OfficeErrorCheckingKey, "NumberAsText"))
            Assert.Equal(1, clsCommon.GetRegValue(clsMos.OfficeSecurityKey, "AccessVBOM"))
            Assert.Null(clsCommon.GetRegValue(clsMos.OfficeOptionsKey, "CustomTopMargin"))
            Assert.Equal(If(isSet, &H510, &H500), clsCommon.GetRegValue("SOFTWARE\Microsoft\Office\16.0\Common\Toolbars\Excel", "QuickAccessToolbarStyle"))
            ' Maximized reads 2 only when the user had set it; for an unset user, nothing is
            ' created.
            Assert.Equal(If(isSet, CObj(2), Nothing), clsCommon.GetRegValue(clsMos.OfficeOptionsKey, "Maximized"))
            ' Every file then in the template folders has AsideExtension just before the "=" that
            ' ends its path.
            Assert.All(_Files(), Sub(f) Assert.Contains(clsOfficeQuest.EscapeFile.AsideExtension & "=", f))
            ' What the learner and Excel change during the exam.
            clsCommon.SetRegValue(clsMos.OfficeOptionsKey, "CustomTopMargin", 720, RegistryValueKind.DWord)
            clsCommon.SetRegValue(clsMosBase.InternetExplorerKey & "\TypedURLs", "url1", "http://exam.example/", RegistryValueKind.String)
            If isSet Then File.WriteAllText(chart, "exam")
        Finally
            ' Runs in Finally, so the hooks restore the settings even when an assertion above
            ' fails. Office is closed before AfterClose, and the first task's AfterClose runs
            ' last.
            tasks.ForEach(Sub(t) t.BeforeClose())
            app.CloseFile()
            app.CloseOffice(False)
            For i As Integer = tasks.Count - 1 To 0 Step -1
                tasks(i).AfterClose()
            Next
        End Try

        ' The exam's top margin, typed URL and chart text must be gone. Every value the session
        ' changed must be back, except those under ExperimentConfigs.
        Assert.Equal(values, _Values())
        Assert.Equal(files, _Files())
    End Sub

End Class
