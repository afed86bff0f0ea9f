Imports Microsoft.Office.Interop.Excel

''' <summary>
''' Marking of exam 2: each task marked as the program marks it, on a workbook staged in the Excel
''' stand-in (and, for the tasks that read the saved file's XML, a tiny .xlsx built here).
''' </summary>
Public Class MarkingExam2Tests
    Implements IDisposable

    ''' <summary>
    ''' xUnit creates a new instance of this class for each test and calls Dispose after it. Each
    ''' test therefore ends by deleting the folder returned by StudyPath, with everything under it,
    ''' including any file a test staged there.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(StudyPath(), True)
    End Sub

    <Fact>
    Public Sub TableNameIsMarked()
        ' The factory turns a table name into a staging action. CType makes the inner Sub lambda
        ' an Action(Of Workbook), which is the type passed to MarkTask. The sheet and the table
        ' range are the same in both cases, so only the name decides the mark.
        Dim stage = Function(name As String) CType(Sub(wb As Workbook)
                                                      Dim ws = AddSheet(wb, "歴代優勝者")
                                                      ws.ListObjects.Add(Source:=ws.Range("B3:H39")).Name = name
                                                  End Sub, Action(Of Workbook))
        ' The task's own name passes. Any other name fails, here テーブル1, even though the table
        ' covers the same B3:H39.
        Assert.True(MarkTask(2, 1, stage("歴代優勝者一覧")))
        Assert.False(MarkTask(2, 1, stage("テーブル1")))
    End Sub

    ''' <summary>A task whose sheet, table or chart is missing adds no check, or a False one: wrong either way.</summary>
    <Theory>
    <InlineData(CShort(5), "優勝回数")>
    <InlineData(CShort(7), "売上一覧")>
    <InlineData(CShort(10), "")>
    <InlineData(CShort(11), "メニュー")>
    <InlineData(CShort(15), "商品一覧")>
    <InlineData(CShort(18), "売上推移")>
    <InlineData(CShort(33), "")>
    Public Sub MissingSheetOrObjectIsWrong(ByVal questNo As Short, ByVal sheet As String)
        ' An empty name in the data is staged as a sheet named Sheet1. Tasks 10 and 33 therefore
        ' get a sheet that holds none of what they ask for.
        Assert.False(MarkTask(2, questNo, Sub(wb) AddSheet(wb, If(sheet = "", "Sheet1", sheet))))
    End Sub

    ''' <summary>H4 decides the accepted form; every row down to 39 must use it with its own row.</summary>
    <Fact>
    Public Sub FormulaFormIsTakenFromTheFirstRow()
        ' Without an odd formula, every cell from H4 to H39 (36 rows) gets =MID(G{row}, 1, 2), for
        ' example H4 =MID(G4, 1, 2). With an odd formula, only H39 is overwritten afterwards, so
        ' H4 still sets the accepted form.
        Dim stage = Function(odd As String) CType(Sub(wb As Workbook)
                                                     Dim ws = AddSheet(wb, "歴代優勝者")
                                                     For i As Integer = 4 To 39
                                                         ws("H" & i).Formula = "=MID(G" & i & ", 1, 2)"
                                                     Next
                                                     If odd <> "" Then ws("H39").Formula = odd
                                                 End Sub, Action(Of Workbook))
        Assert.True(MarkTask(2, 3, stage("")))
        ' H39 uses the table-column form while H4 uses the cell-reference form. The last row
        ' breaks the form taken from H4.
        Assert.False(MarkTask(2, 3, stage("=MID([@大会名],1,2)")))
        ' The form matches H4, but H39 points at G38 instead of its own row G39, so the row check
        ' fails.
        Assert.False(MarkTask(2, 3, stage("=MID(G38,1,2)")))
    End Sub

    ''' <summary>Window settings are those of the task's sheet, whichever sheet the learner left active.</summary>
    <Fact>
    Public Sub WindowSettingsAreReadOnTheTasksSheet()
        ' DisplayFormulas belongs to the sheet shown in the window when it is set. The flag lands
        ' on 年間集計 only when that sheet is activated first. Activating 集計 afterwards leaves the
        ' other sheet active in both cases, so only the task sheet's own setting can make the two
        ' assertions differ.
        Dim formulas = Function(onTaskSheet As Boolean) CType(Sub(wb As Workbook)
                                                                 Dim ws = AddSheet(wb, "年間集計")
                                                                 Dim other = AddSheet(wb, "集計")
                                                                 If onTaskSheet Then ws.Activate()
                                                                 wb.Windows(1).DisplayFormulas = True
                                                                 other.Activate()
                                                             End Sub, Action(Of Workbook))
        Assert.True(MarkTask(2, 17, formulas(True)))
        Assert.False(MarkTask(2, 17, formulas(False)))

        ' The panes are frozen at SplitColumn 1 and at the given SplitRow on 売上明細. A chart sheet
        ' named 支店別売上グラフ is then added, so a sheet other than 売上明細 is added after the window
        ' settings.
        Dim frozen = Function(splitRow As Integer) CType(Sub(wb As Workbook)
                                                            AddSheet(wb, "売上明細")
                                                            wb.Windows(1).FreezePanes = True
                                                            wb.Windows(1).SplitColumn = 1
                                                            wb.Windows(1).SplitRow = splitRow
                                                            Dim chart As Chart = wb.Sheets.Add(Type:=XlSheetType.xlChart)
                                                            chart.Name = "支店別売上グラフ"
                                                        End Sub, Action(Of Workbook))
        ' SplitRow 0 freezes only the first column, which is the accepted state. SplitRow 3 also
        ' freezes rows above row 4 and is marked wrong.
        Assert.True(MarkTask(2, 30, frozen(0)))
        Assert.False(MarkTask(2, 30, frozen(3)))
    End Sub

    ''' <summary>Only C21 and C29 are filled; a fill elsewhere in column C makes the range read no single colour.</summary>
    <Fact>
    Public Sub FillOnlyOnTheFoundCells()
        ' B3:J3 gets ColorIndex 12 and the two found cells C21 and C29 get ColorIndex 43. An
        ' optional extra cell is given the same index as the found cells.
        Dim stage = Function(extra As String) CType(Sub(wb As Workbook)
                                                       Dim ws = AddSheet(wb, "商品一覧")
                                                       ws("B3:J3").Interior.ColorIndex = 12
                                                       ws("C21").Interior.ColorIndex = 43
                                                       ws("C29").Interior.ColorIndex = 43
                                                       If extra <> "" Then ws(extra).Interior.ColorIndex = 43
                                                   End Sub, Action(Of Workbook))
        Assert.True(MarkTask(2, 14, stage("")))
        ' C25 gets exactly the found cells' ColorIndex. Even a matching fill on one more cell
        ' fails the task.
        Assert.False(MarkTask(2, 14, stage("C25")))
    End Sub

    ''' <summary>The sort fields are not enough: within a country, C ascends and, where C ties, F descends.</summary>
    <Fact>
    Public Sub SortedRowsAreChecked()
        ' The table's sort fields are B ascending, C ascending and F descending. The rows are
        ' staged as タイ for rows 4 to 11 and ベトナム from row 12. C is i \ 3, an integer division:
        ' rows 4 and 5 give 1, rows 6 to 8 give 2, rows 9 to 11 give 3. F is 100 - i, so it falls
        ' as the row grows, which is descending within every C tie.
        Dim stage = Function(f10 As Integer) CType(Sub(wb As Workbook)
                                                      Dim ws = AddSheet(wb, "売上明細")
                                                      Dim table = ws.ListObjects.Add(Source:=ws.Range("B3:I20"))
                                                      table.Sort.SortFields.Add(ws.Range("B4:B20"))
                                                      table.Sort.SortFields.Add(ws.Range("C4:C20"))
                                                      table.Sort.SortFields.Add(ws.Range("F4:F20"), Order:=XlSortOrder.xlDescending)
                                                      For i As Integer = 4 To 20
                                                          ws("B" & i).Value = If(i < 12, "タイ", "ベトナム")
                                                          ws("C" & i).Value = i \ 3
                                                          ws("F" & i).Value = 100 - i
                                                      Next
                                                      ' Rows 9, 10 and 11 share C = 3 within タイ, with F9 =
                                                      ' 91 and F11 = 89. Only F10 is replaced.
                                                      ws("F10").Value = f10
                                                  End Sub, Action(Of Workbook))
        ' An F10 of 90 keeps 91, 90, 89 descending, so the rows are sorted. An F10 of 1000 puts a
        ' larger F below 91 within the tie and fails, although the sort fields are unchanged.
        Assert.True(MarkTask(2, 32, stage(90)))
        Assert.False(MarkTask(2, 32, stage(1000)))
    End Sub

    ''' <summary>Categories read from the saved workbook's chart part.</summary>
    <Fact>
    Public Sub ChartCategoriesAreReadFromTheSavedFile()
        ' The workbook holds a chart without a legend whose shape has alternative text. The
        ' category labels the mark compares come only from the file passed as sourceFile.
        Dim stage As Action(Of Workbook) = Sub(wb)
                                               Dim ws = AddSheet(wb, "実務系")
                                               ws.ChartObjects.Add(0, 0, 200, 100).Chart.HasLegend = False
                                               ws.Shapes.Item(1).AlternativeText = "実務系受講者数"
                                           End Sub
        ' Each call builds a workbook file whose xl/charts/chart2.xml holds one bar series with
        ' two category labels. The first label is 習字 and the second is the argument. The True
        ' assertion shows chart2.xml is where task 22 reads its categories.
        Dim chart = Function(second As String) Xlsx("xl/charts/chart2.xml",
            "<c:chartSpace xmlns:c=""http://schemas.openxmlformats.org/drawingml/2006/chart""><c:chart><c:plotArea><c:barChart><c:ser><c:cat><c:strRef><c:strCache>" &
            "<c:ptCount val=""2""/><c:pt idx=""0""><c:v>習字</c:v></c:pt><c:pt idx=""1""><c:v>" & second & "</c:v></c:pt></c:strCache></c:strRef></c:cat></c:ser></c:barChart></c:plotArea></c:chart></c:chartSpace>")
        ' Both files differ only in the second category label: 賞状毛筆 is right and ペン字 is wrong.
        Assert.True(MarkTask(2, 22, stage, sourceFile:=chart("賞状毛筆")))
        Assert.False(MarkTask(2, 22, stage, sourceFile:=chart("ペン字")))
    End Sub

    ''' <summary>A filter saved as ticked values is read from the table part; otherwise the table's custom criteria.</summary>
    <Fact>
    Public Sub FilterIsReadFromTheTablePartOrTheTable()
        ' In the table part, colId is zero-based, so colId 1 is the second column of B3:F20, which
        ' is column C. Three values are ticked there and only the third varies.
        Dim table = Function(third As String) Xlsx("xl/tables/table2.xml",
            "<table xmlns=""http://schemas.openxmlformats.org/spreadsheetml/2006/main""><autoFilter ref=""B3:F20""><filterColumn colId=""1""><filters>" &
            "<filter val=""恵比寿""/><filter val=""広尾""/><filter val=""" & third & """/></filters></filterColumn></autoFilter></table>")
        ' With an empty argument, the table gets no criteria, so only the saved table part can
        ' decide the mark. Otherwise, Filters(2), which is one-based and so the same column C,
        ' gets Criteria1 <>*青山* And the given Criteria2.
        Dim stage = Function(criteria2 As String) CType(Sub(wb As Workbook)
                                                           Dim ws = AddSheet(wb, "会場リスト")
                                                           Dim f = ws.ListObjects.Add(Source:=ws.Range("B3:F20")).AutoFilter.Filters(2)
                                                           If criteria2 = "" Then Exit Sub
                                                           f.On = True
                                                           f.Criteria1 = "<>*青山*"
                                                           f.Criteria2 = criteria2
                                                           f.Operator = XlAutoFilterOperator.xlAnd
                                                       End Sub, Action(Of Workbook))
        ' Ticking 目黒 as the third value is right. Ticking 青山 is wrong, though the first two ticked
        ' values are the same.
        Assert.True(MarkTask(2, 26, stage(""), sourceFile:=table("目黒")))
        Assert.False(MarkTask(2, 26, stage(""), sourceFile:=table("青山")))
        ' This file has a workbook part but no table2.xml. The mark must therefore fall back to
        ' the custom criteria set on the table itself.
        Dim noTablePart As String = Xlsx("xl/workbook.xml", "<workbook/>")
        ' An And of <>*青山* with <>*表参道* is accepted, while <>*広尾* as the second criterion is
        ' wrong.
        Assert.True(MarkTask(2, 26, stage("<>*表参道*"), sourceFile:=noTablePart))
        Assert.False(MarkTask(2, 26, stage("<>*広尾*"), sourceFile:=noTablePart))
    End Sub

    ''' <summary>The inserted row: C12 holds a date, compared by its serial number whatever its format.</summary>
    <Fact>
    Public Sub InsertedRowHoldsTheDate()
        ' Row 12 of the table B3:H256 is filled as the inserted row. H12 computes with structured
        ' references to 価格 and 数量. J12 and K12 lie to the right of the table. C12 is a date shown
        ' with the format m月d日.
        Dim stage = Function(day As Integer) CType(Sub(wb As Workbook)
                                                      Dim ws = AddSheet(wb, "売上一覧")
                                                      ws.ListObjects.Add(Source:=ws.Range("B3:H256"))
                                                      ws("B12").Value = 9
                                                      ws("C12").Value = New Date(2023, 2, day)
                                                      ws("C12").NumberFormat = "m月d日"
                                                      ws("D12").Value = "J0030"
                                                      ws("E12").Value = "ミックスジュース"
                                                      ws("F12").Value = 700
                                                      ws("G12").Value = 22
                                                      ws("H12").Formula = "=[@価格]*[@数量]"
                                                      ws("J12").Value = "J0030"
                                                      ws("K12").Value = "ミックスジュース"
                                                  End Sub, Action(Of Workbook))
        ' Day 1 is right and day 2 is wrong. Their serial numbers differ by one, while the format
        ' m月d日 stays the same.
        Assert.True(MarkTask(2, 7, stage(1)))
        Assert.False(MarkTask(2, 7, stage(2)))
    End Sub

    ''' <summary>A pie chart has no axes (asking for one throws, as in Excel): a right pie chart is marked right.</summary>
    <Fact>
    Public Sub PieChartIsMarkedRight()
        ' The chart sheet is a pie with the title 支店別売上 and no legend. Its one new series shows
        ' data labels at best-fit position. Only ShowPercentage varies between the two cases.
        Dim stage = Function(percentage As Boolean) CType(Sub(wb As Workbook)
                                                             AddSheet(wb, "売上")
                                                             Dim chart As Chart = wb.Sheets.Add(Type:=XlSheetType.xlChart)
                                                             chart.Name = "支店別売上グラフ"
                                                             chart.ChartType = XlChartType.xlPie
                                                             chart.HasTitle = True
                                                             chart.ChartTitle.Text = "支店別売上"
                                                             chart.HasLegend = False
                                                             Dim s = chart.SeriesCollection.NewSeries()
                                                             s.HasDataLabels = True
                                                             s.DataLabels.Position = XlDataLabelPosition.xlLabelPositionBestFit
                                                             s.DataLabels.ShowPercentage = percentage
                                                         End Sub, Action(Of Workbook))
        ' With percentages shown the chart is right. Without them it is wrong, and the mark
        ' reaches that answer without failing on the missing axes.
        Assert.True(MarkTask(2, 33, stage(True)))
        Assert.False(MarkTask(2, 33, stage(False)))
    End Sub
End Class
