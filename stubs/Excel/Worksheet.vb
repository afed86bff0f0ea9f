' Stand-in for Excel (Microsoft.Office.Interop.Excel), a host program these machines lack: a plain
' in-memory model that holds what a caller sets and hands it back. Worksheets, ranges and cell formats.
' Cell properties are kept per cell; a multi-cell range reads a value shared by all its cells, or
' DBNull when they differ, and writing through a range writes every cell of it. No formula is evaluated.
Namespace Microsoft.Office.Interop.Excel

    Public Class _Worksheet
        Friend ReadOnly Book As Workbook
        ''' <summary>Cell properties by row * W + column. Row 0 / column 0 hold column widths / row heights and
        ''' the borders above row 1 / left of column 1 (a border is kept once, as the bottom or right edge).</summary>
        Friend ReadOnly Store As New Dictionary(Of Long, Dictionary(Of String, Object))
        Friend Const W As Long = 20000
        Private ReadOnly _ranges As New Dictionary(Of String, Range)
        Friend ReadOnly Merges As New List(Of Range)
        Friend ReadOnly Conds As New List(Of Object)
        Friend ReadOnly Sparks As New List(Of SparklineGroup)
        Friend ReadOnly Links As New List(Of Hyperlink)
        Friend ReadOnly Notes As New Dictionary(Of Long, Comment)

        Public Property Name As String
        Public ReadOnly Property Type As XlSheetType = XlSheetType.xlWorksheet
        Public ReadOnly Property PageSetup As New PageSetup
        Public ReadOnly Property HPageBreaks As New HPageBreaks
        Public ReadOnly Property VPageBreaks As New VPageBreaks
        Public ReadOnly Property ListObjects As ListObjects
        Public ReadOnly Property Shapes As New Shapes

        Friend Sub New(wb As Workbook)
            Book = wb
            ListObjects = New ListObjects(Me)
        End Sub

        Public ReadOnly Property Index As Integer
            Get
                Return Book.SheetList.IndexOf(Me) + 1
            End Get
        End Property

        Public Sub Activate()
            Book.Activate(Me, Book.Selected.Contains(Me))
        End Sub

        Public Sub [Select](Optional Replace As Object = Nothing)
            Book.Activate(Me, Replace IsNot Nothing AndAlso Not CBool(Replace))
        End Sub

        ''' <summary>The one Range object of an area of this sheet.</summary>
        Friend Function Rng(r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer) As Range
            If r1 < 1 OrElse c1 < 1 OrElse r2 > MaxR OrElse c2 > MaxC OrElse r1 > r2 OrElse c1 > c2 Then Throw BadIndex()
            Dim key = String.Join(",", r1, c1, r2, c2)
            If Not _ranges.ContainsKey(key) Then _ranges(key) = New Range(Me, r1, c1, r2, c2)
            Return _ranges(key)
        End Function

        ''' <summary>Range("B3"), Range("$B$3:I28"), Range("G4 : G44"), full-width colon, Range("C:C"), Range(rng1, rng2).</summary>
        Public ReadOnly Property Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
            Get
                Dim a = Area(Cell1), b = If(Cell2 Is Nothing, a, Area(Cell2))
                Return Rng(Math.Min(a(0), b(0)), Math.Min(a(1), b(1)), Math.Max(a(2), b(2)), Math.Max(a(3), b(3)))
            End Get
        End Property

        ''' <summary>ws("A1"): the same as Range("A1") (the code reads cells this way).</summary>
        Default Public ReadOnly Property _Default(Cell1 As Object) As Range
            Get
                Return Range(Cell1)
            End Get
        End Property

        Public ReadOnly Property Cells As Range
            Get
                Return Rng(1, 1, MaxR, MaxC)
            End Get
        End Property

        ''' <summary>The area from the first to the last cell that holds anything; A1 on an empty sheet.</summary>
        Public ReadOnly Property UsedRange As Range
            Get
                Dim r1 = MaxR, c1 = MaxC, r2 = 0, c2 = 0
                For Each k In Store.Keys
                    Dim r = CInt(k \ W), c = CInt(k Mod W)
                    If r = 0 OrElse c = 0 Then Continue For
                    r1 = Math.Min(r1, r) : c1 = Math.Min(c1, c) : r2 = Math.Max(r2, r) : c2 = Math.Max(c2, c)
                Next
                Return If(r2 = 0, Rng(1, 1, 1, 1), Rng(r1, c1, r2, c2))
            End Get
        End Property

        Public ReadOnly Property Comments As Comments
            Get
                Return New Comments With {.View = Function() Notes.Values}
            End Get
        End Property

        Public Function ChartObjects() As ChartObjects
            Return New ChartObjects(Me)
        End Function

        Public Function ChartObjects(Index As Object) As ChartObject
            Return ChartObjects().Item(Index)
        End Function

        ''' <summary>Row 1..MaxR, column 1..MaxC of an A1 address (whole columns / rows allowed).</summary>
        Friend Shared Function Area(x As Object) As Integer()
            Dim r = TryCast(x, Range)
            If r IsNot Nothing Then Return {r.R1, r.C1, r.R2, r.C2}
            Dim s = CStr(x).Replace("：", ":").Replace("$", "").Replace(" ", "").Replace("　", "").ToUpperInvariant()
            Dim p = s.Split(":"c)
            If p.Length > 2 Then Throw BadIndex()
            Dim a = Cell(p(0), True), b = Cell(p(p.Length - 1), False)
            Return {a(0), a(1), b(0), b(1)}
        End Function

        Private Shared Function Cell(s As String, first As Boolean) As Integer()
            Dim i = 0, c = 0
            While i < s.Length AndAlso s(i) >= "A"c AndAlso s(i) <= "Z"c AndAlso c <= MaxC
                c = c * 26 + AscW(s(i)) - 64
                i += 1
            End While
            Dim r As Integer
            If i = s.Length Then
                r = If(first, 1, MaxR)
            ElseIf Not Integer.TryParse(s.Substring(i), r) Then
                Throw BadIndex()
            End If
            If c = 0 Then c = If(first, 1, MaxC)
            If i = 0 AndAlso i = s.Length OrElse r < 1 OrElse r > MaxR OrElse c > MaxC Then Throw BadIndex()
            Return {r, c}
        End Function

        Friend Shared Function ColName(c As Integer) As String
            Dim s = ""
            While c > 0
                s = ChrW(65 + (c - 1) Mod 26) & s
                c = (c - 1) \ 26
            End While
            Return s
        End Function

        Private Shared Function CellP(d As Dictionary(Of String, Object), k As String) As Object
            Dim v As Object = Nothing
            If d IsNot Nothing AndAlso d.TryGetValue(k, v) Then Return v
            If k = "Text" OrElse k = "Formula" Then
                ' An untouched Text / Formula is ""; for a constant, its text.
                Return If(d IsNot Nothing AndAlso d.TryGetValue("Value", v) AndAlso v IsNot Nothing, CStr(v), "")
            End If
            Dim i = k.IndexOf("|"c)
            Defaults.TryGetValue(If(i < 0, k, "Edge" & k.Substring(i)), v)
            Return v
        End Function

        ''' <summary>An untouched cell, as in Excel with its default font.</summary>
        Private Shared ReadOnly Defaults As New Dictionary(Of String, Object) From {
            {"NumberFormat", "G/標準"}, {"HorizontalAlignment", CInt(XlHAlign.xlHAlignGeneral)},
            {"VerticalAlignment", CInt(XlVAlign.xlVAlignCenter)}, {"IndentLevel", 0}, {"WrapText", False},
            {"Orientation", CInt(XlOrientation.xlHorizontal)}, {"Locked", True}, {"Style", "標準"},
            {"Font.Name", "游ゴシック"}, {"Font.Size", 11.0}, {"Font.Color", 0}, {"Font.FontStyle", "標準"},
            {"Font.Bold", False}, {"Font.Strikethrough", False},
            {"Interior.Color", 16777215}, {"Interior.ColorIndex", CInt(XlColorIndex.xlColorIndexNone)},
            {"Interior.Pattern", CInt(XlPattern.xlPatternNone)}, {"Interior.PatternColor", 0},
            {"Edge|LineStyle", CInt(XlLineStyle.xlLineStyleNone)}, {"Edge|Color", 0}, {"Edge|Weight", CInt(XlBorderWeight.xlThin)},
            {"ColumnWidth", 8.38}, {"RowHeight", 18.75}}

        ''' <summary>Property k shared by the cells of an area, or DBNull when they differ.</summary>
        Friend Function GetR(r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer, k As String) As Object
            Dim found As Long = 0, v As Object = Nothing
            For Each e In Store
                Dim r = CInt(e.Key \ W), c = CInt(e.Key Mod W)
                If r < r1 OrElse r > r2 OrElse c < c1 OrElse c > c2 Then Continue For
                Dim x = CellP(e.Value, k)
                If found > 0 AndAlso Not Same(v, x) Then Return DBNull.Value
                v = x
                found += 1
            Next
            If found < CLng(r2 - r1 + 1) * (c2 - c1 + 1) OrElse found = 0 Then
                Dim x = CellP(Nothing, k)
                If found > 0 AndAlso Not Same(v, x) Then Return DBNull.Value
                v = x
            End If
            Return v
        End Function

        Friend Sub SetR(r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer, k As String, v As Object)
            For r = r1 To r2
                For c = c1 To c2
                    Dim d As Dictionary(Of String, Object) = Nothing
                    If Not Store.TryGetValue(r * W + c, d) Then
                        d = New Dictionary(Of String, Object)
                        Store(r * W + c) = d
                    End If
                    d(k) = v
                Next
            Next
        End Sub
    End Class

    Public Class Worksheet
        Inherits _Worksheet

        Friend Sub New(wb As Workbook)
            MyBase.New(wb)
        End Sub
    End Class

    ''' <summary>Getter and setter of named values behind a Font, Interior or Border.</summary>
    Friend Class Bag
        Friend ReadOnly [Get] As Func(Of String, Object)
        Friend ReadOnly [Set] As Action(Of String, Object)

        Friend Sub New(g As Func(Of String, Object), s As Action(Of String, Object))
            [Get] = g
            [Set] = s
        End Sub

        ''' <summary>Values of its own: the format of a conditional rule; what the rule does not set reads DBNull.</summary>
        Friend Sub New()
            Dim d As New Dictionary(Of String, Object)
            [Get] = Function(k) If(d.ContainsKey(k), d(k), DBNull.Value)
            [Set] = Sub(k, v) d(k) = v
        End Sub
    End Class

    Public Class Range
        Friend ReadOnly Sheet As _Worksheet
        Friend ReadOnly R1, C1, R2, C2 As Integer
        Private _font As Font, _interior As Interior, _borders As Borders

        Friend Sub New(ws As _Worksheet, r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer)
            Sheet = ws
            Me.R1 = r1 : Me.C1 = c1 : Me.R2 = r2 : Me.C2 = c2
        End Sub

        Friend Function GetP(k As String) As Object
            Return Sheet.GetR(R1, C1, R2, C2, k)
        End Function

        Friend Sub SetP(k As String, v As Object)
            Sheet.SetR(R1, C1, R2, C2, k, v)
        End Sub

        Friend Function Meets(o As Range) As Boolean
            Return o IsNot Nothing AndAlso o.Sheet Is Sheet AndAlso o.R1 <= R2 AndAlso o.R2 >= R1 AndAlso o.C1 <= C2 AndAlso o.C2 >= C1
        End Function

        ''' <summary>The cells of an edge: border 7..12 of this range as seen by Excel (5, 6: diagonals).</summary>
        Friend Function Edge(i As Integer) As Bag
            Dim a As Integer(), key As String
            Select Case i
                Case 5, 6 : a = {R1, C1, R2, C2} : key = "D" & i
                Case 7 : a = {R1, C1 - 1, R2, C1 - 1} : key = "R"
                Case 8 : a = {R1 - 1, C1, R1 - 1, C2} : key = "B"
                Case 9 : a = {R2, C1, R2, C2} : key = "B"
                Case 10 : a = {R1, C2, R2, C2} : key = "R"
                Case 11 : a = {R1, C1, R2, C2 - 1} : key = "R"
                Case 12 : a = {R1, C1, R2 - 1, C2} : key = "B"
                Case Else : Throw BadIndex()
            End Select
            Return New Bag(Function(p) Sheet.GetR(a(0), a(1), a(2), a(3), key & "|" & p),
                           Sub(p, v) Sheet.SetR(a(0), a(1), a(2), a(3), key & "|" & p, v))
        End Function

        Public ReadOnly Property Address(Optional RowAbsolute As Object = Nothing, Optional ColumnAbsolute As Object = Nothing,
                                         Optional ReferenceStyle As XlReferenceStyle = XlReferenceStyle.xlA1,
                                         Optional External As Object = Nothing, Optional RelativeTo As Object = Nothing) As String
            Get
                Dim dr = If(RowAbsolute Is Nothing OrElse CBool(RowAbsolute), "$", "")
                Dim dc = If(ColumnAbsolute Is Nothing OrElse CBool(ColumnAbsolute), "$", "")
                If R1 = 1 AndAlso R2 = MaxR Then Return dc & _Worksheet.ColName(C1) & ":" & dc & _Worksheet.ColName(C2)
                If C1 = 1 AndAlso C2 = MaxC Then Return dr & R1 & ":" & dr & R2
                Dim a = dc & _Worksheet.ColName(C1) & dr & R1
                Return If(R1 = R2 AndAlso C1 = C2, a, a & ":" & dc & _Worksheet.ColName(C2) & dr & R2)
            End Get
        End Property

        Public ReadOnly Property Column As Integer
            Get
                Return C1
            End Get
        End Property

        Public Overridable ReadOnly Property Count As Integer
            Get
                Return CInt(CLng(R2 - R1 + 1) * (C2 - C1 + 1))
            End Get
        End Property

        ''' <summary>The same area, counted by columns.</summary>
        Public ReadOnly Property Columns As Range
            Get
                Return New ColumnsRange(Sheet, R1, C1, R2, C2)
            End Get
        End Property

        ''' <summary>rng(n): n-th cell (row by row); rng(row, col): a cell from the top left; Cells("C4"): that cell.</summary>
        Default Public ReadOnly Property Item(RowIndex As Object, Optional ColumnIndex As Object = Nothing) As Range
            Get
                If ColumnIndex Is Nothing AndAlso TypeOf RowIndex Is String Then Return Sheet.Range(RowIndex)
                Dim r As Integer, c As Integer
                If ColumnIndex Is Nothing Then
                    Dim n = CInt(RowIndex) - 1, w = C2 - C1 + 1
                    r = R1 + n \ w : c = C1 + n Mod w
                Else
                    r = R1 + CInt(RowIndex) - 1
                    c = C1 - 1 + If(TypeOf ColumnIndex Is String, _Worksheet.Area(ColumnIndex & "1")(1), CInt(ColumnIndex))
                End If
                Return Sheet.Rng(r, c, r, c)
            End Get
        End Property

        ''' <summary>The merged area holding the top-left cell, or that cell.</summary>
        Public ReadOnly Property MergeArea As Range
            Get
                Dim m = Sheet.Merges.Find(Function(x) x.Meets(Sheet.Rng(R1, C1, R1, C1)))
                Return If(m, Sheet.Rng(R1, C1, R1, C1))
            End Get
        End Property

        ''' <summary>
        ''' Always merges the whole area as one block. Excel's Merge also takes an optional Across
        ''' argument that merges each row separately, which this stub lacks.
        ''' </summary>
        Public Sub Merge()
            Sheet.Merges.RemoveAll(Function(x) x.Meets(Me))
            Sheet.Merges.Add(Me)
        End Sub

        ''' <summary>The table holding the top-left cell, or Nothing.</summary>
        Public ReadOnly Property ListObject As ListObject
            Get
                Return Sheet.ListObjects.Items.Find(Function(l) l.Range.Meets(Sheet.Rng(R1, C1, R1, C1)))
            End Get
        End Property

        Public ReadOnly Property FormatConditions As FormatConditions
            Get
                Return New FormatConditions(Me)
            End Get
        End Property

        Public ReadOnly Property SparklineGroups As SparklineGroups
            Get
                Return New SparklineGroups(Me)
            End Get
        End Property

        Public ReadOnly Property Hyperlinks As Hyperlinks
            Get
                Return New Hyperlinks(Me)
            End Get
        End Property

        Public ReadOnly Property Comment As Comment
            Get
                Dim c As Comment = Nothing
                Sheet.Notes.TryGetValue(R1 * _Worksheet.W + C1, c)
                Return c
            End Get
        End Property

        Public Function AddComment(Optional Text As Object = Nothing) As Comment
            Dim c As New Comment With {.Content = CStr(Text)}
            ' An existing note on the top-left cell is silently replaced. Excel throws when
            ' AddComment is called on a cell that already has a comment.
            Sheet.Notes(R1 * _Worksheet.W + C1) = c
            Return c
        End Function

        ''' <summary>The rule of the cells, or an empty one whose Type throws until Add is called.</summary>
        Public ReadOnly Property Validation As Validation
            Get
                Return If(TryCast(GetP("Validation"), Validation), New Validation(Me))
            End Get
        End Property

        ''' <summary>Points from the sheet's left edge: a column of width w is Int(w * 8 + 5) pixels with the default font.</summary>
        Public ReadOnly Property Left As Object
            Get
                Dim x As Double = 0
                For c = 1 To C1 - 1
                    x += Math.Truncate(CDbl(Sheet.GetR(0, c, 0, c, "ColumnWidth")) * 8 + 5) * 0.75
                Next
                Return x
            End Get
        End Property

        Public Property ColumnWidth As Object
            Get
                Return Sheet.GetR(0, C1, 0, C2, "ColumnWidth")
            End Get
            Set(value As Object)
                Sheet.SetR(0, C1, 0, C2, "ColumnWidth", value)
            End Set
        End Property

        Public Property RowHeight As Object
            Get
                Return Sheet.GetR(R1, 0, R2, 0, "RowHeight")
            End Get
            Set(value As Object)
                Sheet.SetR(R1, 0, R2, 0, "RowHeight", value)
            End Set
        End Property

        Public ReadOnly Property Font As Font
            Get
                If _font Is Nothing Then _font = New Font(New Bag(Function(k) GetP("Font." & k), Sub(k, v) SetP("Font." & k, v)))
                Return _font
            End Get
        End Property

        Public ReadOnly Property Interior As Interior
            Get
                If _interior Is Nothing Then _interior = New Interior(New Bag(Function(k) GetP("Interior." & k), Sub(k, v) SetP("Interior." & k, v)))
                Return _interior
            End Get
        End Property

        Public ReadOnly Property Borders As Borders
            Get
                If _borders Is Nothing Then _borders = New Borders(Me)
                Return _borders
            End Get
        End Property

        ''' <summary>Deselects an activated chart, as selecting a cell does.</summary>
        Public Function [Select]() As Object
            ' Only clears the workbook's active chart and returns True. Excel's Select also makes
            ' this range the selection and moves the active cell, which this stub never does.
            Sheet.Book.ActiveChart = Nothing
            Return True
        End Function

        Public Property Value(Optional RangeValueDataType As Object = Nothing) As Object
            Get
                ' A multi-cell range gives its shared value or DBNull here. Excel gives a
                ' two-dimensional array of the cells' values instead.
                Return GetP("Value")
            End Get
            Set(value As Object)
                ' A scalar is written to every cell, as in Excel. An array, however, is stored
                ' whole in each cell, whereas Excel spreads its elements over the cells.
                SetP("Value", value)
            End Set
        End Property

        ''' <summary>The Value, a date as its serial number.</summary>
        Public ReadOnly Property Value2 As Object
            Get
                Dim v As Object = Value
                Return If(TypeOf v Is Date, CDate(v).ToOADate(), v)
            End Get
        End Property

        ''' <summary>As set; else the text of the Value ("" when empty).</summary>
        Public Property Text As Object
            Get
                ' The text here is CStr of the value. Excel formats it with the cell's
                ' NumberFormat and column width.
                Return GetP("Text")
            End Get
            Set(value As Object)
                ' Excel's Text is read-only and throws when set. This stub stores the value and
                ' hands it back.
                SetP("Text", value)
            End Set
        End Property

        ''' <summary>As set (e.g. "=SUM(A1:A3)"); else the text of the Value ("" when empty).</summary>
        Public Property Formula As Object
            Get
                Return GetP("Formula")
            End Get
            Set(value As Object)
                ' The formula is only stored. Unlike Excel, nothing is calculated, so Value and
                ' Text keep whatever they held before.
                SetP("Formula", value)
            End Set
        End Property

        Public Property NumberFormat As Object
            Get
                Return GetP("NumberFormat")
            End Get
            Set(value As Object)
                SetP("NumberFormat", value)
            End Set
        End Property

        Public Property HorizontalAlignment As Object
            Get
                Return GetP("HorizontalAlignment")
            End Get
            Set(value As Object)
                SetP("HorizontalAlignment", value)
            End Set
        End Property

        Public Property VerticalAlignment As Object
            Get
                Return GetP("VerticalAlignment")
            End Get
            Set(value As Object)
                SetP("VerticalAlignment", value)
            End Set
        End Property

        Public Property IndentLevel As Object
            Get
                Return GetP("IndentLevel")
            End Get
            Set(value As Object)
                SetP("IndentLevel", value)
            End Set
        End Property

        Public Property WrapText As Object
            Get
                Return GetP("WrapText")
            End Get
            Set(value As Object)
                SetP("WrapText", value)
            End Set
        End Property

        Public Property Orientation As Object
            Get
                Return GetP("Orientation")
            End Get
            Set(value As Object)
                SetP("Orientation", value)
            End Set
        End Property

        Public Property Locked As Object
            Get
                Return GetP("Locked")
            End Get
            Set(value As Object)
                SetP("Locked", value)
            End Set
        End Property

        ''' <summary>A Style; set it to a style name ("見出し 1") or a Style.</summary>
        Public Property Style As Object
            Get
                Dim s = GetP("Style")
                Return If(TypeOf s Is String, New Style(CStr(s)), s)
            End Get
            Set(value As Object)
                SetP("Style", If(TypeOf value Is Style, DirectCast(value, Style).Name, value))
            End Set
        End Property
    End Class

    Friend Class ColumnsRange
        Inherits Range

        Friend Sub New(ws As _Worksheet, r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer)
            MyBase.New(ws, r1, c1, r2, c2)
        End Sub

        Public Overrides ReadOnly Property Count As Integer
            Get
                Return C2 - C1 + 1
            End Get
        End Property
    End Class

    Public Class Style
        Public ReadOnly Property Name As String

        Friend Sub New(name As String)
            Me.Name = name
        End Sub
    End Class

    Public Class Font
        Private ReadOnly _b As Bag

        Friend Sub New(b As Bag)
            _b = b
        End Sub

        Public Property Bold As Object
            Get
                Return _b.Get("Bold")
            End Get
            Set(value As Object)
                _b.Set("Bold", value)
            End Set
        End Property

        Public Property Color As Object
            Get
                Return _b.Get("Color")
            End Get
            Set(value As Object)
                _b.Set("Color", value)
            End Set
        End Property

        Public Property FontStyle As Object
            Get
                Return _b.Get("FontStyle")
            End Get
            Set(value As Object)
                _b.Set("FontStyle", value)
            End Set
        End Property

        Public Property Name As Object
            Get
                Return _b.Get("Name")
            End Get
            Set(value As Object)
                _b.Set("Name", value)
            End Set
        End Property

        Public Property Size As Object
            Get
                Return _b.Get("Size")
            End Get
            Set(value As Object)
                _b.Set("Size", value)
            End Set
        End Property

        Public Property Strikethrough As Object
            Get
                Return _b.Get("Strikethrough")
            End Get
            Set(value As Object)
                _b.Set("Strikethrough", value)
            End Set
        End Property
    End Class

    Public Class Interior
        Private ReadOnly _b As Bag

        Friend Sub New(b As Bag)
            _b = b
        End Sub

        Public Property Color As Object
            Get
                Return _b.Get("Color")
            End Get
            Set(value As Object)
                _b.Set("Color", value)
            End Set
        End Property

        Public Property ColorIndex As Object
            Get
                Return _b.Get("ColorIndex")
            End Get
            Set(value As Object)
                _b.Set("ColorIndex", value)
            End Set
        End Property

        Public Property Pattern As Object
            Get
                Return _b.Get("Pattern")
            End Get
            Set(value As Object)
                _b.Set("Pattern", value)
            End Set
        End Property

        Public Property PatternColor As Object
            Get
                Return _b.Get("PatternColor")
            End Get
            Set(value As Object)
                _b.Set("PatternColor", value)
            End Set
        End Property
    End Class

    ''' <summary>Borders(xlEdgeTop...) of a range. LineStyle / Color: shared by the four edges (DBNull if not);
    ''' setting them sets the edges and the inside lines.</summary>
    Public Class Borders
        Private ReadOnly _r As Range
        Private ReadOnly _items As New Dictionary(Of Integer, Border)

        Friend Sub New(r As Range)
            _r = r
        End Sub

        Default Public ReadOnly Property Item(Index As XlBordersIndex) As Border
            Get
                If Not _items.ContainsKey(Index) Then _items(Index) = New Border(_r.Edge(Index))
                Return _items(Index)
            End Get
        End Property

        Private Function Common(p As String) As Object
            Dim v = Item(XlBordersIndex.xlEdgeLeft).Get(p)
            For i = 8 To 10
                If Not Same(v, Item(i).Get(p)) Then Return DBNull.Value
            Next
            Return v
        End Function

        Private Sub SetAll(p As String, v As Object)
            For i = 7 To 12
                _r.Edge(i).Set(p, v)
            Next
        End Sub

        Public Property Color As Object
            Get
                Return Common("Color")
            End Get
            Set(value As Object)
                SetAll("Color", value)
            End Set
        End Property

        Public Property LineStyle As Object
            Get
                Return Common("LineStyle")
            End Get
            Set(value As Object)
                SetAll("LineStyle", value)
            End Set
        End Property
    End Class

    ''' <summary>One edge of a range; an edge is shared by the cells on both sides, as in Excel.</summary>
    Public Class Border
        Private ReadOnly _b As Bag

        Friend Sub New(b As Bag)
            _b = b
        End Sub

        Friend Function [Get](p As String) As Object
            Return _b.Get(p)
        End Function

        Public Property Color As Object
            Get
                Return _b.Get("Color")
            End Get
            Set(value As Object)
                _b.Set("Color", value)
            End Set
        End Property

        Public Property LineStyle As Object
            Get
                Return _b.Get("LineStyle")
            End Get
            Set(value As Object)
                _b.Set("LineStyle", value)
            End Set
        End Property

        Public Property Weight As Object
            Get
                Return _b.Get("Weight")
            End Get
            Set(value As Object)
                _b.Set("Weight", value)
            End Set
        End Property
    End Class

    Public Class Comments
        Inherits XlCollection(Of Comment)
    End Class

    Public Class Comment
        Friend Content As String

        Public Function Text() As String
            Return Content
        End Function
    End Class

    Public Class Hyperlinks
        Inherits XlCollection(Of Hyperlink)
        Private ReadOnly _r As Range

        Friend Sub New(r As Range)
            _r = r
            View = Function() r.Sheet.Links.Where(Function(h) r.Meets(h.Anchor))
        End Sub

        ''' <summary>A link on Anchor; TextToDisplay becomes its Name and the cell's value, as in Excel.</summary>
        Public Function Add(Anchor As Object, Address As String, Optional SubAddress As Object = Nothing,
                            Optional ScreenTip As Object = Nothing, Optional TextToDisplay As Object = Nothing) As Object
            ' Anchor must be a Range here. Excel also accepts a Shape as the anchor, which would
            ' fail this cast.
            Dim a = DirectCast(Anchor, Range)
            Dim h As New Hyperlink With {.Anchor = a, .Address = Address, .SubAddress = CStr(If(SubAddress, "")),
                .ScreenTip = CStr(If(ScreenTip, "")), .Name = CStr(If(TextToDisplay, Address))}
            If TextToDisplay IsNot Nothing Then a.Value = TextToDisplay
            _r.Sheet.Links.Add(h)
            Return h
        End Function
    End Class

    Public Class Hyperlink
        Friend Anchor As Range
        Public Property Address As String
        Public Property Name As String
        Public Property ScreenTip As String
        Public Property SubAddress As String
    End Class

    ''' <summary>A rule made by Range.Validation.Add; Type throws while there is none, as in Excel.</summary>
    Public Class Validation
        Private ReadOnly _r As Range
        Private _type As Integer?

        Friend Sub New(r As Range)
            _r = r
        End Sub

        Public Sub Add(Type As Integer, Optional AlertStyle As Integer = 1, Optional [Operator] As Integer = 1,
                       Optional Formula1 As String = "", Optional Formula2 As String = "")
            _type = Type
            Me.AlertStyle = AlertStyle
            Me.Operator = [Operator]
            Me.Formula1 = Formula1
            Me.Formula2 = Formula2
            ' Any earlier rule on these cells is overwritten. Excel throws when Add is called on a
            ' range that already has validation, until Delete is called.
            _r.SetP("Validation", Me)
        End Sub

        Public Property Type As Integer
            Get
                If _type Is Nothing Then Throw New System.Runtime.InteropServices.COMException("No validation rule.")
                Return _type.Value
            End Get
            Set(value As Integer)
                _type = value
            End Set
        End Property

        Public Property AlertStyle As Integer = 1
        Public Property ErrorMessage As String = ""
        Public Property ErrorTitle As String = ""
        Public Property Formula1 As String = ""
        Public Property Formula2 As String = ""
        Public Property IgnoreBlank As Boolean = True
        Public Property IMEMode As Integer
        Public Property InCellDropdown As Boolean = True
        Public Property InputMessage As String = ""
        Public Property InputTitle As String = ""
        Public Property [Operator] As Integer = 1
        Public Property ShowError As Boolean = True
        Public Property ShowInput As Boolean = True
        Public Property Value As Boolean = True
    End Class

    Public Class PageSetup
        Public Property Orientation As XlPageOrientation = XlPageOrientation.xlPortrait
        Public Property PaperSize As XlPaperSize = XlPaperSize.xlPaperA4
        Public Property PrintArea As String = ""
        Public Property PrintTitleRows As String = ""
        Public Property TopMargin As Double = 54
        Public Property BottomMargin As Double = 54
        Public Property LeftMargin As Double = 50.4
        Public Property RightMargin As Double = 50.4
        ''' <summary>Excel's default 0.3 inch, read in points as Excel gives it (0.3 * 72, not 21.6).</summary>
        Public Property HeaderMargin As Double = 0.3 * 72
        Public Property FooterMargin As Double = 0.3 * 72
        Public Property LeftHeader As String = ""
        Public Property CenterHeader As String = ""
        Public Property RightHeader As String = ""
        Public Property LeftFooter As String = ""
        Public Property CenterFooter As String = ""
        Public Property RightFooter As String = ""
    End Class

    Public Class HPageBreaks
        Inherits XlCollection(Of Range)

        Public Sub Add(Before As Object)
            ' Nothing is returned. Excel's HPageBreaks.Add returns the new HPageBreak object.
            Items.Add(DirectCast(Before, Range))
        End Sub
    End Class

    Public Class VPageBreaks
        Inherits XlCollection(Of Range)

        Public Sub Add(Before As Object)
            ' Nothing is returned. Excel's VPageBreaks.Add returns the new VPageBreak object.
            Items.Add(DirectCast(Before, Range))
        End Sub
    End Class

End Namespace
