' Checks the freeze-pane setup of the workbook's first window on a named detail worksheet. It
' remembers whether the named chart sheet or a worksheet is active, turns screen updating off, and
' activates the detail sheet. It then records the checks and reactivates what was active before.
' Finally turns screen updating back on whatever happens.
Option Compare Text

Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Excel

Public Class Q2_30
    Inherits Q2Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim retv As New clsResult

        Try
            logger.Info("QE01")

            Dim sheet As _Worksheet = Nothing
            Dim chart As _Chart = Nothing
            Dim wbk As Workbook

            ' Exactly one of chart and sheet is set here, and the branch after the checks relies
            ' on this to reactivate the right one.
            If _Excel.App.ActiveSheet.Name = "支店別売上グラフ" Then
                chart = _Excel.App.ActiveChart
            Else
                sheet = _Excel.App.ActiveSheet
            End If

            _Excel.App.ScreenUpdating = False

            Dim sn As Integer = findSheetNumber("売上明細")
            If sn > 0 Then

                wbk = _Excel.App.ActiveWorkbook
                Dim sheet2 As _Worksheet
                sheet2 = _Excel.App.ActiveWorkbook.Sheets.Item(sn)
                Dim wd As Window = wbk.Windows(1)
                ' FreezePanes, SplitColumn and Panes describe the sheet active in the window, so
                ' this activation must come before the checks.
                sheet2.Activate()

                retv.AddResult(wd.FreezePanes = True)
                ' SplitColumn 1 with SplitRow 0 means only column A is frozen and no rows are.
                retv.AddResult(wd.SplitColumn = 1)
                retv.AddResult(wd.SplitRow = 0)
                ' The left pane must show A1 and start at column 1, so the frozen column is A
                ' itself and not a scrolled-to column.
                retv.AddResult(wd.Panes(1).VisibleRange.Address(ReferenceStyle:=XlReferenceStyle.xlA1).Contains("$A$1"))
                retv.AddResult(wd.Panes(1).ScrollColumn = 1)

                If IsNothing(chart) Then
                    ' KeepHandleのための遅延
                    System.Threading.Thread.Sleep(1000)
                    sheet.Activate()
                Else
                    chart.Activate()
                End If

            Else
                retv.AddResult(False)
            End If

        Catch ex As Exception
            logger.Warn("QE03")
            retv.AddResult(False)
        Finally
            Try
                _Excel.App.ScreenUpdating = True
            Catch ex As Exception

            End Try
        End Try

        logger.Info("QE02")
        Return retv.IsRight
    End Function

End Class
