' Grades a single treemap chart on the 施設利用状況 sheet. It uses the object model to check the chart's
' visibility, type, title, style and legend. It then exports the workbook to XML with
' WriteExcelXML and reads xl/workbook.xml and xl/charts/chartEx1.xml. From these it confirms that
' the chart's category and value data resolve, through defined names, to B4:C14 and D4:D14 on that
' sheet. DeleteExcelXML in Finally removes the export folder on every path.
Option Compare Text
Imports Microsoft.Office.Interop
Imports log4net

Public Class Q1_23
    Inherits Q1Base
    Private logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean

        Dim ret As New clsResult
        Dim wkdir As String = ""
        Try
            logger.Info("QE01")
            Dim sheet_no As Integer = findSheetNumber("施設利用状況")
            If sheet_no > 0 Then
                Dim ws As Excel._Worksheet = CType(_Excel.App.ActiveWorkbook.Sheets(sheet_no), Excel._Worksheet)
                Dim chart_cnt As Integer = 0
                ' Only shapes of the chart type are counted. Pictures, text boxes and other shapes
                ' do not affect the count.
                If ws.Shapes.Count > 0 Then
                    For cnt As Integer = 1 To ws.Shapes.Count
                        If ws.Shapes.Item(cnt).Type = Microsoft.Office.Core.MsoShapeType.msoChart Then
                            chart_cnt += 1
                        End If
                    Next
                End If
                ' Zero charts or more than one both fail, so the checks below can assume exactly
                ' one chart.
                If chart_cnt = 1 Then
                    For cnt As Integer = 1 To ws.Shapes.Count
                        If ws.Shapes.Item(cnt).Type = Microsoft.Office.Core.MsoShapeType.msoChart Then
                            ret.AddResult(ws.Shapes.Item(cnt).Visible = True)
                            ' Because exactly one chart shape exists, the first ChartObject is
                            ' taken as that chart.
                            Dim chartEx As Excel.Chart = CType(ws.ChartObjects(1), Excel.ChartObject).Chart
                            ret.AddResult(chartEx.ChartType = Excel.XlChartType.xlTreemap)
                            ret.AddResult(chartEx.HasTitle)
                            ret.AddResult(chartEx.ChartTitle.Text = "グラフ タイトル")
                            ret.AddResult(chartEx.ChartTitle.Position = Excel.XlChartElementPosition.xlChartElementPositionAutomatic)
                            ' The style number is compared as a Double to match the value the
                            ' chart reports.
                            ret.AddResult(CDbl(chartEx.ChartStyle) = 410)
                            ret.AddResult(chartEx.HasLegend)
                            ret.AddResult(chartEx.Legend.Position = Excel.XlLegendPosition.xlLegendPositionTop)
                        End If

                    Next
                Else
                    ret.AddResult(False)
                End If
                ' The namespace manager is registered on namexml's name table only. The lookups
                ' below use plain tag names.
                Dim namexml As New Xml.XmlDocument()
                Dim chartxml As New Xml.XmlDocument()
                Dim XmlNameTbl As System.Xml.XmlNameTable = namexml.NameTable
                Dim XmlNameSpaceMgr As New System.Xml.XmlNamespaceManager(XmlNameTbl)
                clsXml.AddNamespace(XmlNameSpaceMgr)

                wkdir = WriteExcelXML(_Excel.App)
                If wkdir.Length <= 0 Then
                    Return False
                End If


                namexml.LoadXml(My.Computer.FileSystem.ReadAllText(IO.Path.Combine(wkdir, "xl", "workbook.xml")))
                ' The part name chartEx1.xml is fixed, so the treemap is expected to be the
                ' workbook's first extended-type chart.
                chartxml.LoadXml(My.Computer.FileSystem.ReadAllText(IO.Path.Combine(wkdir, "xl", "charts", "chartEx1.xml")))
                Dim NameNode As Xml.XmlElement = namexml.DocumentElement
                Dim chartNode As Xml.XmlElement = chartxml.DocumentElement
                Dim definedNames As Xml.XmlNodeList = NameNode.GetElementsByTagName("definedNames")
                Dim strDims As Xml.XmlNodeList = chartNode.GetElementsByTagName("cx:strDim")
                Dim numDims As Xml.XmlNodeList = chartNode.GetElementsByTagName("cx:numDim")
                ' The first child of the first cx:strDim and of the first cx:numDim holds the
                ' reference text the chart uses. These texts are matched against defined-name
                ' names below.
                Dim strRef As String = strDims(0).ChildNodes(0).InnerText
                Dim numsRef As String = numDims(0).ChildNodes(0).InnerText
                Dim checkCnt = 0
                For cnt1 As Integer = 0 To definedNames.Item(0).ChildNodes.Count - 1
                    ' String.Contains is an ordinal, case-sensitive search that Option Compare
                    ' Text does not affect. Because of the ElseIf, a name that contains both
                    ' references counts only as the category range.
                    If definedNames.Item(0).ChildNodes(cnt1).Attributes("name").Value.Contains(strRef) Then
                        ret.AddResult(definedNames.Item(0).ChildNodes(cnt1).InnerText = "施設利用状況!$B$4:$C$14")
                        checkCnt += 1
                    ElseIf definedNames.Item(0).ChildNodes(cnt1).Attributes("name").Value.Contains(numsRef) Then
                        ret.AddResult(definedNames.Item(0).ChildNodes(cnt1).InnerText = "施設利用状況!$D$4:$D$14")
                        checkCnt += 1
                    End If
                Next
                ' Exactly two matching defined names are required. With none, one, or three
                ' matches, this final check fails even if every range compared above was right.
                ret.AddResult(checkCnt = 2)
            Else
                ret.AddResult(False)
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            ret.AddResult(False)
        Finally
            DeleteExcelXML(wkdir)
        End Try

        logger.Info("QE02")

        Return ret.IsRight

    End Function
End Class
