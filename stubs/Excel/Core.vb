' Stand-in for Office (Microsoft.Office.Core) and the VBA editor (Microsoft.Vbe.Interop), parts of
' Excel, a host program these machines lack: a plain in-memory model that holds what a caller sets.
Namespace Microsoft.Office.Core

    Public Enum MsoShapeType
        msoAutoShape = 1
        msoChart = 3
        msoPicture = 13
    End Enum

    Public Enum MsoTriState
        msoTrue = -1
        msoFalse = 0
    End Enum

    ''' <summary>Command bars by name. Their visibility is kept for the process, as Excel keeps it from one
    ''' session to the next; "Ribbon" is the one bar known here, and another name throws.</summary>
    Public Class CommandBars
        Private Shared ReadOnly Bars As New Dictionary(Of String, CommandBar)(StringComparer.OrdinalIgnoreCase) From {
            {"Ribbon", New CommandBar With {.Visible = True}}}

        Default Public ReadOnly Property Item(Index As Object) As CommandBar
            Get
                Return Bars(CStr(Index))
            End Get
        End Property
    End Class

    Public Class CommandBar
        Public Property Visible As Boolean
    End Class

    ''' <summary>Document properties by name (Item(name).Value); a name not listed throws, as in Office.</summary>
    Public Class DocumentProperties
        Private ReadOnly _p As New Dictionary(Of String, DocumentProperty)(StringComparer.OrdinalIgnoreCase)

        Friend Sub New(ParamArray names As String())
            For Each n In names
                _p(n) = New DocumentProperty
            Next
        End Sub

        Default Public ReadOnly Property Item(Index As Object) As DocumentProperty
            Get
                Return _p(CStr(Index))
            End Get
        End Property
    End Class

    Public Class DocumentProperty
        Public Property Value As Object = ""
    End Class

End Namespace

Namespace Microsoft.Vbe.Interop

    ''' <summary>Placeholder: the program only imports this namespace.</summary>
    Public Class VBE
    End Class

End Namespace
