' Shared path and file helpers for the exam program, plus a desktop working folder. Paths are
' built under roaming AppData (history), under common AppData (auth, overridable by code.xml), and
' under data\<exam> beside the executable. File names follow a mogi pattern. DeleteInnerFiles,
' CopyDirectory and MoveDirectory report failure through a Boolean rather than by throwing. The
' nested clsStudyFolder must be used in order: Open moves an existing desktop folder aside to
' "_BACKUP" and creates a fresh exam folder, Clear empties that folder, and Close deletes it and
' moves the backup back.
Option Compare Text

Public MustInherit Class clsMosBase

    Public Shared ReadOnly ExamQty As Short = 5
    Public Shared ReadOnly HistoryMaxQuestQty As Integer = 10
    Public Shared ReadOnly ExamRandomNo As Short = 99
    Public Shared ReadOnly MinScreenWidth As Integer = 1280
    Public Shared ReadOnly MinScreenHeight As Integer = 768
    Public Shared ReadOnly RequirementDpi As Short = 96
    Public Shared ReadOnly InternetExplorerKey As String = "Software\Microsoft\Internet Explorer"

    Public Shared Function GetMainIcon() As Icon
        Dim asm As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        Return New Icon(asm.GetManifestResourceStream(clsMos._IconName))
    End Function
    ''' <summary>
    ''' Creates the folder on every call, so callers can write into the returned path directly.
    ''' </summary>
    Public Shared Function GetHistoryFolderPath() As String
        Dim folder As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), clsMos.HistoryFolderName)
        If IO.Directory.Exists(folder) = False Then
            IO.Directory.CreateDirectory(folder)
        End If
        Return folder
    End Function
    ''' <summary>
    ''' Defaults to CommonApplicationData. If a code.xml beside the executable has a filePath child
    ''' under its root, that text replaces the base, with |APPDATA| expanded to roaming AppData. For
    ''' example, "|APPDATA|\X" gives &lt;AppData&gt;\X\&lt;AuthFolderName&gt;. Any error while
    ''' reading the config falls back silently to the default.
    ''' </summary>
    Public Shared Function GetAuthFolderPath() As String
        Dim ret As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), clsMos.AuthFolderName)
        Dim appDataPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
        Try

            Dim configFilePath As String = AppDomain.CurrentDomain.BaseDirectory & "code.xml"
            If IO.File.Exists(configFilePath) Then
                Dim configXml As Xml.XmlNode = clsXml.GetRootNode(clsXml.LoadXml(configFilePath, False))
                ' SelectNodes("filePath") matches only direct children of the root element, so a
                ' deeper filePath element is ignored.
                If configXml.SelectNodes("filePath").Count > 0 Then
                    ret = IO.Path.Combine(configXml("filePath").InnerText.Replace("|APPDATA|", appDataPath), clsMos.AuthFolderName)
                End If
            End If
        Catch ex As Exception
        End Try
        If IO.Directory.Exists(ret) = False Then
            IO.Directory.CreateDirectory(ret)
        End If
        Return ret
    End Function
    ''' <summary>
    ''' Only the extension of the source file is kept; for example, ("a.xlsx", 3) gives
    ''' "mogi3.xlsx".
    ''' </summary>
    Public Shared Function ExamFileName(sourceFileName As String, examNo As Short) As String
        Dim ext As String = System.IO.Path.GetExtension(sourceFileName)
        Return String.Format("mogi{0}{1}", examNo, ext)
    End Function
    ''' <summary>
    ''' The category is zero-padded to two digits; for example, ("a.xlsx", 3, 7) gives
    ''' "mogi3-07.xlsx".
    ''' </summary>
    Public Shared Function ExamFileName(sourceFileName As String, examNo As Short, categoryNo As Short) As String
        Dim ext As String = System.IO.Path.GetExtension(sourceFileName)
        Return String.Format("mogi{0}-{1:D2}{2}", examNo, categoryNo, ext)
    End Function

    ''' <summary>
    ''' The category is not padded here; for example, ("a.xlsx", 3, 7) gives "mogi3-project7.xlsx".
    ''' </summary>
    Public Shared Function ExamFileNameNew(sourceFileName As String, examNo As Short, categoryNo As Short) As String
        Dim ext As String = System.IO.Path.GetExtension(sourceFileName)
        Return String.Format("mogi{0}-project{1}{2}", examNo, categoryNo, ext)
    End Function

    ''' <summary>
    ''' For example, ("S", 3, 2) gives "S-3-2.bk", where "S" is the start-date string the caller
    ''' supplies.
    ''' </summary>
    Public Shared Function ExamReviewFileName(examNo As Short, categoryNo As Short, ByVal startDateStr As String) As String
        Return System.String.Format("{0}-{1}-{2}.bk", startDateStr, examNo, categoryNo)
    End Function
    ''' <summary>
    ''' For example, exam 3 and quest 5 give &lt;history&gt;\temp\3-05. Only the history folder is
    ''' created; the temp path itself is not.
    ''' </summary>
    Public Shared Function ExamTempFolderPath(examNo As Short, questNo As Short) As String
        Dim tempFolderPath As String = IO.Path.Combine(GetHistoryFolderPath, "temp")
        Return IO.Path.Combine(tempFolderPath, String.Format("{0}-{1:D2}", examNo, questNo))
    End Function
    Public Shared Function GetExamCategoryFilePath(ExamNo As Short) As String
        ' The Short exam number is converted to text implicitly by Path.Combine, giving
        ' <base>\data\<ExamNo>\category.xml.
        Return System.IO.Path.Combine(System.IO.Path.Combine(System.IO.Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, "data"), ExamNo), "category.xml")
    End Function
    Public Shared Function GetExamTextFilePath(ExamNo As Short) As String
        Return System.IO.Path.Combine(System.IO.Path.Combine(System.IO.Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, "data"), ExamNo), "text.xml")
    End Function
    Public Shared Function GetExamImageFilePath(ExamNo As Short, fileName As String) As String
        Return IO.Path.Combine(IO.Path.Combine(IO.Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, "data"), ExamNo), fileName)
    End Function
    Public Shared Function GetExamFilePath(ExamNo As Short, fileName As String) As String
        Dim data As String = IO.Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, "data")
        Dim exam As String = IO.Path.Combine(data, ExamNo)
        Dim ret As String = IO.Path.Combine(exam, "examfile")
        ' With a Nothing fileName the examfile folder itself is returned.
        If IsNothing(fileName) = False Then
            ret = IO.Path.Combine(ret, fileName)
        End If
        Return ret
    End Function
    Public Shared Function GetResourcesFolderPath(ExamNo As Short) As String
        Return IO.Path.Combine(IO.Path.Combine(IO.Path.Combine(IO.Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, "data"), ExamNo), "examfile"), "resources")
    End Function
    ''' <summary>
    ''' Empties a folder but keeps the folder itself. Only the root is ever queued: subfolders are
    ''' removed whole through _DeleteDirectory rather than queued, so the loop body runs once.
    ''' Returns False if any single delete throws, or if any entry still remains after the short
    ''' pause.
    ''' </summary>
    Public Shared Function DeleteInnerFiles(path As String) As Boolean
        Dim ret As Boolean = True
        Threading.Thread.Sleep(500)
        Try
            Dim folderQueue As Queue = New Queue()
            folderQueue.Enqueue(path)

            While folderQueue.Count > 0
                Dim folder As String = folderQueue.Dequeue()
                For Each Str As String In IO.Directory.GetFiles(folder)
                    Try
                        IO.File.Delete(Str)
                    Catch ex As Exception
                        ret = False
                    End Try
                Next

                For Each DirName As String In IO.Directory.GetDirectories(folder)
                    Try
                        clsMosBase._DeleteDirectory(DirName)
                    Catch ex As Exception
                        ret = False
                    End Try
                Next
                Threading.Thread.Sleep(100)
                ' Rechecked after the pause, so leftovers make the result False even when no
                ' delete threw.
                If IO.Directory.GetFiles(folder).Length + IO.Directory.GetDirectories(folder).Length > 0 Then
                    ret = False
                End If
            End While
        Catch ex As Exception
            ret = False
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Read-only attributes are cleared first because a recursive DirectoryInfo.Delete throws when
    ''' it meets a read-only entry.
    ''' </summary>
    Private Shared Sub _DeleteDirectory(dir As String)
        Dim dirInfo As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(dir)
        clsMosBase._RemoveReadonlyAttribute(dirInfo)
        dirInfo.Delete(True)
    End Sub
    Private Shared Sub _RemoveReadonlyAttribute(ByVal dirInfo As System.IO.DirectoryInfo)
        ' Assigning Normal also drops any other attributes, such as Hidden, not just ReadOnly.
        If (dirInfo.Attributes And System.IO.FileAttributes.ReadOnly) > 0 Then
            dirInfo.Attributes = System.IO.FileAttributes.Normal
        End If

        Dim fileInfo As System.IO.FileInfo
        For Each fileInfo In dirInfo.GetFiles()
            If (fileInfo.Attributes And System.IO.FileAttributes.ReadOnly) > 0 Then
                fileInfo.Attributes = System.IO.FileAttributes.Normal
            End If
        Next
        Dim childInfo As System.IO.DirectoryInfo
        For Each childInfo In dirInfo.GetDirectories()
            clsMosBase._RemoveReadonlyAttribute(childInfo)
        Next
    End Sub
    ''' <summary>
    ''' Copies through the Scripting FileSystemObject with overwrite on, after creating the
    ''' destination and removing a trailing backslash from the source. Any exception yields False.
    ''' </summary>
    Public Shared Function CopyDirectory(sourceDirectory As String, destDirectory As String) As Boolean
        Dim ret As Boolean = False
        Try
            Dim fso As New Scripting.FileSystemObjectClass
            If System.IO.Directory.Exists(destDirectory) = False Then
                System.IO.Directory.CreateDirectory(destDirectory)
            End If
            fso.CopyFolder(sourceDirectory.TrimEnd("\"), destDirectory, True)
            ret = True
        Catch ex As Exception

        End Try
        Return ret
    End Function
    ''' <summary>
    ''' Implemented as copy then delete; the source is deleted only after CopyDirectory reports
    ''' success. If that delete throws, the result is False even though the copy already exists.
    ''' </summary>
    Public Shared Function MoveDirectory(sourceDirectory As String, destDirectory As String) As Boolean
        Dim ret As Boolean = False
        Try
            If clsMosBase.CopyDirectory(sourceDirectory, destDirectory) Then
                System.IO.Directory.Delete(sourceDirectory, True)
                ret = True
            End If
        Catch ex As Exception
            ret = False
        End Try
        Return ret
    End Function
    ''' <summary>
    ''' Manages the exam working folder on the desktop and keeps the user's existing folder of the
    ''' same name as a sibling "_BACKUP" until Close.
    ''' </summary>
    Public Class clsStudyFolder
        Private _DocumentPath As String = ""
        Private _Path As String = ""
        Private _BackupPath As String = ""
        Public ReadOnly Property Path As String
            Get
                Return _Path
            End Get
        End Property


        ''' <summary>
        ''' When clsBackup.IsExist is true, nothing is moved or created and only the paths are
        ''' recorded. When a "_BACKUP" folder already exists, the existing folder is left in place
        ''' and no exam folder is created. The fields are set only when no exception occurs.
        ''' </summary>
        Public Function Open() As Boolean
            Dim OfficeStudyPath As String = ""
            Dim backupPath As String = ""
            OfficeStudyPath = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
            ' GetFolderPath returns an empty string when the desktop folder is unavailable.
            If OfficeStudyPath = "" Then
                MessageBox.Show("「デスクトップ」の取得に失敗しました。", clsMos.AppConstName,
                                MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If
            Try
                OfficeStudyPath = IO.Path.Combine(OfficeStudyPath, clsMos._StudyDocumentsFolderName)
                Dim examFolder As String = IO.Path.Combine(OfficeStudyPath, clsMos._StudyFolderName)
                backupPath = OfficeStudyPath & "_BACKUP"
                If clsBackup.IsExist = False Then
                    If IO.Directory.Exists(OfficeStudyPath) Then
                        If Not IO.Directory.Exists(backupPath) Then
                            IO.Directory.Move(OfficeStudyPath, backupPath)
                            IO.Directory.CreateDirectory(examFolder)
                        End If
                    Else
                        IO.Directory.CreateDirectory(examFolder)
                    End If
                End If
                _DocumentPath = OfficeStudyPath
                _Path = examFolder
                _BackupPath = backupPath
            Catch ex As Exception
                MessageBox.Show(ex.Message, clsMos.AppConstName,
                                MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End Try
            Return True
        End Function
        Public Function Clear() As Boolean
            Dim ret As Boolean
            ' Parses as (_Path = "") = False, i.e. a non-empty path. A path that is empty or does
            ' not exist counts as already clear and returns True.
            If _Path = "" = False And IO.Directory.Exists(_Path) Then
                ret = clsMosBase.DeleteInnerFiles(_Path)
            Else
                ret = True
            End If
            Return ret
        End Function

        ''' <summary>
        ''' Stops any glcnd process and waits one second, then clears and deletes the document
        ''' folder and moves the backup back into its place. Both the delete and the move are
        ''' retried once. After an exception, False is returned only while the document folder still
        ''' exists.
        ''' </summary>
        Public Function Close() As Boolean
            Try
                If Process.GetProcessesByName("glcnd").Length > 0 Then
                    NativeMethods.ECISKUtilKillProcess("glcnd.exe")
                    System.Threading.Thread.Sleep(1000)
                End If
                If IO.Directory.Exists(_DocumentPath) Then
                    ' Clear empties only the exam subfolder through DeleteInnerFiles; the
                    ' recursive delete that follows removes the rest of the document folder.
                    Clear()
                    Try
                        IO.Directory.Delete(_DocumentPath, True)
                    Catch ex As Exception
                        IO.Directory.Delete(_DocumentPath, True)
                    End Try
                End If
                ' _BackupPath stays empty unless Open succeeded, so the restore step is skipped in
                ' that case.
                If _BackupPath <> "" Then
                    If IO.Directory.Exists(_BackupPath) Then
                        Try
                            IO.Directory.Move(_BackupPath, _DocumentPath)
                        Catch ex As Exception
                            IO.Directory.Move(_BackupPath, _DocumentPath)
                        End Try
                    End If
                End If
            Catch ex As Exception
                If IO.Directory.Exists(_DocumentPath) Then
                    Return False
                End If
            End Try
            Return True
        End Function
    End Class
End Class
