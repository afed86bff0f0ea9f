' Grades a line chart on the 年度別入会者 sheet in two ways: through Excel interop and through the saved
' chart XML. Chart type, title, style, legend position and value-axis gridlines are read from the
' first shape's Chart. Six SERIES formulas must each link one row of A5:I10 to the B4:I4
' categories. The workbook is then written out as XML so the category cache in chart1.xml can be
' checked for eight labels, and the Finally block removes that output on every path.
Option Compare Text

Imports log4net

''' <summary>
''' 問29
''' 年度別入会者から9番目までのデータ要素を含む折れ線グラフを作成してください。
''' 作成したグラフに対し、以下の要件を実行してください。
''' (1) 年度別入会者シートのセル範囲A4:I10のデータを使用して、グラフを作成する。
''' (2) グラフの種類を「折れ線」とする。
''' (3) グラフタイトルは設定せず、非表示とする。
''' (4) グラフスタイル227を適用する。
''' (5) グラフ凡例をグラフの下に表示する。
''' (6) グラフの目盛線として主目盛(縦(値)軸))を表示する。
''' (7) シート全体のデータの値の大きさを確認できるようにする。
''' </summary>
Public Class Q5_29
    Inherits Q5Base

    Private logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    '===========================================================================
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        ' path is declared outside Try so that Finally can hand it to DeleteExcelXML after an
        ' exception or an early return.
        Dim path As String = ""

        Try

            logger.Info("QE01")
            ' (1) 年度別入会者
            Dim sheetNo As Integer = findSheetNumber("年度別入会者")
            If sheetNo > 0 Then
                Dim ws As Microsoft.Office.Interop.Excel._Worksheet = _Excel.App.ActiveWorkbook.Sheets(sheetNo)


                ' Only the first shape is examined. If the sheet has no shapes, or that shape is
                ' not a chart object, the Item call or the cast throws and the catch records a
                ' failure.
                Dim cco1 As Microsoft.Office.Interop.Excel.ChartObject = ws.Shapes.Item(1).OLEFormat.Object

                Dim chart As Microsoft.Office.Interop.Excel.Chart = cco1.Chart


                ' ②グラフの種類を「折れ線」とする。
                result.AddResult(chart.ChartType = Microsoft.Office.Interop.Excel.XlChartType.xlLine)
                ' ③グラフタイトルは設定せず、非表示とする。
                result.AddResult(Not chart.HasTitle)
                ' ④グラフスタイル227を適用する。
                result.AddResult(CInt(chart.ChartStyle) = 227)
                ' ⑤グラフ凡例をグラフの下に表示する。
                If chart.HasLegend Then
                    result.AddResult(chart.Legend.Position = Microsoft.Office.Interop.Excel.XlLegendPosition.xlLegendPositionBottom)
                Else
                    result.AddResult(False)
                End If
                ' ⑥グラフの目盛線として主目盛(縦(値)軸))を表示する。
                Dim axis As Microsoft.Office.Interop.Excel.Axis = chart.Axes(Microsoft.Office.Interop.Excel.XlAxisType.xlValue, Microsoft.Office.Interop.Excel.XlAxisGroup.xlPrimary)
                result.AddResult(axis.HasMajorGridlines)
                ' ⑦シート全体のデータの値の大きさを確認できるようにする。
                result.AddResult(clsExcelQuest.CompFormula(CType(chart.SeriesCollection(1), Microsoft.Office.Interop.Excel.Series).Formula, "=SERIES(年度別入会者!$A$5,年度別入会者!$B$4:$I$4,年度別入会者!$B$5:$I$5,1)"))
                result.AddResult(clsExcelQuest.CompFormula(CType(chart.SeriesCollection(2), Microsoft.Office.Interop.Excel.Series).Formula, "=SERIES(年度別入会者!$A$6,年度別入会者!$B$4:$I$4,年度別入会者!$B$6:$I$6,2)"))
                result.AddResult(clsExcelQuest.CompFormula(CType(chart.SeriesCollection(3), Microsoft.Office.Interop.Excel.Series).Formula, "=SERIES(年度別入会者!$A$7,年度別入会者!$B$4:$I$4,年度別入会者!$B$7:$I$7,3)"))
                result.AddResult(clsExcelQuest.CompFormula(CType(chart.SeriesCollection(4), Microsoft.Office.Interop.Excel.Series).Formula, "=SERIES(年度別入会者!$A$8,年度別入会者!$B$4:$I$4,年度別入会者!$B$8:$I$8,4)"))
                result.AddResult(clsExcelQuest.CompFormula(CType(chart.SeriesCollection(5), Microsoft.Office.Interop.Excel.Series).Formula, "=SERIES(年度別入会者!$A$9,年度別入会者!$B$4:$I$4,年度別入会者!$B$9:$I$9,5)"))
                result.AddResult(clsExcelQuest.CompFormula(CType(chart.SeriesCollection(6), Microsoft.Office.Interop.Excel.Series).Formula, "=SERIES(年度別入会者!$A$10,年度別入会者!$B$4:$I$4,年度別入会者!$B$10:$I$10,6)"))

                'xmlを展開
                Dim xml1 As New Xml.XmlDocument
                Dim nt As Xml.XmlNameTable = xml1.NameTable
                Dim manager As Xml.XmlNamespaceManager = New Xml.XmlNamespaceManager(nt)
                ' The XPath below uses the c: prefix, so that prefix must be registered on this
                ' manager before SelectNodes runs.
                clsXml.AddNamespace(manager)

                path = clsExcelQuest.WriteExcelXML(_Excel.App)

                ' An empty path means no XML was written. The Return still runs the Finally
                ' cleanup but skips the closing log line.
                If path.Length <= 0 Then
                    Return False
                End If

                xml1.LoadXml(My.Computer.FileSystem.ReadAllText(IO.Path.Combine(path, "xl", "charts", "chart1.xml")))
                ' Only the first matching category cache is read, because the SERIES checks above
                ' already require every series to share B4:I4.
                Dim nodes As Xml.XmlNodeList = xml1.SelectNodes("//c:plotArea/c:lineChart/c:ser/c:cat/c:strRef/c:strCache", manager)
                If nodes.Count > 0 Then
                    Dim node As Xml.XmlNode = nodes(0)
                    ' In an OOXML string cache, the first child is the point count and each later
                    ' child is a point whose first child holds its text. So nine children mean
                    ' eight labels, found at indices 1 to 8.
                    result.AddResult(node.ChildNodes.Count = 9)
                    result.AddResult(node.ChildNodes(1).ChildNodes(0).InnerText = "2015年度")
                    result.AddResult(node.ChildNodes(2).ChildNodes(0).InnerText = "2016年度")
                    result.AddResult(node.ChildNodes(3).ChildNodes(0).InnerText = "2017年度")
                    result.AddResult(node.ChildNodes(4).ChildNodes(0).InnerText = "2018年度")
                    result.AddResult(node.ChildNodes(5).ChildNodes(0).InnerText = "2019年度")
                    result.AddResult(node.ChildNodes(6).ChildNodes(0).InnerText = "2020年度")
                    result.AddResult(node.ChildNodes(7).ChildNodes(0).InnerText = "2021年度")
                    result.AddResult(node.ChildNodes(8).ChildNodes(0).InnerText = "2022年度")
                Else
                    result.AddResult(False)
                End If

            Else
                result.AddResult(False)
            End If

        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        Finally
            Call clsExcelQuest.DeleteExcelXML(path)
        End Try

        logger.Info("QE02")
        Return result.IsRight
    End Function

End Class
