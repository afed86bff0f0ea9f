Imports Microsoft.Office.Interop.Excel

''' <summary>
''' Marking of exam 5: each task class marks a workbook staged in the Excel stand-in, as the exam form
''' does (TestHelpers.MarkTask), or after the project hooks that record what Mark compares with.
''' </summary>
Public Class MarkingExam5Tests

    ' TestHelpers first, so that the history folder is in the tests' own application data folder.
    Private Shared ReadOnly _Home As String = Home
    Private Shared ReadOnly WidthFile As String = Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup", "mogi5-project4.txt")

    Private Shared Sub DeleteFile(ByVal file As String)
        If IO.File.Exists(file) Then IO.File.Delete(file)
    End Sub

    <Fact>
    Public Sub TaskIsMarkedRightOrWrong()
        Dim stage = Sub(wb As Workbook, filled As Boolean)
                        Dim ws = AddSheet(wb, "売上集計")
                        wb.Names.Add("作成日", "=売上集計!$F$2")
                        If filled Then ws.Range("F2").Value = "2024/4/1"
                    End Sub
        Assert.True(MarkTask(5, 10, Sub(wb) stage(wb, False)))
        Assert.False(MarkTask(5, 10, Sub(wb) stage(wb, True)))
    End Sub

    ''' <summary>
    ''' What the task marks is missing: no sheet, no table, no recorded widths, no name, no exported
    ''' PDF. Some of these branches add no result at all, and an empty result must fail.
    ''' </summary>
    <Theory>
    <InlineData(8, "売上集計")>
    <InlineData(9, "7月")>
    <InlineData(10, "売上集計")>
    <InlineData(16, "増刊号")>
    <InlineData(20, "予約状況")>
    <InlineData(35, "請求書")>
    Public Sub MissingInputFails(ByVal questNo As Short, ByVal sheetName As String)
        DeleteFile(WidthFile)
        DeleteFile(Path.Combine(StudyPath(), "請求書.pdf"))
        Assert.False(MarkTask(5, questNo, Sub(wb) AddSheet(wb, sheetName)))
    End Sub

    ''' <summary>
    ''' The exported PDF must be one page. Its fingerprint (clsPdfData) cannot be made here, so only
    ''' the failing side is checked: a two-page export fails.
    ''' </summary>
    <Fact>
    Public Sub TwoPagePdfFails()
        Dim pdf As String = Path.Combine(StudyPath(), "請求書.pdf")
        Dim builder As New UglyToad.PdfPig.Writer.PdfDocumentBuilder
        builder.AddPage(UglyToad.PdfPig.Content.PageSize.A4)
        builder.AddPage(UglyToad.PdfPig.Content.PageSize.A4)
        File.WriteAllBytes(pdf, builder.Build())
        Try
            Assert.False(MarkTask(5, 35, Sub(wb) AddSheet(wb, "請求書")))
        Finally
            File.Delete(pdf)
        End Try
    End Sub

    ''' <summary>
    ''' The expected formulas are written with full-width symbols; a half-width answer must match.
    ''' </summary>
    <Theory>
    <InlineData(27, "8月入会者", "K", 4, 6, "=RANDBETWEEN(8001,8027)")>
    <InlineData(28, "年度別入会者", "K", 5, 10, "=AVERAGE(B{0}:I{0})")>
    <InlineData(33, "請求書", "G", 27, 27, "=税率対象合計*税率")>
    Public Sub HalfWidthFormulaMatches(ByVal questNo As Short, ByVal sheetName As String, ByVal column As String,
                                       ByVal firstRow As Integer, ByVal lastRow As Integer, ByVal formula As String)
        Assert.True(MarkTask(5, questNo, Sub(wb)
                                             Dim ws = AddSheet(wb, sheetName)
                                             For row = firstRow To lastRow
                                                 ws.Range(column & row).Formula = String.Format(formula, row)
                                             Next
                                         End Sub))
    End Sub

    ''' <summary>
    ''' Q5_29: a line chart without a title is right (the check was inverted); the category labels are
    ''' read from the chart part of the saved workbook.
    ''' </summary>
    <Fact>
    Public Sub LineChartWantsNoTitle()
        Dim xlsx As String = Path.Combine(Home, "q29.xlsx")
        Dim labels As String = String.Join("", Enumerable.Range(0, 8).Select(Function(i) String.Format("<c:pt idx=""{0}""><c:v>{1}年度</c:v></c:pt>", i, 2015 + i)))
        Using zip As New Ionic.Zip.ZipFile
            zip.AddEntry("xl/charts/chart1.xml", "<c:chartSpace xmlns:c=""http://schemas.openxmlformats.org/drawingml/2006/chart""><c:chart><c:plotArea><c:lineChart><c:ser><c:cat><c:strRef><c:strCache><c:ptCount val=""8""/>" &
                         labels & "</c:strCache></c:strRef></c:cat></c:ser></c:lineChart></c:plotArea></c:chart></c:chartSpace>")
            zip.Save(xlsx)
        End Using
        Dim stage = Sub(wb As Workbook, hasTitle As Boolean)
                        Dim chart As Chart = AddSheet(wb, "年度別入会者").ChartObjects.Add(0, 0, 300, 200).Chart
                        chart.ChartType = XlChartType.xlLine
                        chart.ChartStyle = 227
                        chart.HasTitle = hasTitle
                        chart.Axes(XlAxisType.xlValue).HasMajorGridlines = True
                        For row = 5 To 10
                            chart.SeriesCollection.NewSeries().Formula = String.Format("=SERIES(年度別入会者!$A${0},年度別入会者!$B$4:$I$4,年度別入会者!$B${0}:$I${0},{1})", row, row - 4)
                        Next
                    End Sub
        Assert.True(MarkTask(5, 29, Sub(wb) stage(wb, False), sourceFile:=xlsx))
        Assert.False(MarkTask(5, 29, Sub(wb) stage(wb, True), sourceFile:=xlsx))
    End Sub

    ''' <summary>
    ''' Q5_20 compares the widths with those that BeforeProject recorded before the learner worked:
    ''' Q5_19's hook in an exam (isTask False), its own in task practice.
    ''' </summary>
    <Theory>
    <InlineData(19, False)>
    <InlineData(20, True)>
    Public Sub WidthsRecordedBeforeTheProjectAreMarked(ByVal hookQuestNo As Short, ByVal isTask As Boolean)
        DeleteFile(WidthFile)
        Assert.True(MarkAfterBeforeProject(hookQuestNo, isTask, 6.5))
        Assert.False(MarkAfterBeforeProject(hookQuestNo, isTask, 8.38))
    End Sub

    ''' <summary>
    ''' 予約状況 with C at 6.5 is opened, the hook task's BeforeProject runs, then the learner sets
    ''' C:K to width and does the rest of task 20; Q5_20 marks it.
    ''' </summary>
    Private Shared Function MarkAfterBeforeProject(ByVal hookQuestNo As Short, ByVal isTask As Boolean, ByVal width As Double) As Boolean
        Dim path As String = IO.Path.Combine(StudyPath(), "mogi5-project4.xlsx")
        File.WriteAllBytes(path, {})
        Dim app As New clsExcelWindow
        app.OpenOffice()
        app.OpenFile(path)
        Dim ws = AddSheet(app.App.ActiveWorkbook, "予約状況")
        ws.Range("B:B").ColumnWidth = 10.5
        ws.Range("C:C").ColumnWidth = 6.5
        Dim hook As New clsExamQuest With {.ExamNo = 5, .QuestNo = hookQuestNo}
        NewTask(app, hook).BeforeProject(isTask)

        Dim labels = {"午前", "午後", "夜間"}
        ws.Range("C:K").ColumnWidth = width
        For c = 0 To 8
            Dim cell = ws.Range(ChrW(AscW("C"c) + c) & "5")
            cell.Value = labels(c Mod 3)
            cell.Borders(XlBordersIndex.xlEdgeTop).LineStyle = XlLineStyle.xlContinuous
            cell.Borders(XlBordersIndex.xlEdgeBottom).LineStyle = XlLineStyle.xlDouble
            cell.Borders(XlBordersIndex.xlEdgeLeft).LineStyle = If(c Mod 3 = 0, XlLineStyle.xlContinuous, XlLineStyle.xlDot)
        Next
        ws.Range("K5").Borders(XlBordersIndex.xlEdgeRight).LineStyle = XlLineStyle.xlContinuous
        Dim quest As New clsExamQuest With {.ExamNo = 5, .QuestNo = 20}
        NewTask(app, quest).SetMark(False)
        app.CloseOffice()
        Return quest.IsMarked AndAlso quest.IsRight
    End Function

    ''' <summary>Q5_19: one clustered column chart plotted by columns; a chart of another type is wrong.</summary>
    <Theory>
    <InlineData(XlChartType.xlColumnClustered, True)>
    <InlineData(XlChartType.xlLine, False)>
    Public Sub ClusteredColumnChartIsAsked(ByVal type As XlChartType, ByVal expected As Boolean)
        Assert.Equal(expected, MarkTask(5, 19, Sub(wb) AddSheet(wb, "利用料").ChartObjects.Add(0, 0, 300, 200).Chart.ChartType = type))
    End Sub
End Class
