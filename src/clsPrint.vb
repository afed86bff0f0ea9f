' Prints a snapshot of a Windows Forms control on one A4 portrait page. PrintControl looks for A4
' among the current printer's paper sizes and gives up with a message if there is none. Otherwise
' it captures the control into _MemoryImage, shows the print dialog and prints. The PrintPage
' handler draws that bitmap scaled by 0.8, and the bitmap is disposed once the dialog path
' finishes.
Imports System.Drawing.Printing

Public Class clsPrint
    Private _MemoryImage As Bitmap
    Private ReadOnly Shared _PaperSize As PaperKind = PaperKind.A4
    'フォームサイズをA4：620*860px
    'PDFサイズをA4：595.44*841.68dot
    'に変換するため、拡大率0.8を掛ける。
    Private Shared ReadOnly _Power As Single = 0.8F
    ''' <summary>
    '''  プリンタ設定がされているか
    ''' </summary>
    Public Shared ReadOnly Property IsSetPrinter() As Boolean
        Get
            ' True when at least one printer is installed; the default printer is not checked.
            Return PrinterSettings.InstalledPrinters.Count > 0
        End Get
    End Property
    Public Sub PrintControl(ByVal printControl As Windows.Forms.Control)
        Using prdCtrl As New PrintDocument
            Dim catchA4 As Boolean = False
            For Each ps As PaperSize In prdCtrl.PrinterSettings.PaperSizes
                ' The loop does not stop at the first match, so the last A4 entry the printer
                ' reports is used.
                If ps.Kind = _PaperSize Then
                    prdCtrl.DefaultPageSettings.PaperSize = ps
                    prdCtrl.DefaultPageSettings.Landscape = False
                    '縦向き
                    prdCtrl.DefaultPageSettings.Margins = New Margins(20, 0, 10, 0)
                    ' With OriginAtMargins set, drawing starts at the margin: the image's 20,20
                    ' offset lands 40 hundredths of an inch from the left and 30 from the top.
                    prdCtrl.OriginAtMargins = True
                    catchA4 = True
                End If
            Next
            If catchA4 Then
                'イメージとしてフォームを取り込む
                _MemoryImage = _CaptureForm(printControl)
                ' The handler reads _MemoryImage, so the bitmap must exist until Print returns.
                ' The Finally below disposes it only after that.
                AddHandler prdCtrl.PrintPage, AddressOf prdCtrl_PrintPage

                Using prtSetting As New PrintDialog()
                    prtSetting.UseEXDialog = True
                    prtSetting.Document = prdCtrl
                    Try
                        If prtSetting.ShowDialog() = DialogResult.OK Then
                            prdCtrl.Print()
                        End If
                    Finally
                        _MemoryImage.Dispose()
                    End Try
                End Using
            Else
                My.Forms.dlgMessage.ShowDialog("用紙のサイズにA4が指定できませんでした。", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End Using
    End Sub
    Private Function _CaptureForm(ByVal ctrl As Windows.Forms.Control) As Bitmap
        ' These Graphics are used only to give the new bitmap the screen's resolution and are
        ' disposed before returning. The caller owns the returned bitmap.
        Dim captureGraphics As Graphics = ctrl.CreateGraphics()
        ' DrawToBitmap draws the whole control, a form with its title bar and borders.
        Dim captureBitmap As Bitmap = New Bitmap(ctrl.Width, ctrl.Height, captureGraphics)
        ctrl.DrawToBitmap(captureBitmap, New Rectangle(0, 0, ctrl.Width, ctrl.Height))

        captureGraphics.Dispose()
        Return captureBitmap
    End Function

    Private Sub prdCtrl_PrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs)
        ' HasMorePages is left False, so exactly one page prints. A 620×860 form is drawn at
        ' 496×688 page units.
        e.Graphics.DrawImage(_MemoryImage, 20, 20, CInt(_MemoryImage.Width * _Power), CInt(_MemoryImage.Height * _Power))
    End Sub

End Class
