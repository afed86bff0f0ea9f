' Marks the chart on the 担当者別集計 sheet. Each shape on the sheet is visited, non-chart shapes are
' skipped, and a chart titled 担当者別売上集計 must report a ChartColor of 13.
Option Compare Text

Imports MOS365.clsOfficeQuest
Imports Microsoft.Office.Interop

Public Class Q1_12
    Inherits MOS365.Q1Base

    Dim logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult()

        Try
            logger.Info("QE01")
            Dim sheetnumber As Integer = Me.findSheetNumber("担当者別集計")
            If sheetnumber > 0 Then
                Dim targetSheet As Excel._Worksheet = CType(_Excel.App.ActiveWorkbook.Sheets(sheetnumber), Excel._Worksheet)
                ' A sheet without any shapes fails; shapes that are not charts are skipped and add
                ' no result.
                If targetSheet.Shapes.Count > 0 Then
                    For i As Integer = 1 To targetSheet.Shapes.Count
                        If targetSheet.Shapes.Item(i).Type = Microsoft.Office.Core.MsoShapeType.msoChart Then
                            ' The shape's OLE object is the ChartObject container, whose Chart
                            ' holds the title and color settings.
                            Dim targetChart As Excel.Chart = CType(targetSheet.Shapes.Item(i).OLEFormat.Object, Excel.ChartObject).Chart
                            ' Every chart with a different title appends False alongside the
                            ' titled chart's result.
                            If targetChart.ChartTitle.Text = "担当者別売上集計" Then
                                result.AddResult(CType(targetChart.ChartColor, Integer) = 13)
                            Else
                                result.AddResult(False)
                            End If
                        End If
                    Next
                Else
                    result.AddResult(False)
                End If
            Else
                result.AddResult(False)
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        End Try

        logger.Info("QE02")
        Return result.IsRight

    End Function


End Class
