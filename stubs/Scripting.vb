' Stands in for the Scripting runtime's FileSystemObject (COM, absent here): only CopyFolder.
Namespace Scripting
    Public Class FileSystemObjectClass

        ''' <summary>
        ''' Copies the source folder's files and subfolders into destination, which is created if
        ''' missing.
        ''' </summary>
        Public Sub CopyFolder(ByVal source As String, ByVal destination As String, Optional ByVal overWriteFiles As Boolean = True)
            IO.Directory.CreateDirectory(destination)
            For Each f As String In IO.Directory.GetFiles(source)
                IO.File.Copy(f, IO.Path.Combine(destination, IO.Path.GetFileName(f)), overWriteFiles)
            Next
            For Each d As String In IO.Directory.GetDirectories(source)
                CopyFolder(d, IO.Path.Combine(destination, IO.Path.GetFileName(d)), overWriteFiles)
            Next
        End Sub

    End Class
End Namespace
