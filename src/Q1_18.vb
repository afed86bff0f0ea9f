' Grades a pie chart on the worksheet named 店舗別売上 in two passes. It first reads chart properties
' through the Excel interop object model, then saves the workbook as XML and inspects the category
' labels cached in chart1.xml. Every check appends one Boolean to objResult, and Mark returns
' objResult.IsRight. Option Compare Text makes the string "=" tests in this file, such as the
' title and label comparisons, ignore case. The XML folder is always passed to DeleteExcelXML in
' Finally, whatever path the checks take.
Option Compare Text

Imports log4net
Imports Microsoft.Office.Interop.Excel
Imports Microsoft.Office.Interop

Imports MOS365.clsExcelQuest

Public Class Q1_18
    Inherits Q1Base
    ''' <summary>
    ''' The logger is keyed to the declaring type, so QE01, QE02 and QE03 entries show up under this
    ''' class.
    ''' </summary>
    Dim logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>
    ''' Any exception in the checks is caught and recorded as a False result instead of propagating.
    ''' If WriteExcelXML yields no folder, Mark returns False directly and skips the final QE02 log
    ''' line.
    ''' </summary>
    Protected Overrides Function Mark() As Boolean
        Dim objResult As New clsResult
        Dim xmlFolder = ""
        Try
            logger.Info("QE01")
            '「1」参照

            Dim idx As Integer = findSheetNumber("店舗別売上")
            Dim ws As Worksheet = DirectCast(_Excel.App.ActiveWorkbook.Sheets(idx), Worksheet)

            ' The chart graded below is the one behind the first shape on the sheet.
            Dim cht As Chart = DirectCast(ws.Shapes.Item(1).OLEFormat.Object, ChartObject).Chart
            ' When a chart is the active selection, it is deselected and cell E3 is selected
            ' before the checks run.
            If _Excel.App.ActiveChart IsNot Nothing Then
                cht.Deselect()
                ws.Range("E3").Select()
            End If
            '①            
            'P1_19_3.xlsxの現在開かれているシートを対象に、
            'チャートが円グラフであり、以下の通りになっているかどうかを判定するプログラムを作成してください。
            If idx > 0 Then
                If ws.Shapes.Count > 0 Then
                    If ws.Shapes.Item(1).Type = Microsoft.Office.Core.MsoShapeType.msoChart Then
                        '1.グラフタイトルが表示されており、「店舗別売上金額」に設定されている
                        objResult.AddResult(cht.HasTitle)
                        objResult.AddResult(cht.ChartTitle.Text = "店舗別売上金額")

                        '2.グラフタイトル位置は中央、上である
                        objResult.AddResult(cht.ChartTitle.Position = XlChartElementPosition.xlChartElementPositionAutomatic)
                        ' Top is compared exactly, in points, so a title at 2.5 fails this check.
                        objResult.AddResult(cht.ChartTitle.Top = 2)

                        '3.円グラフであり、2-D円、スタイル3である
                        objResult.AddResult(cht.ChartType = XlChartType.xlPie)
                        ' ChartStyle is converted to Double and must equal exactly 251.
                        objResult.AddResult(CDbl(cht.ChartStyle) = 251)

                        '4.凡例が表示されている
                        objResult.AddResult(cht.HasLegend)

                        '5.データラベルが際の位置にパーセントで表示されている
                        ' A pie chart has no axes (asking for one throws).
                        objResult.AddResult(cht.Axes.Count = 0)

                        Dim ser As SeriesCollection = cht.SeriesCollection()
                        ' A series with data labels adds three results: position, percentage shown
                        ' and category name hidden. A series without labels adds one False.
                        For Each s As Microsoft.Office.Interop.Excel.Series In ser

                            Dim dl As DataLabels = s.DataLabels()
                            If s.HasDataLabels Then
                                objResult.AddResult(dl.Position = XlDataLabelPosition.xlLabelPositionBestFit)
                                objResult.AddResult(dl.ShowPercentage)
                                objResult.AddResult(Not dl.ShowCategoryName)
                            Else
                                objResult.AddResult(False)
                            End If

                        Next

                    End If
                Else
                    objResult.AddResult(False)
                End If
            Else
                objResult.AddResult(False)
            End If

            '</pieChart>
            'chart1.xml
            '  <c:cat>
            '          <c:strRef>
            '            <c:f>店舗別売上!$A$3:$A$9</c:f>
            '            <c:strCache>
            '              <c:ptCount val="7"/>
            '              <c:pt idx="0">
            '                <c:v>秋葉原</c:v>
            '              </c:pt>
            '              <c:pt idx="1">
            '                <c:v>吉祥寺</c:v>
            '              </c:pt>
            '              <c:pt idx="2">
            '                <c:v>錦糸町</c:v>
            '              </c:pt>
            '              <c:pt idx="3">
            '                <c:v>新宿</c:v>
            '              </c:pt>
            '              <c:pt idx="4">
            '                <c:v>八王子</c:v>
            '              </c:pt>
            '              <c:pt idx="5">
            '                <c:v>横浜</c:v>
            '              </c:pt>
            '            </c:strCache>
            '            <c:extLst>
            '              <c:ext xmlns:c15="http://schemas.microsoft.com/office/drawing/2012/chart" uri="{02D57815-91ED-43cb-92C2-25804820EDAC}">
            '                <c15:fullRef>
            '                  <c15:sqref>店舗別売上!$A$3:$A$9</c15:sqref>
            '                </c15:fullRef>
            '              </c:ext>
            '            </c:extLst>
            '          </c:strRef>
            '        </c:cat>
            Dim xmlDoc As System.Xml.XmlDocument = New System.Xml.XmlDocument()
            '名前空間マネージャーを作成
            Dim xmlNT As System.Xml.XmlNameTable = xmlDoc.NameTable
            Dim xmlNsMgr As System.Xml.XmlNamespaceManager = New System.Xml.XmlNamespaceManager(xmlNT)
            '名前空間を登録
            clsXml.AddNamespace(xmlNsMgr)
            '保存のため一旦閉じる
            xmlFolder = WriteExcelXML(_Excel.App)
            ' An empty path means the XML export produced nothing to inspect.
            If xmlFolder.Length <= 0 Then
                Return False
            End If

            ' chart1.xml is read from the xl\charts folder beneath xmlFolder.
            Dim document = My.Computer.FileSystem.ReadAllText(System.IO.Path.Combine(xmlFolder, "xl", "charts", "chart1.xml"))
            xmlDoc.LoadXml(document)
            ' The c: prefix resolves only through the namespaces clsXml.AddNamespace registered on
            ' xmlNsMgr. Only the first matching strCache is examined.
            Dim xmlNodes As System.Xml.XmlNodeList = xmlDoc.SelectNodes("//c:plotArea/c:pieChart/c:ser/c:cat/c:strRef/c:strCache", xmlNsMgr)
            If xmlNodes.Count > 0 Then
                Dim node = xmlNodes.Item(0)
                ' In strCache, child 0 is ptCount and children 1 to 6 are the pt elements, for a
                ' count of 7. extLst sits beside strCache, not inside it. So
                ' ChildNodes(1).ChildNodes(0) is the c:v of idx 0, whose text is 秋葉原.
                objResult.AddResult(node.ChildNodes.Count = 7)
                objResult.AddResult(node.ChildNodes(1).ChildNodes(0).InnerText = "秋葉原")
                objResult.AddResult(node.ChildNodes(2).ChildNodes(0).InnerText = "吉祥寺")
                objResult.AddResult(node.ChildNodes(3).ChildNodes(0).InnerText = "錦糸町")
                objResult.AddResult(node.ChildNodes(4).ChildNodes(0).InnerText = "新宿")
                objResult.AddResult(node.ChildNodes(5).ChildNodes(0).InnerText = "八王子")
                objResult.AddResult(node.ChildNodes(6).ChildNodes(0).InnerText = "横浜")
            Else
                ' No matching strCache, for example when the chart is not a pie chart, counts as
                ' one failed check.
                objResult.AddResult(False)
            End If

        Catch ex As Exception
            objResult.AddResult(False)
            logger.Warn("QE03")
        Finally
            ' This also runs after the early Return, so DeleteExcelXML receives the empty string
            ' when no folder was written.
            DeleteExcelXML(xmlFolder)
        End Try

        logger.Info("QE02")
        Return objResult.IsRight
    End Function

End Class
