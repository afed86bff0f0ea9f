Imports Microsoft.Office.Interop.Excel

''' <summary>
''' Marking of exam 4: each task marks the learner's workbook, staged in the Excel stand-in, as the
''' program does; the state the task asks for is right and one requirement broken is wrong.
''' </summary>
Public Class MarkingExam4Tests
    Private Const Main As String = "http://schemas.openxmlformats.org/spreadsheetml/2006/main"

    <Fact>
    Public Sub TaskIsMarkedFromTheLearnersWorkbook()
        Assert.True(MarkTask(4, 15, Sub(wb) AddSheet(wb, "表彰者").PageSetup.PrintArea = "$B$1:$E$7"))
        Assert.False(MarkTask(4, 15, Sub(wb) AddSheet(wb, "表彰者").PageSetup.PrintArea = "$B$1:$E$8"))
    End Sub

    ' Q4_08 reads Sheets(-1) inside its Try, Q4_09 adds no result at all, Q4_32 has two checks.
    <Theory>
    <InlineData(CShort(8))>
    <InlineData(CShort(9))>
    <InlineData(CShort(32))>
    Public Sub MissingSheetIsWrong(questNo As Short)
        Assert.False(MarkTask(4, questNo, Sub(wb) AddSheet(wb, "Sheet1")))
    End Sub

    ' The form found in the first row decides; every row must follow its own row, so a row left
    ' pointing at the first one is wrong.
    <Theory>
    <InlineData(CShort(10), "社員リスト", "F", 5, 29, "=CONCAT(D{0},""@velrovik.xx.xx"")")>
    <InlineData(CShort(16), "改善ポイント", "D", 6, 8, "=SUM(B{0}:C{0})")>
    <InlineData(CShort(31), "寄贈先", "D", 4, 8, "=IF(C{0}=""知育"",""ﾓｸﾓｸｼﾞｸﾞｿｰﾊﾟｽﾞﾙ"",""コロリンブースター"")")>
    Public Sub FormulaFollowsEachRow(questNo As Short, sheetName As String, column As String, first As Integer, last As Integer, form As String)
        Dim fill = Sub(wb As Workbook, slip As Boolean)
                       Dim ws = AddSheet(wb, sheetName)
                       For r = first To last
                           ws.Range(column & r).Formula = String.Format(form, If(slip AndAlso r = last, first, r))
                       Next
                   End Sub
        Assert.True(MarkTask(4, questNo, Sub(wb) fill(wb, False)))
        Assert.False(MarkTask(4, questNo, Sub(wb) fill(wb, True)))
    End Sub

    <Fact>
    Public Sub SortFormulaTakesAtMostThreeMoreArguments()
        Dim e4 = Function(formula As String) New Action(Of Workbook)(Sub(wb) AddSheet(wb, "表彰者").Range("E4").Formula = formula)
        Assert.True(MarkTask(4, 14, e4("=SORT(H4:H7,1,1,FALSE)")))
        Assert.False(MarkTask(4, 14, e4("=SORTBY(H4:H7,I4:I7,1,J4:J7,1)")))
    End Sub

    ' The hyperlink of B4 (task 6) is blue; every other data row must keep black text.
    <Fact>
    Public Sub RangeFromTableKeepsBlackTextOnRowsWithoutALink()
        Dim stage = Sub(wb As Workbook, color As Integer)
                        Dim ws = AddSheet(wb, "団体総合")
                        ws.Range("B3:H23").Borders.LineStyle = XlLineStyle.xlContinuous
                        ws.Range("B3:H23").Borders.Color = 13998939
                        With ws.Range("B3:H3")
                            .Font.FontStyle = "太字" : .Interior.Color = 15123099 : .Interior.Pattern = 1 : .HorizontalAlignment = Constants.xlCenter
                        End With
                        ws.Range("B4").Hyperlinks.Add(ws.Range("B4"), "", "参加校一覧!B13", , "北町学院大学")
                        ws.Range("B4").Font.Color = 16711680
                        ws.Range("B10:H10").Font.Color = color
                    End Sub
        Assert.True(MarkTask(4, 7, Sub(wb) stage(wb, 0)))
        Assert.False(MarkTask(4, 7, Sub(wb) stage(wb, 255)))
    End Sub

    ' Header and footer margins of 0.3 inch, as Excel gives them in points, are right untouched.
    <Fact>
    Public Sub PageSetupOfTheSheetIsRead()
        Dim stage = Sub(wb As Workbook, orientation As XlPageOrientation)
                        With AddSheet(wb, "改善ポイント").PageSetup
                            .Orientation = orientation : .LeftMargin = 18 : .RightMargin = 18
                        End With
                    End Sub
        Assert.True(MarkTask(4, 18, Sub(wb) stage(wb, XlPageOrientation.xlPortrait)))
        Assert.False(MarkTask(4, 18, Sub(wb) stage(wb, XlPageOrientation.xlLandscape)))
    End Sub

    ' The saved workbook's XML is read from the part of the task's sheet, here the second one.
    <Fact>
    Public Sub SavedXmlIsReadFromThePartOfTheSheet()
        Dim empty As String = "<worksheet xmlns=""" & Main & """/>"
        Dim sparklines = Function(extra As String) Xlsx("xl/worksheets/sheet1.xml", empty, "xl/worksheets/sheet2.xml",
            "<worksheet xmlns=""" & Main & """ xmlns:x14=""http://schemas.microsoft.com/office/spreadsheetml/2009/9/main""><extLst><ext><x14:sparklineGroups>" &
            "<x14:sparklineGroup displayEmptyCellsAs=""gap"" markers=""1""" & extra & " uid=""{1}""><x14:colorSeries theme=""5""/><x14:colorNegative theme=""6""/>" &
            "<x14:colorAxis rgb=""FF000000""/><x14:colorMarkers theme=""5""/></x14:sparklineGroup></x14:sparklineGroups></ext></extLst></worksheet>")
        Dim q2 As Action(Of Workbook) = Sub(wb)
                                            AddSheet(wb, "商品一覧")
                                            AddSheet(wb, "集計").Range("P4:P9").SparklineGroups.Add(XlSparkType.xlSparkLine, "C4:N9")
                                        End Sub
        Assert.True(MarkTask(4, 2, q2, sourceFile:=sparklines("")))
        Assert.False(MarkTask(4, 2, q2, sourceFile:=sparklines(" high=""1""")))

        ' No table holds the filter of task 34, so the part is found by the sheet's name.
        Dim filter = Function(price As String) Xlsx(
            "xl/workbook.xml", "<workbook xmlns=""" & Main & """ xmlns:r=""http://schemas.openxmlformats.org/officeDocument/2006/relationships""><sheets>" &
            "<sheet name=""集計"" sheetId=""1"" r:id=""rId1""/><sheet name=""商品一覧"" sheetId=""2"" r:id=""rId2""/></sheets></workbook>",
            "xl/_rels/workbook.xml.rels", "<Relationships xmlns=""http://schemas.openxmlformats.org/package/2006/relationships"">" &
            "<Relationship Id=""rId1"" Target=""worksheets/sheet1.xml""/><Relationship Id=""rId2"" Target=""worksheets/sheet2.xml""/></Relationships>",
            "xl/worksheets/sheet1.xml", empty, "xl/worksheets/sheet2.xml", "<worksheet xmlns=""" & Main & """><autoFilter ref=""B3:F30"">" &
            "<filterColumn colId=""2""><filters><filter val=""炊飯器""/></filters></filterColumn><filterColumn colId=""3""><customFilters>" &
            "<customFilter operator=""greaterThan"" val=""" & price & """/></customFilters></filterColumn></autoFilter></worksheet>")
        Dim q34 As Action(Of Workbook) = Sub(wb)
                                             AddSheet(wb, "集計")
                                             AddSheet(wb, "商品一覧")
                                         End Sub
        Assert.True(MarkTask(4, 34, q34, sourceFile:=filter("95000")))
        Assert.False(MarkTask(4, 34, q34, sourceFile:=filter("90000")))
    End Sub
End Class
