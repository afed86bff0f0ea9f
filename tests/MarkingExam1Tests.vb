Imports Microsoft.Office.Interop.Excel
Imports UglyToad.PdfPig

''' <summary>
''' Marking of exam 1: each task marks a workbook staged in the Excel stand-in as the program does,
''' right only when every requirement holds.
''' </summary>
Public Class MarkingExam1Tests
    ''' <summary>
    ''' Namespace of the SpreadsheetML parts that the saved-workbook cases build.
    ''' </summary>
    Private Const XlMain As String = "http://schemas.openxmlformats.org/spreadsheetml/2006/main"

    ''' <summary>
    ''' broken 0 stages every requirement. broken 1 leaves one data cell of column H left-aligned,
    ''' and broken 2 turns the block into a table; either of these must mark wrong.
    ''' </summary>
    <Theory>
    <InlineData(0, True)>
    <InlineData(1, False)>
    <InlineData(2, False)>
    Public Sub HeaderAndDataRowsFormattedAsAskedMarkRight(ByVal broken As Integer, ByVal expected As Boolean)
        ' MarkTask stages the workbook through the callback, marks the given task of exam 1 and
        ' returns whether it came out right.
        Assert.Equal(expected, MarkTask(1, 1, Sub(wb)
                                                  Dim ws = AddSheet(wb, "課題別得点")
                                                  ' The block covers header row 3 and data rows 4 to
                                                  ' 19 across columns F to H.
                                                  Dim block = ws.Range("F3:H19")
                                                  block.Borders.LineStyle = XlLineStyle.xlContinuous
                                                  block.Borders.Color = &H8EA9DB
                                                  block.Interior.Color = &HDBE5F1
                                                  block.Interior.Pattern = XlPattern.xlSolid
                                                  ' Data alignment differs by column: F and G left, H
                                                  ' centered.
                                                  ws.Range("F4:G19").HorizontalAlignment = Constants.xlLeft
                                                  ws.Range("H4:H19").HorizontalAlignment = Constants.xlCenter
                                                  ' The header row gets its own font, fill and
                                                  ' centering on top of the block's fill.
                                                  With ws.Range("F3:H3")
                                                      .Font.Color = &HFFFFFF
                                                      .Font.FontStyle = "太字"
                                                      .Interior.Color = &H235BF7
                                                      .HorizontalAlignment = Constants.xlCenter
                                                  End With
                                                  ' A single off cell among H4:H19 is enough to fail.
                                                  If broken = 1 Then ws.Range("H10").HorizontalAlignment = Constants.xlLeft
                                                  ' Turning the range into a table fails the task even
                                                  ' with every format right.
                                                  If broken = 2 Then ws.ListObjects.Add(Source:=block)
                                              End Sub))
    End Sub

    ''' <summary>
    ''' These tasks add no check at all when their sheet, table, rule or formula is missing: that
    ''' must not pass.
    ''' </summary>
    <Theory>
    <InlineData(7, "Sheet1")>
    <InlineData(13, "売上一覧")>
    <InlineData(28, "会員利用明細")>
    <InlineData(29, "会員利用明細")>
    Public Sub TaskWithNothingToCheckIsWrong(ByVal questNo As Short, ByVal sheetName As String)
        ' Only the empty sheet is staged. A result with no checks is not right, so the task must
        ' come out wrong.
        Assert.False(MarkTask(1, questNo, Sub(wb) AddSheet(wb, sheetName)))
    End Sub

    ''' <summary>
    ''' Q1_20: with TEXTJOIN in E4, every row must keep E4's ignore_empty argument and its own cells.
    ''' </summary>
    <Theory>
    <InlineData(0, "=TEXTJOIN(,1,""ご注文商品-"",B12,D12)", True)>
    <InlineData(12, "=TEXTJOIN(,0,""ご注文商品-"",B12,D12)", False)>
    <InlineData(12, "=CONCAT(""別の商品-"",B12,D12)", False)>
    <InlineData(12, "=TEXTJOIN(,1,""ご注文商品-"",B12,D11)", False)>
    Public Sub TextJoinColumnMustRepeatE4InEveryRow(ByVal oddRow As Integer, ByVal oddFormula As String, ByVal expected As Boolean)
        ' oddRow 0 never falls within rows 4 to 36, so that case keeps every row correct; the
        ' other cases change row 12 only.
        Assert.Equal(expected, MarkTask(1, 20, Sub(wb)
                                                   Dim ws = AddSheet(wb, "商品一覧")
                                                   For row As Integer = 4 To 36
                                                       ' Each row repeats E4's pattern with its own row
                                                       ' number; row 7, for example, gets B7 and D7.
                                                       ws.Range("E" & row).Formula = If(row = oddRow, oddFormula, "=TEXTJOIN(,1,""ご注文商品-"",B" & row & ",D" & row & ")")
                                                   Next
                                               End Sub))
    End Sub

    ''' <summary>
    ''' Q1_22: no page breaks, the print area unset or one of those allowed, and the saved sheet in
    ''' page break preview.
    ''' </summary>
    <Theory>
    <InlineData("", False, "pageBreakPreview", True)>
    <InlineData("$B$1:$J$35", False, "pageBreakPreview", True)>
    <InlineData("$A$1:$J$30", False, "pageBreakPreview", False)>
    <InlineData("", True, "pageBreakPreview", False)>
    <InlineData("", False, "pageLayout", False)>
    Public Sub PageBreakPreviewWithoutBreaks(ByVal printArea As String, ByVal withBreak As Boolean, ByVal view As String, ByVal expected As Boolean)
        ' The saved workbook's first sheet part carries only the view attribute, so the view is
        ' judged from the file rather than from Excel.
        Dim saved As String = Xlsx("xl/worksheets/sheet1.xml", "<worksheet xmlns=""" & XlMain & """><sheetViews><sheetView view=""" & view & """ workbookViewId=""0""/></sheetViews></worksheet>")
        Assert.Equal(expected, MarkTask(1, 22, Sub(wb)
                                                   Dim ws = AddSheet(wb, "利用状況")
                                                   ' An empty string leaves the print area unset.
                                                   ws.PageSetup.PrintArea = printArea
                                                   ' A manual break before row 20 must fail even when
                                                   ' everything else is right.
                                                   If withBreak Then ws.HPageBreaks.Add(ws.Range("A20"))
                                               End Sub, sourceFile:=saved))
    End Sub

    ''' <summary>
    ''' Q1_17 reads the filter from the saved table part, or from the sheet's own part when the
    ''' workbook has no table part.
    ''' </summary>
    <Theory>
    <InlineData(True, "greaterThanOrEqual", True)>
    <InlineData(False, "greaterThanOrEqual", True)>
    <InlineData(True, "greaterThan", False)>
    Public Sub FilterIsReadFromTheSavedWorkbook(ByVal inTable As Boolean, ByVal op As String, ByVal expected As Boolean)
        ' colId is zero-based in SpreadsheetML, so column 1 filters on 秋葉原 and column 4 compares
        ' against 30000 with the operator under test. greaterThan must fail, since only
        ' greaterThanOrEqual is accepted.
        Dim filter As String = "<autoFilter ref=""A3:F20""><filterColumn colId=""1""><filters><filter val=""秋葉原""/></filters></filterColumn>" &
            "<filterColumn colId=""4""><customFilters><customFilter operator=""" & op & """ val=""30000""/></customFilters></filterColumn></autoFilter>"
        Dim parts As New List(Of String)
        If inTable Then
            ' Case one: the filter lives in a table part.
            parts.AddRange({"xl/tables/table1.xml", "<table xmlns=""" & XlMain & """>" & filter & "</table>"})
        Else
            ' Case two: there is no table part, so the marker must go from the sheet name through
            ' workbook.xml and its relationships to sheet2.xml rather than assume sheet1.
            parts.AddRange({"xl/workbook.xml", "<workbook xmlns=""" & XlMain & """ xmlns:r=""http://schemas.openxmlformats.org/officeDocument/2006/relationships""><sheets><sheet name=""売上一覧"" sheetId=""1"" r:id=""rId1""/></sheets></workbook>"})
            parts.AddRange({"xl/_rels/workbook.xml.rels", "<Relationships xmlns=""http://schemas.openxmlformats.org/package/2006/relationships""><Relationship Id=""rId1"" Type=""worksheet"" Target=""worksheets/sheet2.xml""/></Relationships>"})
            parts.AddRange({"xl/worksheets/sheet2.xml", "<worksheet xmlns=""" & XlMain & """>" & filter & "</worksheet>"})
        End If
        ' The parts go to Xlsx as path and content pairs, and its result is handed to the marker
        ' as the saved source file.
        Assert.Equal(expected, MarkTask(1, 17, Sub(wb) AddSheet(wb, "売上一覧"), sourceFile:=Xlsx(parts.ToArray())))
    End Sub

    ''' <summary>
    ''' Q1_09 reads the exported PDF through clsPdfData. A missing PDF or one of a wrong page count
    ''' fails. The page fingerprints it expects come from the original export and cannot be made
    ''' here, so a right PDF is not tried.
    ''' </summary>
    <Fact>
    Public Sub ExportedPdfIsReadAndAWrongOneFails()
        ' The same PDF name in full-width and half-width katakana; the Finally block deletes both.
        Dim fullWidth As String = Path.Combine(StudyPath(), "イギリス語学留学.pdf")
        Dim halfWidth As String = Path.Combine(StudyPath(), "ｲｷﾞﾘｽ語学留学.pdf")
        ' Builds a PDF with PdfPig of the given page count, one line of text on each A4 page.
        Dim pdf = Function(pages As Integer) As Byte()
                      Dim builder As New Writer.PdfDocumentBuilder()
                      Dim font = builder.AddStandard14Font(Fonts.Standard14Fonts.Standard14Font.Helvetica)
                      For i As Integer = 1 To pages
                          builder.AddPage(Content.PageSize.A4).AddText("Page " & i, 12, New Core.PdfPoint(25, 700), font)
                      Next
                      Return builder.Build()
                  End Function
        ' Only the sheet is staged, so the PDF alone varies between the marks.
        Dim stage As Action(Of Workbook) = Sub(wb) AddSheet(wb, "留学案内")
        Try
            ' Before any PDF is written here, the task fails.
            Assert.False(MarkTask(1, 9, stage))

            File.WriteAllBytes(halfWidth, pdf(2))
            Dim data As New clsPdfData
            ' Read directly, the half-width copy gives two pages and a page fingerprint made only
            ' of digits.
            data.GetPdfData(halfWidth)
            Assert.True(data.IsExists)
            Assert.Equal(2, data.Page)
            Assert.Matches("^[0-9]+$", data.BinaryString(1))

            File.WriteAllBytes(fullWidth, pdf(1))
            ' A one-page PDF under the full-width name still fails, because its page count is
            ' wrong.
            Assert.False(MarkTask(1, 9, stage))

            ' Overwriting it with text that is not a PDF makes it read as not existing, with zero
            ' pages.
            File.WriteAllText(fullWidth, "not a PDF")
            data.GetPdfData(fullWidth)
            Assert.False(data.IsExists)
            Assert.Equal(0, data.Page)
        Finally
            ' File.Delete does nothing for a missing file, so this cleanup holds whichever step
            ' failed.
            File.Delete(fullWidth)
            File.Delete(halfWidth)
        End Try
    End Sub

    ''' <summary>Q1_19: portrait with the 広い preset margins (1 inch, header and footer 0.5 inch); 標準 is wrong.</summary>
    <Theory>
    <InlineData(72, 72, 36, True)>
    <InlineData(50.4, 54, 21.599999999999998, False)>
    Public Sub WideMarginsMarkRight(ByVal side As Double, ByVal topBottom As Double, ByVal headerFooter As Double, ByVal expected As Boolean)
        ' 72 points make 1 inch and 36 points half an inch. The second case is 0.7, 0.75 and 0.3
        ' inch, the last written as 0.3 × 72 comes out in double arithmetic.
        Assert.Equal(expected, MarkTask(1, 19, Sub(wb)
                                                   With AddSheet(wb, "商品一覧").PageSetup
                                                       ' Orientation is portrait in both cases, so only the
                                                       ' margins decide the mark.
                                                       .Orientation = XlPageOrientation.xlPortrait
                                                       .LeftMargin = side : .RightMargin = side
                                                       .TopMargin = topBottom : .BottomMargin = topBottom
                                                       .HeaderMargin = headerFooter : .FooterMargin = headerFooter
                                                   End With
                                               End Sub))
    End Sub
End Class
