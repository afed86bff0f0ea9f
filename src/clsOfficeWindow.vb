Imports System.Runtime.InteropServices

''' <summary>
''' One running Office application. The program calls OpenOffice, then OpenFile / SaveFile /
''' CloseFile per document, and CloseOffice at the end. OpenOffice and CloseOffice do nothing when
''' Office is already open or already closed, so either may be called again.
''' </summary>
Public MustInherit Class clsOfficeWindow

    ''' <summary>
    ''' Margins, in 96-dpi pixels, that Office's window leaves free on the working area: the
    ''' bottom one holds the exam panel.
    ''' </summary>
    Public Shared ReadOnly TileWindowMargin As New Padding(0, 0, 0, 240)

    ''' <summary>
    ''' Set True right before the program closes its own documents.
    ''' </summary>
    Protected _CanClose As Boolean
    Private _IsOpened As Boolean

    Public Sub New()
    End Sub

    Public MustOverride ReadOnly Property Hwnd As IntPtr

    Protected MustOverride Function _OpenOffice() As Boolean
    Protected MustOverride Sub _Quit()
    Protected MustOverride Function _Release() As Integer
    Public MustOverride Function OpenFile(ByVal fileName As String) As Boolean
    Public MustOverride Function SaveFile(ByVal fileName As String) As Boolean
    Public MustOverride Function SaveFile() As Boolean
    Public MustOverride Function CloseFile() As Boolean
    Protected MustOverride Sub _EscapePropertiesBeforeOpen(ByVal isRestore As Boolean)
    Protected MustOverride Sub _EscapePropertiesAfterOpen(ByVal isRestore As Boolean)
    Protected MustOverride Sub _RestorePropertiesBeforeClose()
    ''' <summary>
    ''' Runs once Office has exited, because Office writes its settings when it quits.
    ''' </summary>
    Protected MustOverride Sub _RestorePropertiesAfterClose()

    ''' <summary>
    ''' Sets Office's properties aside and starts it. True if Office runs afterwards.
    ''' </summary>
    Public Function OpenOffice(Optional ByVal isRestore As Boolean = False) As Boolean
        If _IsOpened Then Return True
        _CanClose = False
        _EscapePropertiesBeforeOpen(isRestore)
        If Not _OpenOffice() Then
            _RestorePropertiesAfterClose()
            Return False
        End If
        _IsOpened = True
        _EscapePropertiesAfterOpen(isRestore)
        Return True
    End Function

    ''' <summary>
    ''' Closes the documents and Office, waits for its process to end and puts the properties
    ''' back. The flag is accepted for the callers and has no effect.
    ''' </summary>
    Public Sub CloseOffice(Optional ByVal flag As Boolean = False)
        If Not _IsOpened Then Exit Sub
        _IsOpened = False
        Dim pid As Integer = 0
        If NativeMethods.IsWindow(Hwnd) Then NativeMethods.GetWindowThreadProcessId(Hwnd, pid)
        Try
            _RestorePropertiesBeforeClose()
        Catch ex As Exception
        End Try
        _CanClose = True
        CloseFile()
        Try
            _Quit()
        Catch ex As Exception
        End Try
        _Release()
        Try
            If pid <> 0 Then Process.GetProcessById(pid).WaitForExit(10000)
        Catch ex As Exception
        End Try
        _RestorePropertiesAfterClose()
    End Sub

    ''' <summary>
    ''' Releases a COM reference and returns the count left. Nothing or a managed object gives 0.
    ''' </summary>
    Protected Function _Release(ByVal comObject As Object) As Integer
        If IsNothing(comObject) OrElse Not Marshal.IsComObject(comObject) Then Return 0
        Return Marshal.ReleaseComObject(comObject)
    End Function

    ''' <summary>
    ''' An open standard dialog box of the Office process, or Zero.
    ''' </summary>
    Public Overridable Function GetDialogBox() As IntPtr
        If Not NativeMethods.IsWindow(Hwnd) Then Return IntPtr.Zero
        Dim pid As Integer
        NativeMethods.GetWindowThreadProcessId(Hwnd, pid)
        Return _GetDialogBox("#32770", Nothing, pid)
    End Function

    ''' <summary>
    ''' A visible top-level window of the class (and title, unless Nothing) owned by the process,
    ''' or Zero.
    ''' </summary>
    Protected Function _GetDialogBox(ByVal className As String, ByVal windowText As String, ByVal processId As Integer) As IntPtr
        Dim h As IntPtr = NativeMethods.FindWindowEx(IntPtr.Zero, IntPtr.Zero, className, windowText)
        While h <> IntPtr.Zero
            Dim pid As Integer
            NativeMethods.GetWindowThreadProcessId(h, pid)
            If pid = processId AndAlso NativeMethods.IsWindowVisible(h) Then Return h
            h = NativeMethods.FindWindowEx(IntPtr.Zero, h, className, windowText)
        End While
        Return IntPtr.Zero
    End Function

    ''' <summary>
    ''' Fills the list with the top-level windows of the class whose title contains windowText,
    ''' front-most (the one just started) first.
    ''' </summary>
    Protected Sub _RefreshWindowHandleList(ByVal list As List(Of IntPtr), ByVal className As String, ByVal windowText As String)
        list.Clear()
        Dim h As IntPtr = NativeMethods.FindWindowEx(IntPtr.Zero, IntPtr.Zero, className, Nothing)
        While h <> IntPtr.Zero
            Dim title As New System.Text.StringBuilder(256)
            NativeMethods.GetWindowText(h, title, title.Capacity)
            If title.ToString().Contains(windowText) Then list.Add(h)
            h = NativeMethods.FindWindowEx(IntPtr.Zero, h, className, Nothing)
        End While
    End Sub

End Class
