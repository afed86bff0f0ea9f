' Stands in for the Windows API calls of the program (user32 window look-ups) and for the native
' helper library's ECISKUtilSendEsc / ECISKUtilKillProcess. There are no native windows here, so
' every window look-up finds none; processes are real.
Namespace MOS365
    Public Class NativeMethods

        Public Shared Function IsWindow(ByVal hWnd As IntPtr) As Boolean
            Return False
        End Function

        Public Shared Function IsWindowVisible(ByVal hWnd As IntPtr) As Boolean
            Return False
        End Function

        Public Shared Function FindWindowEx(ByVal parent As IntPtr, ByVal childAfter As IntPtr, ByVal className As String, ByVal windowText As String) As IntPtr
            Return IntPtr.Zero
        End Function

        Public Shared Function GetWindowText(ByVal hWnd As IntPtr, ByVal text As System.Text.StringBuilder, ByVal maxCount As Integer) As Integer
            Return 0
        End Function

        Public Shared Function GetWindowThreadProcessId(ByVal hWnd As IntPtr, ByRef processId As Integer) As Integer
            processId = 0
            Return 0
        End Function

        ''' <summary>
        ''' Sends Esc to the window. With no native window there is nothing to send to.
        ''' </summary>
        Public Shared Sub ECISKUtilSendEsc(ByVal hWnd As Integer)
        End Sub

        ''' <summary>
        ''' Ends every process of that image name ("x.exe" or "x"), case-insensitively.
        ''' </summary>
        Public Shared Sub ECISKUtilKillProcess(ByVal processImageName As String)
            Dim name As String = processImageName
            If name.EndsWith(".exe", StringComparison.OrdinalIgnoreCase) Then name = name.Substring(0, name.Length - 4)
            For Each p As Diagnostics.Process In Diagnostics.Process.GetProcesses()
                If String.Equals(p.ProcessName, name, StringComparison.OrdinalIgnoreCase) Then
                    Try
                        p.Kill()
                    Catch ex As Exception
                    End Try
                End If
            Next
        End Sub

    End Class
End Namespace
