' Stands in for WMI, which Mono does not implement: GetObject("winmgmts:...") with ExecQuery of
' Win32_Process (each result can Terminate), and System.Management's ManagementClass for
' Win32_OperatingSystem's Caption. Both work on this machine's real processes and system.
Imports System.Text.RegularExpressions

Namespace MOS365
    ''' <summary>
    ''' In the program's namespace, this GetObject is found before Microsoft.VisualBasic's.
    ''' </summary>
    Public Module WmiGetObject
        Public Function GetObject(ByVal pathName As String) As Object
            If pathName.StartsWith("winmgmts:", StringComparison.OrdinalIgnoreCase) Then Return New WmiServices
            Return Interaction.GetObject(pathName)
        End Function
    End Module

    Public Class WmiServices
        ''' <summary>
        ''' "select * from Win32_Process where Name='a.exe' Or Name='b.exe'": the running processes
        ''' with any of those names. Other queries are not supported.
        ''' </summary>
        Public Function ExecQuery(ByVal query As String) As List(Of WmiProcess)
            If Not Regex.IsMatch(query, "\bfrom\s+Win32_Process\b", RegexOptions.IgnoreCase) Then Throw New NotSupportedException(query)
            Dim names = Regex.Matches(query, "\bName\s*=\s*'([^']*)'", RegexOptions.IgnoreCase).Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToList()
            If names.Count = 0 Then Throw New NotSupportedException(query)
            Dim list As New List(Of WmiProcess)
            For Each p As Diagnostics.Process In Diagnostics.Process.GetProcesses()
                Dim name As String
                Try
                    name = p.ProcessName
                Catch ex As InvalidOperationException
                    Continue For ' it ended meanwhile: no longer running, as WMI would not list it
                End Try
                If names.Any(Function(n) String.Equals(name & ".exe", n, StringComparison.OrdinalIgnoreCase) OrElse String.Equals(name, n, StringComparison.OrdinalIgnoreCase)) Then
                    list.Add(New WmiProcess(p))
                End If
            Next
            Return list
        End Function
    End Class

    Public Class WmiProcess
        Private ReadOnly _Process As Diagnostics.Process

        Public Sub New(ByVal process As Diagnostics.Process)
            _Process = process
        End Sub

        Public Function Terminate() As Integer
            _Process.Kill()
            Return 0
        End Function
    End Class
End Namespace

Namespace System.Management
    Public Class ManagementClass
        Implements IDisposable
        Private ReadOnly _Path As String

        Public Sub New(ByVal path As String)
            _Path = path
        End Sub

        Public Function GetInstances() As ManagementObjectCollection
            If Not String.Equals(_Path, "Win32_OperatingSystem", StringComparison.OrdinalIgnoreCase) Then Throw New NotSupportedException(_Path)
            Dim caption As String = Environment.OSVersion.VersionString
            If IO.File.Exists("/etc/os-release") Then
                For Each line As String In IO.File.ReadAllLines("/etc/os-release")
                    If line.StartsWith("PRETTY_NAME=") Then caption = line.Substring(12).Trim(""""c)
                Next
            End If
            Dim os As New ManagementObject
            os.Properties("Caption") = caption
            Return New ManagementObjectCollection From {os}
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class ManagementObjectCollection
        Inherits List(Of ManagementObject)
        Implements IDisposable

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class ManagementObject
        Friend ReadOnly Properties As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Default Public ReadOnly Property Item(ByVal propertyName As String) As Object
            Get
                Return Properties(propertyName)
            End Get
        End Property
    End Class
End Namespace
