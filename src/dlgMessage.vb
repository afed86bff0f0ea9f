''' <summary>
''' The program's own message dialog: a text, the buttons asked for and an icon.
''' </summary>
Public Class dlgMessage
    Inherits Form

    ''' <summary>
    ''' Added first to Controls in the constructor, so WinForms docks it last and it fills whatever
    ''' the left icon strip and bottom button row leave.
    ''' </summary>
    Private _lblText As New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleLeft}
    Private _picIcon As New PictureBox With {.Dock = DockStyle.Left, .Width = 48, .SizeMode = PictureBoxSizeMode.CenterImage}
    ''' <summary>
    ''' Right-to-left flow puts the first button added at the right edge, so each button list passes
    ''' its default answer last.
    ''' </summary>
    Private _pnlButtons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 36, .FlowDirection = FlowDirection.RightToLeft}

    Public Sub New()
        Me.Text = clsMos.AppConstName
        Me.Icon = clsMosBase.GetMainIcon()
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.ClientSize = New Size(380, 130)
        Me.Controls.AddRange({_lblText, _picIcon, _pnlButtons})
    End Sub

    ''' <summary>
    ''' Shows the text modally and returns the button the learner pressed.
    ''' </summary>
    Public Overloads Function ShowDialog(ByVal text As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon) As DialogResult
        _lblText.Text = text
        Select Case icon
            Case MessageBoxIcon.Error : _picIcon.Image = SystemIcons.Error.ToBitmap()
            Case MessageBoxIcon.Question : _picIcon.Image = SystemIcons.Question.ToBitmap()
            Case MessageBoxIcon.Warning : _picIcon.Image = SystemIcons.Warning.ToBitmap()
            Case MessageBoxIcon.Information : _picIcon.Image = SystemIcons.Information.ToBitmap()
            ' Exclamation has the same value as Warning, so it shows the warning icon; only None
            ' or an undefined value clears the icon.
            Case Else : _picIcon.Image = Nothing
        End Select
        ' Buttons from an earlier call are removed, because callers reuse the single My.Forms
        ' instance.
        _pnlButtons.Controls.Clear()
        Select Case buttons
            Case MessageBoxButtons.YesNo
                _AddButtons({DialogResult.No, DialogResult.Yes}, {"いいえ", "はい"})
            Case MessageBoxButtons.OKCancel
                _AddButtons({DialogResult.Cancel, DialogResult.OK}, {"キャンセル", "OK"})
            ' Any other set, such as YesNoCancel, gets a lone OK.
            Case Else
                _AddButtons({DialogResult.OK}, {"OK"})
        End Select
        ' The pressed button's DialogResult closes the form and is returned; closing by the title
        ' bar returns Cancel.
        Return MyBase.ShowDialog()
    End Function

    ''' <summary>
    ''' texts(i) labels results(i), so texts must be at least as long as results.
    ''' </summary>
    Private Sub _AddButtons(ByVal results As DialogResult(), ByVal texts As String())
        For i As Integer = 0 To results.Length - 1
            _pnlButtons.Controls.Add(New Button With {.Text = texts(i), .DialogResult = results(i)})
        Next
    End Sub

    ''' <summary>
    ''' The text shown by the last ShowDialog.
    ''' </summary>
    Public ReadOnly Property MessageText As String
        Get
            ' This keeps the text after the dialog closes, until the next ShowDialog replaces it.
            Return _lblText.Text
        End Get
    End Property
End Class
