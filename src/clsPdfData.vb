Imports UglyToad.PdfPig

''' <summary>
''' Reads an exported PDF: whether it could be read, its page count and, for each page, a digits-only
''' fingerprint of its content (each letter's rounded position, left and bottom, as two 3-digit groups,
''' in the order the page draws them).
''' </summary>
Public Class clsPdfData
    Private _IsExists As Boolean = False
    Private _BinaryStrings As New List(Of String)

    Public Sub GetPdfData(ByVal path As String)
        _IsExists = False
        _BinaryStrings.Clear()
        Try
            Using doc As PdfDocument = PdfDocument.Open(path)
                For Each page As Content.Page In doc.GetPages()
                    Dim sb As New System.Text.StringBuilder
                    For Each letter As Content.Letter In page.Letters
                        sb.AppendFormat("{0:000}{1:000}", Math.Min(999, Math.Max(0, CInt(letter.StartBaseLine.X))), Math.Min(999, Math.Max(0, CInt(letter.StartBaseLine.Y))))
                    Next
                    _BinaryStrings.Add(sb.ToString())
                Next
            End Using
            _IsExists = True
        Catch ex As Exception
            _BinaryStrings.Clear()
        End Try
    End Sub

    Public ReadOnly Property IsExists As Boolean
        Get
            Return _IsExists
        End Get
    End Property

    Public ReadOnly Property Page As Integer
        Get
            Return _BinaryStrings.Count
        End Get
    End Property

    Public ReadOnly Property BinaryString(ByVal pageIndex As Integer) As String
        Get
            Return _BinaryStrings(pageIndex)
        End Get
    End Property
End Class
