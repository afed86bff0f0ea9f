' Stand-in for Excel (Microsoft.Office.Interop.Excel), a host program these machines lack: a plain
' in-memory model that holds what a caller sets and hands it back. Tables (list objects), sorting,
' filters, conditional formats and sparklines.
Namespace Microsoft.Office.Interop.Excel

    Public Class ListObjects
        Inherits XlCollection(Of ListObject)
        Private ReadOnly _ws As _Worksheet

        Friend Sub New(ws As _Worksheet)
            _ws = ws
            KeyOf = Function(l) l.Name
        End Sub

        ''' <summary>A table over Source (a Range or an address), named "テーブル1"..., with Excel's default style.</summary>
        Public Function Add(Optional SourceType As Object = Nothing, Optional Source As Object = Nothing,
                            Optional LinkSource As Object = Nothing, Optional XlListObjectHasHeaders As Object = Nothing,
                            Optional Destination As Object = Nothing, Optional TableStyleName As Object = Nothing) As ListObject
            ' SourceType, LinkSource and Destination are ignored and Source is always read as a
            ' range. XlListObjectHasHeaders set to xlGuess counts as headers, whereas Excel's
            ' xlGuess looks at the first row to decide.
            Dim n = 1
            While _ws.Book.SheetList.OfType(Of _Worksheet).Any(Function(s) s.ListObjects.Items.Exists(Function(l) l.Name = "テーブル" & n))
                n += 1
            End While
            Dim lo As New ListObject With {.Name = "テーブル" & n, .Range = _ws.Range(Source),
                .ShowHeaders = XlListObjectHasHeaders Is Nothing OrElse CInt(XlListObjectHasHeaders) <> XlYesNoGuess.xlNo,
                .TableStyle = If(TableStyleName, "TableStyleMedium2")}
            Items.Add(lo)
            Return lo
        End Function
    End Class

    Public Class ListObject
        Private _style As Object
        Public Property Name As String
        Public Property Range As Range
        Public Property ShowAutoFilterDropDown As Boolean = True
        Public Property ShowHeaders As Boolean = True
        Public Property ShowTotals As Boolean
        Public Property ShowTableStyleColumnStripes As Boolean
        Public Property ShowTableStyleFirstColumn As Boolean
        Public Property ShowTableStyleLastColumn As Boolean
        Public Property ShowTableStyleRowStripes As Boolean = True
        Public ReadOnly Property Sort As New Sort
        Public ReadOnly Property AutoFilter As AutoFilter

        Friend Sub New()
            AutoFilter = New AutoFilter(Me)
        End Sub

        ''' <summary>A TableStyle; set it to a style name, or to "" for none (then it reads "", as in Excel).</summary>
        Public Property TableStyle As Object
            Get
                Return _style
            End Get
            Set(value As Object)
                _style = If(TypeOf value Is String AndAlso CStr(value) <> "", New TableStyle(CStr(value)), value)
            End Set
        End Property

        Public ReadOnly Property HeaderRowRange As Range
            Get
                If Not ShowHeaders Then Return Nothing
                Return Range.Sheet.Rng(Range.R1, Range.C1, Range.R1, Range.C2)
            End Get
        End Property

        ''' <summary>The data rows: between the header row and the totals row.</summary>
        Public ReadOnly Property ListRows As ListRows
            Get
                Dim r = Range, first = r.R1 + If(ShowHeaders, 1, 0), last = r.R2 - If(ShowTotals, 1, 0)
                Return New ListRows With {.View = Function() Enumerable.Range(first, Math.Max(0, last - first + 1)).Select(
                    Function(i) New ListRow With {.Range = r.Sheet.Rng(i, r.C1, i, r.C2)})}
            End Get
        End Property
    End Class

    Public Class TableStyle
        Public ReadOnly Property Name As String

        Friend Sub New(name As String)
            Me.Name = name
        End Sub
    End Class

    Public Class ListRows
        Inherits XlCollection(Of ListRow)
    End Class

    Public Class ListRow
        Public Property Range As Range
    End Class

    Public Class Sort
        Public Property Header As XlYesNoGuess = XlYesNoGuess.xlYes
        Public ReadOnly Property SortFields As New SortFields
    End Class

    Public Class SortFields
        Inherits XlCollection(Of SortField)

        Public Function Add(Key As Range, Optional SortOn As XlSortOn = XlSortOn.xlSortOnValues,
                            Optional Order As XlSortOrder = XlSortOrder.xlAscending) As SortField
            Dim f As New SortField With {.Key = Key, .SortOn = SortOn, .Order = Order}
            Items.Add(f)
            Return f
        End Function

        Public Sub Clear()
            Items.Clear()
        End Sub
    End Class

    Public Class SortField
        Public Property Key As Range
        Public Property Order As XlSortOrder
        Public Property SortOn As XlSortOn
    End Class

    Public Class AutoFilter
        Public ReadOnly Property Filters As Filters

        Friend Sub New(lo As ListObject)
            Filters = New Filters(lo)
        End Sub

        ''' <summary>True while a column filter is on.</summary>
        Public ReadOnly Property FilterMode As Boolean
            Get
                Return Filters.List.Exists(Function(f) f.On)
            End Get
        End Property
    End Class

    ''' <summary>One Filter per column of the table: Filters(column number).</summary>
    Public Class Filters
        Inherits XlCollection(Of Filter)

        Friend Sub New(lo As ListObject)
            View = Function()
                       Dim n = lo.Range.C2 - lo.Range.C1 + 1
                       While Items.Count < n
                           Items.Add(New Filter)
                       End While
                       Return Items.Take(n)
                   End Function
        End Sub
    End Class

    ''' <summary>
    ''' In Excel, On, Criteria1, Criteria2 and Operator are read-only and change only through
    ''' Range.AutoFilter; here a caller sets them directly, and FilterMode reads On.
    ''' </summary>
    Public Class Filter
        Public Property [On] As Boolean
        Public Property Criteria1 As Object
        Public Property Criteria2 As Object
        Public Property [Operator] As XlAutoFilterOperator
    End Class

    ''' <summary>The rules that apply to any cell of a range; Add... makes a rule that applies to the range.</summary>
    Public Class FormatConditions
        Inherits XlCollection(Of Object)
        Private ReadOnly _r As Range

        Friend Sub New(r As Range)
            _r = r
            View = Function() r.Sheet.Conds.Where(Function(c) r.Meets(c.AppliesTo))
        End Sub

        Private Function Put(c As Object) As Object
            c.AppliesTo = _r
            _r.Sheet.Conds.Add(c)
            Return c
        End Function

        Public Function Add(Type As Object, Optional [Operator] As Object = Nothing, Optional Formula1 As Object = Nothing,
                            Optional Formula2 As Object = Nothing) As Object
            ' Type and Formula2 are ignored and the rule keeps no type, whereas Excel's
            ' FormatCondition records whether it compares cell values or evaluates an expression,
            ' and uses Formula2 for between-style operators.
            Return Put(New FormatCondition With {.Operator = CInt(If([Operator], 0)), .Formula1 = CStr(If(Formula1, ""))})
        End Function

        Public Function AddIconSetCondition() As Object
            Return Put(New IconSetCondition)
        End Function

        ''' <summary>ColorScaleType 2: lowest and highest value; 3: lowest, 50th percentile, highest.</summary>
        Public Function AddColorScale(ColorScaleType As Integer) As Object
            Dim s As New ColorScale
            s.ColorScaleCriteria.Items.Add(New ColorScaleCriterion With {.Type = XlConditionValueTypes.xlConditionValueLowestValue})
            If ColorScaleType = 3 Then s.ColorScaleCriteria.Items.Add(New ColorScaleCriterion With {.Type = XlConditionValueTypes.xlConditionValuePercentile})
            s.ColorScaleCriteria.Items.Add(New ColorScaleCriterion With {.Type = XlConditionValueTypes.xlConditionValueHighestValue})
            Return Put(s)
        End Function

        Public Function AddAboveAverage() As Object
            Return Put(New AboveAverage)
        End Function
    End Class

    Public Class FormatCondition
        Public Property AppliesTo As Range
        Public Property [Operator] As Integer
        Public Property Formula1 As String
        Public ReadOnly Property Font As New Font(New Bag)
        Public ReadOnly Property Interior As New Interior(New Bag)
    End Class

    Public Class IconSetCondition
        Public Property AppliesTo As Range
        ''' <summary>An IconSet; set its ID.</summary>
        Public Property IconSet As Object = New IconSet
        ''' <summary>xlIconSets.</summary>
        Public ReadOnly Property Type As Integer = 6
    End Class

    Public Class IconSet
        Public Property ID As XlIconSet = XlIconSet.xl3Arrows
    End Class

    Public Class ColorScale
        Public Property AppliesTo As Range
        Public ReadOnly Property ColorScaleCriteria As New ColorScaleCriteria
    End Class

    Public Class ColorScaleCriteria
        Inherits XlCollection(Of ColorScaleCriterion)
    End Class

    Public Class ColorScaleCriterion
        Public Property Type As XlConditionValueTypes
        Public ReadOnly Property FormatColor As New FormatColor
    End Class

    Public Class FormatColor
        Public Property Color As Object
    End Class

    Public Class AboveAverage
        Public Property AppliesTo As Range
        Public Property AboveBelow As XlAboveBelow = XlAboveBelow.xlAboveAverage
        Public ReadOnly Property Font As New Font(New Bag)
        Public ReadOnly Property Interior As New Interior(New Bag)
    End Class

    ''' <summary>The sparkline groups placed in any cell of a range; Add places one in the range.</summary>
    Public Class SparklineGroups
        Inherits XlCollection(Of SparklineGroup)
        Private ReadOnly _r As Range

        Friend Sub New(r As Range)
            _r = r
            View = Function() r.Sheet.Sparks.Where(Function(g) r.Meets(g.Location))
        End Sub

        Public Function Add(Type As XlSparkType, SourceData As String) As SparklineGroup
            Dim g As New SparklineGroup With {.Type = Type, .SourceData = SourceData, .Location = _r}
            _r.Sheet.Sparks.Add(g)
            Return g
        End Function
    End Class

    Public Class SparklineGroup
        Public Property Location As Range
        Public Property SourceData As String
        Public Property Type As XlSparkType
        Public ReadOnly Property Axes As New SparkAxes
    End Class

    Public Class SparkAxes
        Public ReadOnly Property Vertical As New SparkVerticalAxis
    End Class

    Public Class SparkVerticalAxis
        Public Property CustomMinScaleValue As Object
        Public Property MaxScaleType As XlSparkScale = XlSparkScale.xlSparkScaleSingle
        Public Property MinScaleType As XlSparkScale = XlSparkScale.xlSparkScaleSingle
    End Class

End Namespace
