Imports Microsoft.Office.Interop.Excel

''' <summary>
''' Marking of exam 3: tasks marked as the program marks them, on workbooks staged in the Excel
''' stand-in (and, for tasks that read the saved workbook's parts, a small .xlsx in the study folder).
''' </summary>
Public Class MarkingExam3Tests
    ''' <summary>
    ''' The namespace is the default xmlns of every worksheet and workbook part this class builds.
    ''' These match the namespace of those parts in a saved .xlsx.
    ''' </summary>
    Private Const _Main As String = "http://schemas.openxmlformats.org/spreadsheetml/2006/main"

    <Fact>
    Public Sub MergedAndCentredTitleIsMarkedRight()
        ' Only the merged range varies. B1:F1 is always centred, so merging A1:F1 fails even
        ' though the centred cells are the same.
        Dim stage = Function(merged As String) _
            Sub(wb As Workbook)
                Dim ws As Worksheet = AddSheet(wb, "営業所")
                ws.Range(merged).Merge()
                ws.Range("B1:F1").HorizontalAlignment = Constants.xlCenter
            End Sub
        Assert.True(MarkTask(3, 1, stage("B1:F1")))
        Assert.False(MarkTask(3, 1, stage("A1:F1")))
    End Sub

    ''' <summary>
    ''' Tasks 3, 5 and 12 get a sheet named Sheet1. Task 21 gets its own sheet 申込確認書, but nothing
    ''' else is staged on it, so what it looks for inside is missing.
    ''' </summary>
    <Theory>
    <InlineData(CShort(3), "Sheet1")>
    <InlineData(CShort(5), "Sheet1")>
    <InlineData(CShort(12), "Sheet1")>
    <InlineData(CShort(21), "申込確認書")>
    Public Sub MissingSheetOrNameFails(ByVal questNo As Short, ByVal sheetName As String)
        Assert.False(MarkTask(3, questNo, Sub(wb) AddSheet(wb, sheetName)))
    End Sub

    ' Every row must hold its own row's formula; a row left pointing at the next one is wrong.
    <Theory>
    <InlineData(CShort(14), "学生", 43, "=UPPER(D{0})")>
    <InlineData(CShort(29), "商品リスト", 17, "=RIGHT(B{0},1)")>
    Public Sub FormulaFollowsEachRow(ByVal questNo As Short, ByVal sheetName As String, ByVal last As Integer, ByVal form As String)
        ' The action fills column E from row 4 to last with the form applied to each row. Only the
        ' row equal to slip is shifted to row + 1. fill(0) shifts nothing because rows start at 4.
        ' fill(10) makes E10 point at row 11, for example =UPPER(D11) for task 14.
        Dim fill = Function(slip As Integer) _
            Sub(wb As Workbook)
                Dim ws As Worksheet = AddSheet(wb, sheetName)
                For row As Integer = 4 To last
                    ws.Range("E" & row).Formula = String.Format(form, If(row = slip, row + 1, row))
                Next
            End Sub
        ' A correct fill is right, and a single slipped row among all the others is wrong.
        Assert.True(MarkTask(3, questNo, fill(0)))
        Assert.False(MarkTask(3, questNo, fill(10)))
    End Sub

    <Theory>
    <InlineData(XlSparkScale.xlSparkScaleGroup, True)>
    <InlineData(XlSparkScale.xlSparkScaleSingle, False)>
    Public Sub SparklineAxisMustBeTheSameForAllSparklines(ByVal scale As XlSparkScale, ByVal expected As Boolean)
        ' The staging gives the group's vertical axis the same scale type for both its minimum and
        ' maximum. Group scaling is marked right and per-sparkline scaling is wrong.
        Assert.Equal(expected, MarkTask(3, 2,
            Sub(wb)
                Dim ws As Worksheet = AddSheet(wb, "営業所別売上")
                Dim months As Integer() = {4, 5, 6, 7, 8, 9, 10, 11, 12, 1, 2, 3}
                For i As Integer = 0 To 11
                    ' The code adds i to the character code of C, giving column letters C to N for
                    ' i from 0 to 11. These columns hold the month labels 4月 to 12月, then 1月 to
                    ' 3月, above the source range C4:N9.
                    ws.Range(ChrW(AscW("C"c) + i) & "3").Value = months(i) & "月"
                Next
                Dim group As SparklineGroup = ws.Range("P4:P9").SparklineGroups.Add(XlSparkType.xlSparkColumn, "C4:N9")
                group.Axes.Vertical.MinScaleType = scale
                group.Axes.Vertical.MaxScaleType = scale
            End Sub))
    End Sub

    <Theory>
    <InlineData("95", "", False, True)>
    <InlineData("100", "", False, False)>
    <InlineData("95", "", True, False)>
    <InlineData("95", "$A$1:$H$38", False, False)>
    Public Sub PrintSetupIsReadFromTheSheetsOwnPart(ByVal scale As String, ByVal printArea As String, ByVal pageBreak As Boolean, ByVal expected As Boolean)
        ' 申込確認書 is the second sheet, so its settings are in sheet2.xml.
        Dim file As String = Xlsx(
            "xl/workbook.xml", "<workbook xmlns=""" & _Main & """ xmlns:r=""http://schemas.openxmlformats.org/officeDocument/2006/relationships""><sheets>" &
                "<sheet name=""開講コース"" sheetId=""1"" r:id=""rId1""/><sheet name=""申込確認書"" sheetId=""2"" r:id=""rId2""/></sheets></workbook>",
            "xl/_rels/workbook.xml.rels", "<Relationships xmlns=""http://schemas.openxmlformats.org/package/2006/relationships"">" &
                "<Relationship Id=""rId1"" Target=""worksheets/sheet1.xml""/><Relationship Id=""rId2"" Target=""worksheets/sheet2.xml""/></Relationships>",
            "xl/worksheets/sheet1.xml", "<worksheet xmlns=""" & _Main & """><pageSetup orientation=""portrait""/></worksheet>",
            "xl/worksheets/sheet2.xml", "<worksheet xmlns=""" & _Main & """><pageSetup scale=""" & scale & """ orientation=""portrait""/></worksheet>")
        ' The scale comes from the saved sheet2.xml, while the print area and page break are set
        ' on the workbook objects. Only scale 95 with no print area and no break is right. A scale
        ' of 100, the print area $A$1:$H$38, or a break at A20 each fail alone.
        Assert.Equal(expected, MarkTask(3, 23,
            Sub(wb)
                AddSheet(wb, "開講コース")
                Dim ws As Worksheet = AddSheet(wb, "申込確認書")
                ws.PageSetup.PrintArea = printArea
                If pageBreak Then ws.HPageBreaks.Add(ws.Range("A20"))
            End Sub, sourceFile:=file))
    End Sub

    <Theory>
    <InlineData("lineChart", 4, True)>
    <InlineData("barChart", 4, False)>
    <InlineData("lineChart", 3, False)>
    Public Sub LineSeriesAreReadFromTheSavedChart(ByVal kind As String, ByVal seriesCount As Integer, ByVal expected As Boolean)
        ' The chart kind becomes the element name inside plotArea. A barChart therefore has no
        ' line series at all, even with four series present.
        Dim xml As String = "<c:chartSpace xmlns:c=""http://schemas.openxmlformats.org/drawingml/2006/chart""><c:chart><c:plotArea><c:" & kind & ">"
        ' Take(seriesCount) keeps the first names in order. With 3 series, ボディケア is dropped and
        ' the mark fails. Each series has a one-point name cache and a category cache that
        ' declares 6 points.
        For Each name As String In {"スリム器具", "ダイエット食品", "フェイスケア", "ボディケア"}.Take(seriesCount)
            xml &= "<c:ser><c:tx><c:strRef><c:strCache><c:ptCount val=""1""/><c:pt idx=""0""><c:v>" & name & "</c:v></c:pt></c:strCache></c:strRef></c:tx>" &
                   "<c:cat><c:strRef><c:strCache><c:ptCount val=""6""/></c:strCache></c:strRef></c:cat></c:ser>"
        Next
        xml &= "</c:" & kind & "></c:plotArea></c:chart></c:chartSpace>"
        Assert.Equal(expected, MarkTask(3, 11, Sub(wb) AddSheet(wb, "集計"), sourceFile:=Xlsx("xl/charts/chart1.xml", xml)))
    End Sub

    <Theory>
    <InlineData("D5:G44", 198, True)>
    <InlineData("D5:D44 E5:G44", 198, False)>
    <InlineData("D5:G44", 123, False)>
    Public Sub ColourScaleIsOneRuleOverTheBlockWithItsColours(ByVal sqref As String, ByVal highBlue As Integer, ByVal expected As Boolean)
        ' A sqref holding the two areas D5:D44 and E5:G44 covers the same cells as D5:G44 but is
        ' two ranges, not one, so it fails.
        Dim file As String = Xlsx("xl/worksheets/sheet1.xml", "<worksheet xmlns=""" & _Main & """><conditionalFormatting sqref=""" & sqref & """/></worksheet>")
        Assert.Equal(expected, MarkTask(3, 17,
            Sub(wb)
                Dim scale As ColorScale = AddSheet(wb, "試験結果").Range("D5:G44").FormatConditions.AddColorScale(3)
                scale.ColorScaleCriteria(1).FormatColor.Color = RGB(248, 105, 107)
                scale.ColorScaleCriteria(2).FormatColor.Color = RGB(252, 252, 255)
                ' Only the blue component of the third colour varies. A value of 198 is right and
                ' 123 is wrong, while the first two colours stay fixed.
                scale.ColorScaleCriteria(3).FormatColor.Color = RGB(90, 138, highBlue)
            End Sub, sourceFile:=file))
    End Sub
End Class
