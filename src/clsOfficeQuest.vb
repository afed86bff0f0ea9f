Option Compare Text

Imports Microsoft.Win32

''' <summary>
''' One task of an Office exam. The program calls Init first, then the hooks in the order of an
''' exam: BeforeOpen, (Office and file opened) AfterOpen, AfterLoad, BeforeProject, SetMark, Save,
''' BeforeClose, (file closed) AfterProject, and AfterClose once the session ends.
''' </summary>
Public MustInherit Class clsOfficeQuest

    Protected _App As clsOfficeWindow
    Protected _Form As Object
    Protected _ExamQuest As clsExamQuest
    Private _StudyCurrentFolderPath As String = ""

    ''' <summary>
    ''' Sets the Office window, the hosting form (its timeStr is read in task mode), the task's
    ''' record and the study folder. Must be called before the first hook.
    ''' </summary>
    Public Sub Init(ByVal app As clsOfficeWindow, ByVal form As Object, ByVal examQuest As clsExamQuest, ByVal studyFolderPath As String)
        _App = app
        _Form = form
        _ExamQuest = examQuest
        _StudyCurrentFolderPath = studyFolderPath
    End Sub

    Public ReadOnly Property StudyCurrentFolderPath As String
        Get
            Return _StudyCurrentFolderPath
        End Get
    End Property

    ''' <summary>
    ''' Marks the learner's work; True when it is right.
    ''' </summary>
    Protected Overridable Function Mark() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Marks the task and stores the result on its record. A Mark that throws counts as wrong.
    ''' </summary>
    Public Overridable Sub SetMark(ByVal isTimeOut As Boolean)
        Dim result As Boolean = False
        Try
            result = Mark()
        Catch ex As Exception
        End Try
        _ExamQuest.IsRight = result
        _ExamQuest.IsMarked = True
    End Sub

    ''' <summary>
    ''' Runs after the workbook was saved. It must not close the workbook.
    ''' </summary>
    Public Overridable Sub Save()
    End Sub

    Public Overridable Sub BeforeOpen(Optional ByVal isRestore As Boolean = False)
    End Sub
    Public Overridable Sub AfterOpen(Optional ByVal isRestore As Boolean = False)
    End Sub
    Public Overridable Sub AfterLoad(Optional ByVal isRestore As Boolean = False)
    End Sub
    Public Overridable Sub BeforeProject(ByVal isTask As Boolean)
    End Sub
    Public Overridable Sub AfterProject(ByVal isTask As Boolean)
    End Sub
    Public Overridable Sub BeforeClose()
    End Sub
    Public Overridable Sub AfterClose()
    End Sub

    ''' <summary>
    ''' True if text (Nothing counts as "") starts with prefix, ignoring case and width like the
    ''' callers' Option Compare Text.
    ''' </summary>
    Public Shared Function BeginWith(ByVal text As String, ByVal prefix As String) As Boolean
        Return Globalization.CultureInfo.CurrentCulture.CompareInfo.IsPrefix(If(text, ""), prefix,
            Globalization.CompareOptions.IgnoreCase Or Globalization.CompareOptions.IgnoreKanaType Or Globalization.CompareOptions.IgnoreWidth)
    End Function

    Shared Function CompStr(ByVal a As String, ByVal b As String) As Boolean
        Return a = b
    End Function

    ''' <summary>
    ''' Sets the Internet Explorer typed-URL history aside while Excel runs, so the hyperlink
    ''' dialog shows none, and puts it back. A missing key is tolerated and is missing again after
    ''' Restore.
    ''' </summary>
    Public Class InternetExplorerTypedURLs
        Private ReadOnly _Key As String = clsMosBase.InternetExplorerKey & "\TypedURLs"
        Private _Values As List(Of Tuple(Of String, Object, RegistryValueKind))
        Private _KeyExisted As Boolean

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Takes a snapshot (kept until Restore) and, with isClear, deletes the values.
        ''' </summary>
        Public Sub Escape(ByVal isClear As Boolean)
            Using regKey As RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey(_Key, True)
                If IsNothing(_Values) Then
                    _Values = New List(Of Tuple(Of String, Object, RegistryValueKind))
                    _KeyExisted = Not IsNothing(regKey)
                    If _KeyExisted Then
                        For Each name As String In regKey.GetValueNames()
                            _Values.Add(Tuple.Create(name, regKey.GetValue(name), regKey.GetValueKind(name)))
                        Next
                    End If
                End If
                If isClear AndAlso Not IsNothing(regKey) Then
                    For Each name As String In regKey.GetValueNames()
                        regKey.DeleteValue(name)
                    Next
                End If
            End Using
        End Sub

        ''' <summary>
        ''' Makes the key's values exactly those of the snapshot. Without a snapshot nothing is done.
        ''' </summary>
        Public Sub Restore()
            If IsNothing(_Values) Then Exit Sub
            If _KeyExisted Then
                Using regKey As RegistryKey = My.Computer.Registry.CurrentUser.CreateSubKey(_Key)
                    For Each name As String In regKey.GetValueNames()
                        regKey.DeleteValue(name)
                    Next
                    For Each v In _Values
                        regKey.SetValue(v.Item1, v.Item2, v.Item3)
                    Next
                End Using
            Else
                My.Computer.Registry.CurrentUser.DeleteSubKeyTree(_Key, False)
            End If
            _Values = Nothing
        End Sub
    End Class

    ''' <summary>
    ''' Moves a user's file (for example a chart or theme template) aside, beside itself, and puts
    ''' it back. Restore also removes a file made at that path in between.
    ''' </summary>
    Public Class EscapeFile
        Public Const AsideExtension As String = ".mos365escape"
        Private _Path As String
        Private _Existed As Boolean

        Private ReadOnly Property _AsidePath As String
            Get
                Return _Path & AsideExtension
            End Get
        End Property

        Public Sub Escape(ByVal path As String)
            _Path = path
            _Existed = IO.File.Exists(path)
            If _Existed Then
                If IO.File.Exists(_AsidePath) Then IO.File.Delete(_AsidePath)
                IO.File.Move(path, _AsidePath)
            End If
        End Sub

        Public Sub Restore()
            If IsNothing(_Path) Then Exit Sub
            If IO.File.Exists(_Path) Then IO.File.Delete(_Path)
            If _Existed Then IO.File.Move(_AsidePath, _Path)
            _Path = Nothing
        End Sub
    End Class

End Class
