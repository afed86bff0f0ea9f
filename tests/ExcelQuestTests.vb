Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' The Excel window, the sheet lookups and the comparison helpers the tasks mark with.
''' </summary>
Public Class ExcelQuestTests
    Implements IDisposable
    ''' <summary>
    ''' Each test gets its own window and probe; Dispose closes Office afterwards.
    ''' </summary>
    Private ReadOnly _Window As New clsExcelWindow
    Private ReadOnly _Quest As New Probe

    ''' <summary>
    ''' An empty subclass, so the tests can create a clsExcelQuest and call its instance helpers.
    ''' </summary>
    Private Class Probe
        Inherits clsExcelQuest
    End Class

    ''' <summary>
    ''' Opens an empty file of the study folder in Excel, with the task object joined to it.
    ''' </summary>
    Private Function Open(ByVal name As String) As Excel.Workbook
        ' The file is written with zero bytes; only its name and its place in the study folder
        ' matter.
        Dim path As String = IO.Path.Combine(StudyPath(), name)
        File.WriteAllBytes(path, {})
        _Window.OpenOffice()
        _Window.OpenFile(path)
        ' Joins the task to the open window and the study folder before the workbook is returned.
        _Quest.Init(_Window, Nothing, Nothing, StudyPath())
        Return _Window.App.ActiveWorkbook
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Runs after every test and closes the Excel started either by Open or by the test itself.
        _Window.CloseOffice()
    End Sub

    <Fact>
    Sub ExcelWindowOpensAWorkbookOfTheStudyFolderAndClosesIt()
        Dim path As String = IO.Path.Combine(StudyPath(), "window.xlsx")
        File.WriteAllText(path, "book")
        Assert.True(_Window.OpenOffice())
        Dim app As Excel.Application = _Window.App
        ' A path that does not exist fails without opening anything.
        Assert.False(_Window.OpenFile(path & ".missing"))
        Assert.True(_Window.OpenFile(path))
        Assert.Equal("window.xlsx", app.ActiveWorkbook.Name)
        Assert.True(_Window.CloseFile())
        ' CloseFile leaves the application running with no workbooks.
        Assert.Equal(0, app.Workbooks.Count)
        _Window.CloseOffice()
        ' CloseOffice releases the application reference.
        Assert.Null(_Window.App)
        ' With Excel closed there is nothing to save: the file stays as it was.
        Assert.False(_Window.SaveFile(path))
        Assert.Equal("book", File.ReadAllText(path))
    End Sub

    <Fact>
    Sub SheetsAreFoundByNameWhateverTheWidthAndOnlyOfTheirKind()
        Dim wb As Excel.Workbook = Open("sheets.xlsx")
        ' Positions: the worksheet at 1, the chart sheet added after sheet 1 at 2, and ABC集計 added
        ' after sheet 2 at 3.
        wb.Sheets.Add().Name = "一覧"
        wb.Sheets.Add(After:=wb.Sheets(1), Type:=Excel.XlSheetType.xlChart).Name = "グラフ1"
        wb.Sheets.Add(After:=wb.Sheets(2)).Name = "ABC集計"
        ' A full-width name finds the half-width sheet, so character width is ignored in the
        ' match.
        Assert.Equal(3, _Quest.findSheetNumber("ＡＢＣ集計"))
        ' A chart sheet is not found as a worksheet, nor a worksheet as a chart sheet. The
        ' full-width digit in グラフ１ still matches the half-width one.
        Assert.Equal(-1, _Quest.findSheetNumber("グラフ1"))
        Assert.Equal(2, _Quest.findChartSheetNumber("グラフ１"))
        Assert.Equal(-1, _Quest.findChartSheetNumber("一覧"))
    End Sub

    <Fact>
    Sub FormulaTextsAndListsCompareByTheirRules()
        ' Case and spaces outside quotes are ignored.
        Assert.True(clsExcelQuest.CompFormula("=sum( A1 , B1 )", "=SUM(A1,B1)"))
        ' Inside a quoted string a space counts, so " x" differs from "x".
        Assert.False(clsExcelQuest.CompFormula("=A1&"" x""", "=A1&""x"""))
        ' Column 28 is AB, since A to Z cover 1 to 26 and AA is 27; True adds dollar signs to both
        ' column and row.
        Assert.Equal("$AB$5", clsExcelQuest.GetRangeString(28, 5, True))
        Assert.Equal("Z1", clsExcelQuest.GetRangeString(26, 1))
        ' Arguments are split at the top-level commas and kept as written, leading space included.
        Assert.Equal({"A1", " B2"}, clsExcelQuest.getArgList("SUM", "=SUM(A1, B2)"))
        ' Nothing is returned once an argument holds another function.
        Assert.Null(clsExcelQuest.getArgList("SUM", "=SUM(A1,MAX(B2))"))
        ' The lists match as multisets with leading spaces ignored: both sides hold two "A" and
        ' one "B". {"A","B"} against {"A","A"} fails on the counts.
        Assert.True(clsExcelQuest.isSameList({"A", "B", "A"}, {" A", "A", "B"}))
        Assert.False(clsExcelQuest.isSameList({"A", "B"}, {"A", "A"}))
        ' The author prefix before the colon and the trailing space are ignored.
        Assert.True(clsExcelQuest.CompComment("作成者:メモ ", "メモ"))
    End Sub

    <Fact>
    Sub RangesCompareByTheFormatsAskedFor()
        Dim ws As Excel.Worksheet = Open("ranges.xlsx").Sheets.Add()
        ws.Range("C2").Font.Size = 12
        ' With no flags the fonts are compared too, and C2's size 12 differs.
        Assert.False(clsExcelQuest.CompRange(ws.Range("B2"), ws.Range("C2")))
        ' Asking only for borders and interior leaves the font out, so the cells match.
        Assert.True(clsExcelQuest.CompRange(ws.Range("B2"), ws.Range("C2"), clsExcelQuest.CompRangeStatuses.Border Or clsExcelQuest.CompRangeStatuses.Interior))
        ' Two ranges of mixed sizes are alike; one mixed and one plain are not.
        ws.Range("D2").Font.Size = 12
        ' Each range mixes size 12 with the default size, so both report a mixed size and count as
        ' alike.
        Assert.True(clsExcelQuest.CompFont(ws.Range("C2:C3").Font, ws.Range("D2:D3").Font))
        Assert.False(clsExcelQuest.CompFont(ws.Range("B2:B3").Font, ws.Range("C2:C3").Font))
        ws.Range("E2:E3").Borders(Excel.XlBordersIndex.xlInsideHorizontal).LineStyle = Excel.XlLineStyle.xlContinuous
        ' An inside border between E2 and E3 makes the ranges differ.
        Assert.False(clsExcelQuest.CompBorders(ws.Range("E2:E3").Borders, ws.Range("F2:F3").Borders))
        ws.Range("G2").Borders(Excel.XlBordersIndex.xlDiagonalUp).LineStyle = Excel.XlLineStyle.xlContinuous
        ' Diagonal borders are compared as well.
        Assert.False(clsExcelQuest.CompBorders(ws.Range("G2").Borders, ws.Range("H2").Borders))
    End Sub

    <Fact>
    Sub ValidationRulesCompareByTheirSettings()
        Dim ws As Excel.Worksheet = Open("rules.xlsx").Sheets.Add()
        ' Two cells with no validation count as equal.
        Assert.True(clsExcelQuest.CompValidation(ws.Range("A1").Validation, ws.Range("B1").Validation))
        ' Type 3 is a list rule, and Formula1 holds its items.
        ws.Range("A1").Validation.Add(3, Formula1:="東京,大阪")
        Assert.False(clsExcelQuest.CompValidation(ws.Range("A1").Validation, ws.Range("B1").Validation))
        ws.Range("B1").Validation.Add(3, Formula1:="東京,京都")
        ws.Range("C1").Validation.Add(3, Formula1:="東京,大阪")
        ' The same type with a different item list is not equal; the same list is, as the next
        ' assert shows.
        Assert.False(clsExcelQuest.CompValidation(ws.Range("A1").Validation, ws.Range("B1").Validation))
        Assert.True(clsExcelQuest.CompValidation(ws.Range("A1").Validation, ws.Range("C1").Validation))
    End Sub

    <Fact>
    Sub WindowViewIsReadForTheSheetAskedAndTheActiveSheetKept()
        Dim wb As Excel.Workbook = Open("view.xlsx")
        Dim first As Excel.Worksheet = wb.Sheets.Add()
        ' Sheets.Add makes the new sheet active, so this view belongs to the first sheet.
        wb.Windows(1).View = Excel.XlWindowView.xlPageBreakPreview
        Dim second As Excel.Worksheet = wb.Sheets.Add(After:=first)
        ' The view is read for the sheet passed in, not for whichever sheet is active.
        Assert.True(clsExcelQuest.CompWindowView(wb.Windows(1), first, Excel.XlWindowView.xlPageBreakPreview))
        Assert.False(clsExcelQuest.CompWindowView(wb.Windows(1), second, Excel.XlWindowView.xlPageBreakPreview))
        ' The second sheet is still active after the checks, so the helper puts the active sheet
        ' back.
        Assert.Same(second, wb.ActiveSheet)
    End Sub

    <Fact>
    Sub DocumentPropertyAndSheetPartAreFoundByName()
        Dim wb As Excel.Workbook = Open("parts.xlsx")
        wb.BuiltinDocumentProperties("Author").Value = "山田"
        Assert.Equal("山田", clsExcelQuest.GetDocumentPropertyValue(wb.BuiltinDocumentProperties, "Author"))
        ' An unknown property name gives Nothing rather than an error.
        Assert.Null(clsExcelQuest.GetDocumentPropertyValue(wb.BuiltinDocumentProperties, "作者"))

        ' An unpacked workbook folder: the xl part with workbook.xml and its relationship file.
        Dim xl As String = Path.Combine(StudyPath(), "__parts.xlsx", "xl")
        Directory.CreateDirectory(Path.Combine(xl, "_rels"))
        File.WriteAllText(Path.Combine(xl, "workbook.xml"), "<workbook xmlns=""http://schemas.openxmlformats.org/spreadsheetml/2006/main"" xmlns:r=""http://schemas.openxmlformats.org/officeDocument/2006/relationships""><sheets>" &
                          "<sheet name=""一覧"" sheetId=""1"" r:id=""rId1""/><sheet name=""売上"" sheetId=""2"" r:id=""rId2""/></sheets></workbook>")
        File.WriteAllText(Path.Combine(xl, "_rels", "workbook.xml.rels"), "<Relationships xmlns=""http://schemas.openxmlformats.org/package/2006/relationships"">" &
                          "<Relationship Id=""rId1"" Target=""worksheets/sheet1.xml""/><Relationship Id=""rId2"" Target=""worksheets/%E5%A3%B2.xml""/></Relationships>")
        ' The sheet name leads through its r:id to the relationship's target, and the
        ' percent-encoded target comes back decoded.
        Assert.Equal("worksheets/売.xml", _Quest.GetSheetXmlPath(Path.GetDirectoryName(xl), "売上"))
        ' A sheet name absent from workbook.xml gives an empty string.
        Assert.Equal("", _Quest.GetSheetXmlPath(Path.GetDirectoryName(xl), "集計"))
    End Sub
End Class
