' Prepares Excel around each Q3 task. BeforeProject creates a backup folder and turns on
' number-stored-as-text error checking, and BeforeOpen and AfterClose bracket each open with
' Escape and Restore on the shared typed-URL object.
Imports System.IO

Public Class Q3Base
    Inherits clsExcelQuest
    Private _fomStartMenu As fomStartMenu = fomStartMenu
    Private _TmpInternetExplorerTypedUrls As New clsOfficeQuest.InternetExplorerTypedURLs
    Public Overrides Sub BeforeProject(isTask As Boolean)
        Dim newFolder As String = Path.Combine(clsMosBase.GetHistoryFolderPath(), "settingBackup", GetBackupTime())
        If Not Directory.Exists(newFolder) Then
            Directory.CreateDirectory(newFolder)
        End If
        _Excel.App.ErrorCheckingOptions.NumberAsText = True
        clsCommon.SetRegValue(clsMos.OfficeErrorCheckingKey, "NumberAsText", True, Microsoft.Win32.RegistryValueKind.DWord)
    End Sub

    Public Overrides Sub BeforeOpen(Optional ByVal isRestore As Boolean = False)
        Try
            ' Any failure in the base BeforeOpen is ignored so that the Escape call below still
            ' runs.
            MyBase.BeforeOpen(isRestore)
        Catch ex As Exception

        End Try
        _TmpInternetExplorerTypedUrls.Escape(True)
    End Sub

    Public Overrides Sub AfterClose()
        MyBase.AfterClose()
        _TmpInternetExplorerTypedUrls.Restore()
    End Sub
End Class
