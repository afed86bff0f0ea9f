' Marks whether the 集計 sheet holds exactly one chart, and whether that chart is visible, is a 3-D
' clustered column chart, plots C16:H16 against the C3:H3 labels and sits at or to the right of
' column I. The first pass counts charts among all shapes. Only when the count is one does a
' second pass inspect the chart shape. Any exception, such as a chart with no series, records a
' failure.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Excel
Public Class Q4_33
    Inherits Q4Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim res As New clsResult


        Try

            logger.Info("QE01")

            Dim tmpSheetNo As Integer = findSheetNumber("集計")
            If (tmpSheetNo > 0) Then
                Dim tmpBook As Workbook = _Excel.App.ActiveWorkbook

                Dim tmpSheet As _Worksheet = tmpBook.Sheets(tmpSheetNo)

                Dim tmpCntChart As Integer = 0


                'グラフの数をカウント
                If tmpSheet.Shapes.Count > 0 Then
                    For ChartNo As Integer = 1 To tmpSheet.Shapes.Count
                        If tmpSheet.Shapes.Item(ChartNo).Type = MsoShapeType.msoChart Then
                            tmpCntChart += 1
                        End If
                    Next
                End If

                ' Other shapes, such as pictures, may sit beside the single chart, but two charts
                ' or none fail.
                If (tmpSheet.Shapes.Count > 0 And tmpCntChart = 1) Then
                    For ChartNo As Integer = 1 To tmpSheet.Shapes.Count


                        '対象要素がグラフの場合
                        If tmpSheet.Shapes.Item(ChartNo).Type = MsoShapeType.msoChart Then
                            '表示状態
                            res.AddResult(tmpSheet.Shapes.Item(ChartNo).Visible = MsoTriState.msoTrue)

                            'グラフの種類をチェック
                            Dim tmpchartObject As ChartObject = tmpSheet.Shapes.Item(ChartNo).OLEFormat.Object
                            Dim cht As Chart = tmpchartObject.Chart

                            res.AddResult(cht.ChartType = XlChartType.xl3DColumnClustered)

                            ' Only the first series is inspected, so extra series do not affect
                            ' this check.
                            Dim tmpSeries As Series = cht.SeriesCollection(1)

                            'フォーミュラの内容を確認

                            res.AddResult(CompFormula(tmpSeries.Formula, "=SERIES(,集計!$C$3:$H$3,集計!$C$16:$H$16,1)") OrElse
                                              CompFormula(tmpSeries.Formula, "=SERIES(集計!$B$16,集計!$C$3:$H$3,集計!$C$16:$H$16,1)"))

                            With tmpSheet.Shapes.Item(ChartNo)
                                ' The shape's Left is compared in points with the left edge of I3,
                                ' so the chart must not start over columns A to H.
                                res.AddResult(.Left >= CDbl(tmpSheet.Range("I3").Left))
                            End With
                        End If
                    Next
                Else
                    res.AddResult(False)
                End If
            Else
                res.AddResult(False)
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            res.AddResult(False)
        End Try

        logger.Info("QE02")

        Return res.IsRight

    End Function
End Class
