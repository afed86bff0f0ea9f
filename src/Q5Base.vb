' Shared base for the Q5 tasks: it prepares Excel before a project and pairs setup with cleanup
' around each open and close. BeforeOpen calls Escape on _TmpInternetExplorerTypedUrls after the
' base setup, and AfterClose calls Restore on the same instance after the base teardown, so these
' two calls must stay paired. The protected helpers save one setting value to a Shift_JIS text
' file and read a file back as text, for derived tasks to keep and recover values.
Imports Microsoft.Office.Interop.Excel
Public Class Q5Base
    Inherits clsExcelQuest
    Private _fomStartMenu As fomStartMenu = My.Forms.fomStartMenu
    ''' <summary>
    ''' The same instance must serve both Escape in BeforeOpen and Restore in AfterClose.
    ''' </summary>
    Private _TmpInternetExplorerTypedUrls As New clsOfficeQuest.InternetExplorerTypedURLs

    Public Overrides Sub BeforeProject(isTask As Boolean)

        ' The backup folder sits under the history folder, in a subfolder named by GetBackupTime,
        ' and is created if absent.
        Dim tmpPath As String = IO.Path.Combine(clsMosBase.GetHistoryFolderPath, "settingBackup", GetBackupTime)
        If (IO.Directory.Exists(tmpPath) = False) Then
            IO.Directory.CreateDirectory(tmpPath)
        End If

        ' NumberAsText error checking is switched on both in the running Excel and as a DWord in
        ' the Office error-checking registry key.
        _Excel.App.ErrorCheckingOptions.NumberAsText = True
        clsCommon.SetRegValue(clsMos.OfficeErrorCheckingKey, "NumberAsText", True, Microsoft.Win32.RegistryValueKind.DWord)

    End Sub



    Public Overrides Sub BeforeOpen(Optional isRestore As Boolean = False)
        Try
            ' Errors from the base setup are swallowed so that Escape below still runs.
            MyBase.BeforeOpen(isRestore)
        Catch ex As Exception

        End Try


        _TmpInternetExplorerTypedUrls.Escape(True)

    End Sub


    Public Overrides Sub AfterClose()

        ' If the base teardown throws, Restore is not reached.
        MyBase.AfterClose()

        _TmpInternetExplorerTypedUrls.Restore()

    End Sub

    ''' <summary>
    ''' 設定値を退避する
    ''' </summary>
    ''' <param name="userSettingFolderPath"></param>
    ''' <param name="userSettingFileName"></param>
    ''' <param name="userSettingValue"></param>
    Protected Sub EvacuateUserSetting(ByVal userSettingFolderPath As String, ByVal userSettingFileName As String, ByVal userSettingValue As Boolean)
        Dim tmpPath As String
        Dim writer As IO.StreamWriter

        If (IO.Directory.Exists(userSettingFolderPath) = False) Then
            IO.Directory.CreateDirectory(userSettingFolderPath)
        End If

        '退避ファイル名
        tmpPath = IO.Path.Combine(userSettingFolderPath, userSettingFileName)
        If Not (IsNothing(tmpPath)) Then
            ' Passing False as the second argument overwrites any earlier file, and the Boolean is
            ' written as its text, True or False.
            writer = New IO.StreamWriter(tmpPath, False, System.Text.Encoding.GetEncoding("shift_jis"))
            writer.Write(userSettingValue)
            writer.Close()
        End If

    End Sub

    ''' <summary>
    ''' 設定値を読み込む
    ''' </summary>
    ''' <param name="userSettingFileFullPath"></param>
    ''' <returns></returns>
    Protected Function ReadUserSetting(ByVal userSettingFileFullPath As String) As String
        Dim res As String = ""
        Dim reader As IO.StreamReader

        '読込ファイル名
        If Not (IsNothing(userSettingFileFullPath)) Then
            ' A missing file raises an exception to the caller, while Nothing as the path returns
            ' an empty string instead.
            reader = New IO.StreamReader(userSettingFileFullPath, System.Text.Encoding.GetEncoding("shift_jis"))
            res = reader.ReadToEnd()
            reader.Close()
        End If

        Return res

    End Function

    ''' <summary>
    ''' 設定値を退避する
    ''' </summary>
    ''' <param name="tempSettingFolderPath"></param>
    ''' <param name="tempSettingFileName"></param>
    ''' <param name="tempSettingValue"></param>
    Protected Sub EvacuateTempSetting(ByVal tempSettingFolderPath As String, ByVal tempSettingFileName As String, ByVal tempSettingValue As String)
        Dim tmpPath As String
        Dim writer As IO.StreamWriter

        If (IO.Directory.Exists(tempSettingFolderPath) = False) Then
            IO.Directory.CreateDirectory(tempSettingFolderPath)
        End If

        '退避ファイル名
        tmpPath = IO.Path.Combine(tempSettingFolderPath, tempSettingFileName)
        If Not (IsNothing(tmpPath)) Then
            ' Works like EvacuateUserSetting, but the string value is written as is, replacing any
            ' earlier content.
            writer = New IO.StreamWriter(tmpPath, False, System.Text.Encoding.GetEncoding("shift_jis"))
            writer.Write(tempSettingValue)
            writer.Close()
        End If

    End Sub

    ''' <summary>
    ''' 設定値を読み込む
    ''' </summary>
    ''' <param name="tempSettingFileFullPath"></param>
    ''' <returns></returns>
    Protected Function ReadTempSetting(ByVal tempSettingFileFullPath As String) As String
        ' Reads the whole file as Shift_JIS text and returns an empty string when the path is
        ' Nothing.
        Dim res As String = ""
        Dim reader As IO.StreamReader

        '読込ファイル名
        If Not (IsNothing(tempSettingFileFullPath)) Then
            reader = New IO.StreamReader(tempSettingFileFullPath, System.Text.Encoding.GetEncoding("shift_jis"))
            res = reader.ReadToEnd()
            reader.Close()
        End If

        Return res

    End Function

End Class
