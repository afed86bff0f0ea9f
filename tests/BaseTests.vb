Imports Microsoft.Win32

''' <summary>
''' The study folder, the registry escapes and the file helpers. The desktop and application data
''' folders point into a temporary folder, emptied after each test, so the real ones are untouched.
''' </summary>
Public Class BaseTests
    Implements IDisposable
    ''' <summary>
    ''' Temporary home folder that the desktop and application data folders point into; each test's
    ''' folders are created under it and removed by Dispose.
    ''' </summary>
    Private Shared ReadOnly _Home As String = TestHelpers.Home
    ''' <summary>
    ''' Subkey under HKEY_CURRENT_USER that only the registry test uses; its Finally deletes it, so
    ''' each run starts without it.
    ''' </summary>
    Private Const _TestKey As String = "Software\MOS365.Tests"

    ''' <summary>
    ''' xUnit creates a new instance for each test and disposes it afterwards, so this runs after
    ''' every test. When the home folder is missing, the empty array leaves the loop with nothing to
    ''' do.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' The history folder under AppData stays: the program makes it once, when its paths are first read.
        For Each folder As String In If(Directory.Exists(_Home), Directory.GetDirectories(_Home), {})
            If Path.GetFileName(folder) <> "AppData" Then Directory.Delete(folder, True)
        Next
    End Sub

    <Fact>
    Public Sub StudyFolderIsMovedAsideAndPutBack()
        ' The learner's own work sits in a course folder on the desktop, and the study folder must
        ' not mix with it.
        Dim documents As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), "VELROVIK Shuppan Documents")
        Dim own As String = Path.Combine(documents, "MOS 365-Excel(2)", "own.xlsx")
        Directory.CreateDirectory(Path.GetDirectoryName(own))
        File.WriteAllText(own, "learner")

        ' Open must move the learner's folder aside and hand back an empty study path. Close must
        ' drop the exam file and bring the learner's file back unchanged.
        Dim study As New clsMosBase.clsStudyFolder
        Assert.True(study.Open())
        Assert.False(File.Exists(own))
        Assert.Empty(Directory.GetFileSystemEntries(study.Path))
        File.WriteAllText(Path.Combine(study.Path, "mogi1-project1.xlsx"), "exam")

        Assert.True(study.Close())
        ' Only own.xlsx remains, so the exam file written into the study folder did not survive
        ' Close.
        Assert.Equal({own}, Directory.GetFiles(Path.GetDirectoryName(own)))
        Assert.Equal("learner", File.ReadAllText(own))
        ' No backup copy of the documents folder is left once the original is back.
        Assert.False(Directory.Exists(documents & "_BACKUP"))
    End Sub

    <Fact>
    Public Sub RegistryValueIsPutBackOrRemoved()
        Try
            ' Escape records 5 for "Existing". For "Absent" it records that the value did not
            ' exist.
            clsCommon.SetRegValue(_TestKey, "Existing", 5, RegistryValueKind.DWord)
            Dim existing As New clsCommon.EscapeRegValue
            Dim absent As New clsCommon.EscapeRegValue
            existing.Escape(_TestKey, "Existing", RegistryValueKind.DWord)
            absent.Escape(_TestKey, "Absent", RegistryValueKind.DWord)
            ' True is stored as DWORD 1 and the string "1282" as the number 1282, as the next two
            ' asserts check.
            clsCommon.SetRegValue(_TestKey, "Existing", True, RegistryValueKind.DWord)
            clsCommon.SetRegValue(_TestKey, "Absent", "1282", RegistryValueKind.DWord)
            Assert.Equal(1, clsCommon.GetRegValue(_TestKey, "Existing"))
            Assert.Equal(1282, clsCommon.GetRegValue(_TestKey, "Absent"))

            ' Passing the escape objects back as values restores them: "Existing" returns to 5,
            ' and "Absent", which never existed before, is deleted.
            clsCommon.SetRegValue(_TestKey, "Existing", existing, RegistryValueKind.DWord)
            clsCommon.SetRegValue(_TestKey, "Absent", absent, RegistryValueKind.DWord)
            Assert.Equal(5, clsCommon.GetRegValue(_TestKey, "Existing"))
            Assert.Null(clsCommon.GetRegValue(_TestKey, "Absent"))
        Finally
            ' With False, DeleteSubKeyTree does not throw when the key is already gone.
            Registry.CurrentUser.DeleteSubKeyTree(_TestKey, False)
        End Try
    End Sub

    <Fact>
    Public Sub TypedUrlsAreSetAsideAndRestored()
        Dim key As String = clsMosBase.InternetExplorerKey & "\TypedURLs"
        ' Saves the machine's real typed URLs first, so the Finally block can put them back
        ' whatever happens.
        Dim before As New clsOfficeQuest.InternetExplorerTypedURLs
        before.Escape(False)
        Try
            clsCommon.SetRegValue(key, "url1", "http://one.example/", RegistryValueKind.String)
            Dim urls As New clsOfficeQuest.InternetExplorerTypedURLs
            ' Escape(True) empties the key, so the exam starts with no typed URLs.
            urls.Escape(True)
            Assert.Empty(Registry.CurrentUser.OpenSubKey(key).GetValueNames())
            clsCommon.SetRegValue(key, "url2", "http://exam.example/", RegistryValueKind.String)
            ' Restore removes url2, which was added meanwhile, and brings back url1.
            urls.Restore()
            Assert.Equal({"url1"}, Registry.CurrentUser.OpenSubKey(key).GetValueNames())
            Assert.Equal("http://one.example/", clsCommon.GetRegValue(key, "url1"))

            ' Second case: the key is missing when Escape runs, so Restore must remove the key
            ' created meanwhile rather than leave it behind empty.
            Registry.CurrentUser.DeleteSubKeyTree(key)
            Dim missing As New clsOfficeQuest.InternetExplorerTypedURLs
            missing.Escape(True)
            clsCommon.SetRegValue(key, "url1", "http://exam.example/", RegistryValueKind.String)
            missing.Restore()
            Assert.Null(Registry.CurrentUser.OpenSubKey(key))
        Finally
            before.Restore()
        End Try
    End Sub

    <Fact>
    Public Sub FolderTreeIsCopiedMovedAndEmptied()
        Dim source As String = Path.Combine(_Home, "tree")
        Directory.CreateDirectory(Path.Combine(source, "sub"))
        File.WriteAllText(Path.Combine(source, "a.txt"), "a")
        File.WriteAllText(Path.Combine(source, "sub", "b.txt"), "b")
        Dim copy As String = Path.Combine(_Home, "copy")
        Dim moved As String = Path.Combine(_Home, "moved")

        ' The copy is recursive, so the file in "sub" arrives too.
        Assert.True(clsMosBase.CopyDirectory(source, copy))
        Assert.Equal("b", File.ReadAllText(Path.Combine(copy, "sub", "b.txt")))
        ' The move leaves no source folder behind.
        Assert.True(clsMosBase.MoveDirectory(copy, moved))
        Assert.False(Directory.Exists(copy))
        Assert.Equal("a", File.ReadAllText(Path.Combine(moved, "a.txt")))
        ' DeleteInnerFiles empties the folder but keeps it, since the folder can still be listed
        ' afterwards.
        Assert.True(clsMosBase.DeleteInnerFiles(moved))
        Assert.Empty(Directory.GetFileSystemEntries(moved))
    End Sub

    <Fact>
    Public Sub ResultIsRightOnlyWithChecksAllPassed()
        Dim result As New clsResult
        ' With no checks added the result is not right, so an empty marking never passes.
        Assert.False(result.IsRight)
        result.AddResult(True)
        Assert.True(result.IsRight)
        ' One failed check makes the result wrong for good; a later True does not undo it.
        result.AddResult(False)
        result.AddResult(True)
        Assert.False(result.IsRight)
    End Sub

End Class
