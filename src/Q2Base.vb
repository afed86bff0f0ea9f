' Prepares the environment for this question group. Before the project it creates a backup folder
' named by GetBackupTime and turns on the number-as-text error check, both in Excel and in the
' registry. On open it calls Escape on the typed-URL helper, and AfterClose calls Restore on the
' same instance.
Imports System.IO

Public Class Q2Base
	Inherits clsExcelQuest
	Private _fomStartMenu As fomStartMenu = My.Forms.fomStartMenu
	Private _TmpInternetExplorerTypedUrls As clsOfficeQuest.InternetExplorerTypedURLs = New clsOfficeQuest.InternetExplorerTypedURLs

	Public Overrides Sub BeforeProject(isTask As Boolean)

		Dim backupFolder As String = Path.Combine(clsMosBase.GetHistoryFolderPath(), "settingBackup", GetBackupTime())
		If Not Directory.Exists(backupFolder) Then
			Directory.CreateDirectory(backupFolder)
		End If

		'エラーチェックの設定値　書式設定済みの数式、テキストとして保存されている数値
		_Excel.App.ErrorCheckingOptions.NumberAsText = True
		Call clsCommon.SetRegValue(clsMos.OfficeErrorCheckingKey, "NumberAsText", CType(True, Object), Microsoft.Win32.RegistryValueKind.DWord)
	End Sub

	''' <summary>
	''' 開いた後に呼ばれる仮想関数
	''' </summary>
	Public Overrides Sub BeforeOpen(Optional isRestore As Boolean = False)
		Try
			' Errors from the base class are ignored so the Escape call below still runs.
			MyBase.BeforeOpen(isRestore)
		Catch ex As Exception

		End Try

		_TmpInternetExplorerTypedUrls.Escape(True)

	End Sub

	''' <summary>
	''' 閉じた後に呼ばれる仮想関数
	''' </summary>
	Public Overrides Sub AfterClose()
		MyBase.AfterClose()
		_TmpInternetExplorerTypedUrls.Restore()
	End Sub

End Class
