''' <summary>
''' Collects the checks of one marking. The task is right only if at least one check was added
''' and every check passed.
''' </summary>
Public Class clsResult
    Private _Count As Integer
    Private _AllRight As Boolean = True

    Public Sub New()
    End Sub

    Public Sub AddResult(ByVal result As Boolean)
        _Count += 1
        _AllRight = _AllRight And result
    End Sub

    Public ReadOnly Property IsRight As Boolean
        Get
            Return _Count > 0 AndAlso _AllRight
        End Get
    End Property
End Class
