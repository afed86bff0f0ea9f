' Drives a visible Excel instance through COM interop by implementing the open, close, save, quit
' and release hooks of clsOfficeWindow. Before Excel opens, it saves the user's Office "Maximized"
' and "Pos" registry values and writes its own window placement, sized from the screen working
' area, the DPI and the OS. After Excel closes, it puts those values back or deletes them if none
' existed. The main window handle found at open time is used later to limit dialog-box lookups to
' Excel's own process.
Imports Microsoft.Office.Interop

Public Class clsExcelWindow
    Inherits clsOfficeWindow

    ''' <summary>
    ''' Stays Nothing until _OpenOffice succeeds. OpenFile, SaveFile and CloseFile either check for
    ''' it or catch the resulting failure.
    ''' </summary>
    Private _Excel As Excel.Application
    Private _Hwnd As IntPtr = IntPtr.Zero
    ''' <summary>
    ''' Both hold the registry values read before open. Nothing means the value was absent and is
    ''' deleted on restore.
    ''' </summary>
    Private _EscRegMaximized As Object
    Private _EscRegPos As Object

    Public ReadOnly Property App As Excel.Application
        Get
            Return _Excel
        End Get
    End Property

    Public Overrides ReadOnly Property Hwnd As System.IntPtr
        Get
            Return _Hwnd
        End Get
    End Property

    Protected Overrides Sub _Quit()
        _Hwnd = IntPtr.Zero
        ' Turning off alerts lets Quit close the app without a save prompt.
        _Excel.DisplayAlerts = False
        _Excel.Quit()
    End Sub
    Protected Overrides Function _Release() As Integer
        ' Calls the base overload that takes a COM object and returns its result, then drops this
        ' class's reference.
        _Release = _Release(_Excel)
        _Excel = Nothing
    End Function
    Public Sub New()
    End Sub
    Protected Overrides Function _OpenOffice() As Boolean
        Try
            ' A version-specific ProgID is used, so any failure to create or show the app is
            ' reported as False instead of an exception.
            _Excel = CreateObject("Excel.Application.16", "")
            _Excel.Visible = True
            Dim list As New List(Of IntPtr)
            _RefreshWindowHandleList(list, clsMos.WindowClassName, clsMos.InnerWindowTitle)
            ' Takes the first matching window. If none is found, _Hwnd stays Zero and GetDialogBox
            ' skips its process-limited search.
            If list.Count > 0 Then _Hwnd = list(0)
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
    Public Overrides Function OpenFile(ByVal fileName As String) As Boolean
        Dim result As Boolean = True
        If IO.File.Exists(fileName) Then
            Try
                ' Called before _OpenOffice, _Excel is Nothing and the resulting exception is
                ' caught, so this also returns False.
                _Excel.Workbooks.Open(fileName)
            Catch ex As Exception
                result = False
            End Try
        Else
            result = False
        End If
        Return result
    End Function
    Public Overrides Function SaveFile(ByVal fileName As String) As Boolean
        Dim result As Boolean = True
        Try
            If Not _Excel Is Nothing Then
                ' Removes any existing file first, so SaveAs never meets an existing target.
                If IO.File.Exists(fileName) Then IO.File.Delete(fileName)
                ' Only the first workbook is saved, but every open workbook is closed afterwards.
                _Excel.Workbooks.Item(1).SaveAs(fileName) ' 第2引数以降を省略すると、警告メッセージのダイアログが表示される
                _Excel.Workbooks.Close()
            Else
                result = False
            End If
        Catch ex As Exception
            result = False
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Unlike the overload that takes a path, this returns True when no Excel instance exists.
    ''' </summary>
    Public Overrides Function SaveFile() As Boolean
        Dim result As Boolean = True
        Try
            If Not _Excel Is Nothing Then
                _Excel.Workbooks.Item(1).Save()
                System.Threading.Thread.Sleep(100)
                _Excel.Workbooks.Close()
            End If
        Catch ex As Exception
            result = False
        End Try
        Return result
    End Function
    Public Overrides Function CloseFile() As Boolean
        Dim result As Boolean = True
        Try
            clsCommon.ClipboardClear()
            ' The clipboard is cleared even when no Excel instance exists.
            If _Excel Is Nothing Then Return True
            Dim cnt = _Excel.Workbooks.Count
            For idx As Integer = 1 To cnt
                ' Closing a workbook shifts the collection down, so Item(1) is always the next
                ' open one, and looping Count times closes them all.
                Dim wb As Excel.Workbook = _Excel.Workbooks.Item(1)
                _CanClose = True
                ' False discards unsaved changes without a prompt.
                wb.Close(False)
                _Release(wb)
                wb = Nothing
            Next
            GC.Collect() ' ガーベジコレクション実行
            GC.WaitForPendingFinalizers() ' ファイナライザの処理が終わるまで待機
            GC.Collect() ' ファイナライザで開放されたオブジェクトを解放
            GC.WaitForPendingFinalizers() ' 世代が異なる場合を考慮し、少し長めだが、もう一度実行する
        Catch ex As Exception
            result = False
        End Try
        Return result
    End Function

    Protected Overrides Sub _EscapePropertiesBeforeOpen(isRestore As Boolean)
        Dim rect As Rectangle = Windows.Forms.Screen.PrimaryScreen.WorkingArea
        ' Opened writable only to test that the key exists. If it is missing, nothing is saved or
        ' changed, and _EscRegMaximized and _EscRegPos stay as they were.
        Dim optionsKey As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey(clsMos.OfficeOptionsKey, True)
        If IsNothing(optionsKey) Then Exit Sub
        optionsKey.Close()

        _EscRegMaximized = clsCommon.GetRegValue(clsMos.OfficeOptionsKey, "Maximized")
        _EscRegPos = clsCommon.GetRegValue(clsMos.OfficeOptionsKey, "Pos")

        Dim win11 As Boolean

        Using mc As New Management.ManagementClass("Win32_OperatingSystem")
            Using mnObj As Management.ManagementObjectCollection = mc.GetInstances()
                'Windows 11かどうか
                For Each mo As Management.ManagementObject In mnObj
                    ' The loop keeps only the last instance's result.
                    win11 = CStr(mo("Caption")).Contains("Windows 11")
                Next
            End Using
        End Using

        ' Writes 2 as a DWord to the "Maximized" value.
        clsCommon.SetRegValue(clsMos.OfficeOptionsKey, "Maximized", 2, Microsoft.Win32.RegistryValueKind.DWord)
        Dim dpi = clsCommon.GetDpi()
        ' Only the vertical margin is DPI-scaled. At 144 DPI the scale is 1.5, so a vertical
        ' margin of 20 takes 30 off the height, while left, top and width use the margins
        ' unscaled.
        Dim scale As Double = dpi.x / 96
        If win11 Then

            ' "Pos" is written as "left,top,width,height". The only difference between the two
            ' branches is the constant added to the height: 8 on Windows 11, 4 otherwise.
            clsCommon.SetRegValue(clsMos.OfficeOptionsKey, "Pos", CStr(rect.Left - TileWindowMargin.Left) & "," & CStr(rect.Top - TileWindowMargin.Top) & "," & CStr(rect.Width - TileWindowMargin.Horizontal) & "," & CStr(CInt(rect.Height - Math.Floor(TileWindowMargin.Vertical * scale) + 8)), Microsoft.Win32.RegistryValueKind.String)

        Else

            clsCommon.SetRegValue(clsMos.OfficeOptionsKey, "Pos", CStr(rect.Left - TileWindowMargin.Left) & "," & CStr(rect.Top - TileWindowMargin.Top) & "," & CStr(rect.Width - TileWindowMargin.Horizontal) & "," & CStr(CInt(rect.Height - Math.Floor(TileWindowMargin.Vertical * scale) + 4)), Microsoft.Win32.RegistryValueKind.String)

        End If
    End Sub

    Protected Overrides Sub _EscapePropertiesAfterOpen(isRestore As Boolean)
        If IsNothing(_Excel) Then Exit Sub
    End Sub

    Protected Overrides Sub _RestorePropertiesBeforeClose()

    End Sub

    Protected Overrides Sub _RestorePropertiesAfterClose()
        Dim optionsKey As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey(clsMos.OfficeOptionsKey, True)
        ' Restoring happens only when the key still exists. A value that was absent before open is
        ' deleted, so the key returns to its earlier contents.
        If Not IsNothing(optionsKey) Then
            optionsKey.Close()

            If Not IsNothing(_EscRegMaximized) Then
                clsCommon.SetRegValue(clsMos.OfficeOptionsKey, "Maximized", _EscRegMaximized, Microsoft.Win32.RegistryValueKind.DWord)
            Else
                clsCommon.DeleteRegValue(clsMos.OfficeOptionsKey, "Maximized")
            End If

            If Not IsNothing(_EscRegPos) Then
                clsCommon.SetRegValue(clsMos.OfficeOptionsKey, "Pos", _EscRegPos, Microsoft.Win32.RegistryValueKind.String)
            Else
                clsCommon.DeleteRegValue(clsMos.OfficeOptionsKey, "Pos")
            End If

        End If
    End Sub
    Public Overrides Function GetDialogBox() As System.IntPtr
        ' The base lookup is tried first. The two class names below are searched only within
        ' Excel's process, taken from the main window.
        Dim ret As System.IntPtr = MyBase.GetDialogBox
        If NativeMethods.IsWindow(ret) Then
            Return ret
        End If

        If NativeMethods.IsWindow(Hwnd) Then
            Try
                Dim pid As Integer
                NativeMethods.GetWindowThreadProcessId(Hwnd, pid)
                ' The two dialog class names are tried in turn, and the first live window wins.
                ret = MyBase._GetDialogBox("bosa_sdm_Microsoft Office Excel 15.0", Nothing, pid)
                If NativeMethods.IsWindow(ret) Then
                    Return ret
                End If
                ret = MyBase._GetDialogBox("bosa_sdm_XL9", Nothing, pid)
                If NativeMethods.IsWindow(ret) Then
                    Return ret
                End If
            Catch ex As Exception

            End Try
        End If
        ' Also reached when the main window handle is invalid or when the lookup throws.
        Return IntPtr.Zero
    End Function
End Class
