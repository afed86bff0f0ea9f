Imports Microsoft.Win32

''' <summary>
''' Shared registry, file and screen helpers. Registry keys are relative to HKEY_CURRENT_USER.
''' </summary>
Public Class clsCommon

    ''' <summary>
    ''' Writes a value, creating the key if it is missing. A DWord takes True as 1 and digit text
    ''' as its number.
    ''' </summary>
    Public Shared Sub SetRegValue(ByVal key As String, ByVal name As String, ByVal value As Object, ByVal kind As RegistryValueKind)
        If kind = RegistryValueKind.DWord Then value = Convert.ToInt32(value)
        Using regKey As RegistryKey = My.Computer.Registry.CurrentUser.CreateSubKey(key)
            regKey.SetValue(name, value, kind)
        End Using
    End Sub

    ''' <summary>
    ''' Puts back a value saved by EscapeRegValue.Escape: the saved value is written, or the value
    ''' is deleted when it did not exist then. Nothing is done if nothing was saved.
    ''' </summary>
    Public Shared Sub SetRegValue(ByVal key As String, ByVal name As String, ByVal escaped As EscapeRegValue, ByVal kind As RegistryValueKind)
        If Not escaped.IsEscaped Then Exit Sub
        If IsNothing(escaped.Value) Then
            DeleteRegValue(key, name)
        Else
            SetRegValue(key, name, escaped.Value, kind)
        End If
        escaped.IsEscaped = False
    End Sub

    ''' <summary>
    ''' The value, or Nothing when the key or the value does not exist.
    ''' </summary>
    Public Shared Function GetRegValue(ByVal key As String, ByVal name As String) As Object
        Using regKey As RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey(key)
            If IsNothing(regKey) Then Return Nothing
            Return regKey.GetValue(name)
        End Using
    End Function

    Public Shared Sub DeleteRegValue(ByVal key As String, ByVal name As String)
        Using regKey As RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey(key, True)
            If Not IsNothing(regKey) Then regKey.DeleteValue(name, False)
        End Using
    End Sub

    ''' <summary>
    ''' Deletes a file after waiting waitMilliseconds, clearing its read-only flag. A file still
    ''' held by a closing program is tried again, up to five times 100 ms apart. Never throws.
    ''' </summary>
    Public Shared Function DeleteFile(ByVal path As String, ByVal waitMilliseconds As Integer) As Boolean
        Threading.Thread.Sleep(waitMilliseconds)
        For i As Integer = 1 To 5
            Try
                If IO.File.Exists(path) Then
                    IO.File.SetAttributes(path, IO.FileAttributes.Normal)
                    IO.File.Delete(path)
                End If
                Return True
            Catch ex As Exception
                Threading.Thread.Sleep(100)
            End Try
        Next
        Return False
    End Function

    ''' <summary>
    ''' Copies a file, overwriting the destination. Never throws.
    ''' </summary>
    Public Shared Function CopyFile(ByVal source As String, ByVal dest As String) As Boolean
        Try
            IO.File.Copy(source, dest, True)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The screen's dots per inch (96 at 100 %).
    ''' </summary>
    Public Shared Function GetDpi() As PointF
        Using g As Graphics = Graphics.FromHwnd(IntPtr.Zero)
            Return New PointF(g.DpiX, g.DpiY)
        End Using
    End Function

    Public Shared Sub ClipboardClear()
        Try
            Clipboard.Clear()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Remembers whether a registry value existed and what it held, so the SetRegValue overload
    ''' can put it back. A second Escape before that keeps the first snapshot.
    ''' </summary>
    Public Class EscapeRegValue
        Friend IsEscaped As Boolean
        Friend Value As Object

        Public Sub New()
        End Sub

        Public Sub Escape(ByVal key As String, ByVal name As String, ByVal kind As RegistryValueKind)
            If IsEscaped Then Exit Sub
            Value = GetRegValue(key, name)
            IsEscaped = True
        End Sub
    End Class

End Class
