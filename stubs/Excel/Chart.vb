' Stand-in for Excel (Microsoft.Office.Interop.Excel), a host program these machines lack: a plain
' in-memory model that holds what a caller sets and hands it back. Shapes, embedded charts and chart
' sheets; a new chart reads as Excel's new clustered column chart until a caller sets it otherwise.
Namespace Microsoft.Office.Interop.Excel

    Public Class Shapes
        Inherits XlCollection(Of Shape)

        Friend Sub New()
            KeyOf = Function(s) s.Name
        End Sub

        Private Function Put(s As Shape, left As Single) As Shape
            s.Left = left
            s.Name = If(s.Type = Core.MsoShapeType.msoPicture, "図 ", If(s.Type = Core.MsoShapeType.msoChart, "グラフ ", "正方形/長方形 ")) & (Items.Count + 1)
            Items.Add(s)
            Return s
        End Function

        ''' <summary>
        ''' Only Left is kept. The file named by Filename is never read, and Top, Width and Height
        ''' are dropped, whereas Excel loads the picture from the file and places it at the given
        ''' position and size.
        ''' </summary>
        Public Function AddPicture(Filename As String, LinkToFile As Core.MsoTriState, SaveWithDocument As Core.MsoTriState,
                                   Left As Single, Top As Single, Width As Single, Height As Single) As Shape
            Return Put(New Shape(Core.MsoShapeType.msoPicture, Nothing), Left)
        End Function

        ''' <summary>
        ''' Type, Top, Width and Height are ignored, and every shape records msoAutoShape under the
        ''' same name stem, whereas Excel draws the AutoShape kind that Type names at the given
        ''' position and size.
        ''' </summary>
        Public Function AddShape(Type As Integer, Left As Single, Top As Single, Width As Single, Height As Single) As Shape
            Return Put(New Shape(Core.MsoShapeType.msoAutoShape, Nothing), Left)
        End Function

        Friend Function AddChart(co As ChartObject, left As Single) As Shape
            Put(New Shape(Core.MsoShapeType.msoChart, co), left)
            co.Chart.Name = Items.Last().Name
            Return Items.Last()
        End Function
    End Class

    Public Class Shape
        Public Property Name As String
        Public Property AlternativeText As String = ""
        Public Property Left As Single
        Public Property Visible As Core.MsoTriState = Core.MsoTriState.msoTrue
        Public ReadOnly Property Type As Core.MsoShapeType
        Public ReadOnly Property OLEFormat As OLEFormat

        Friend Sub New(type As Core.MsoShapeType, obj As Object)
            Me.Type = type
            OLEFormat = New OLEFormat(obj)
        End Sub
    End Class

    Public Class OLEFormat
        ''' <summary>The ChartObject of a chart shape.</summary>
        Public ReadOnly Property [Object] As Object

        Friend Sub New(obj As Object)
            [Object] = obj
        End Sub
    End Class

    ''' <summary>The charts embedded in a sheet (its chart shapes); Add embeds one.</summary>
    Public Class ChartObjects
        Inherits XlCollection(Of ChartObject)
        Private ReadOnly _ws As _Worksheet

        Friend Sub New(ws As _Worksheet)
            _ws = ws
            View = Function() ws.Shapes.Items.Where(Function(s) s.Type = Core.MsoShapeType.msoChart).Select(Function(s) DirectCast(s.OLEFormat.Object, ChartObject))
        End Sub

        ''' <summary>
        ''' Top, Width and Height are dropped and only Left reaches the chart's shape; in Excel the
        ''' new ChartObject takes all four as its position and size.
        ''' </summary>
        Public Function Add(Left As Double, Top As Double, Width As Double, Height As Double) As ChartObject
            Dim co As New ChartObject With {.Chart = New Chart(_ws.Book, False)}
            _ws.Shapes.AddChart(co, CSng(Left))
            Return co
        End Function
    End Class

    Public Class ChartObject
        Public Property Chart As Chart
    End Class

    ''' <summary>A chart: a chart sheet (in Sheets) or embedded (ChartObject.Chart).</summary>
    Public Class _Chart
        Friend ReadOnly Book As Workbook
        Private ReadOnly _isSheet As Boolean
        Private ReadOnly _axes As Axes
        Private ReadOnly _series As New SeriesCollection

        Public Property Name As String
        Public Property ChartType As XlChartType = XlChartType.xlColumnClustered
        Public Property ChartStyle As Object = 201
        Public Property ChartColor As Object = 10
        Public Property HasTitle As Boolean
        Public Property HasLegend As Boolean = True
        Public Property PlotBy As XlRowCol = XlRowCol.xlColumns
        Public ReadOnly Property ChartTitle As New ChartTitle
        Public ReadOnly Property Legend As New Legend
        Public ReadOnly Property PlotArea As New PlotArea

        Friend Sub New(wb As Workbook, isSheet As Boolean)
            Book = wb
            _isSheet = isSheet
            _axes = New Axes(Me)
            Axes(XlAxisType.xlCategory)
            Axes(XlAxisType.xlValue)
        End Sub

        ''' <summary>A pie or doughnut chart has no axes.</summary>
        Friend ReadOnly Property HasNoAxes As Boolean
            Get
                Return ChartType = XlChartType.xlPie OrElse ChartType = XlChartType.xlDoughnut
            End Get
        End Property

        Public ReadOnly Property Index As Integer
            Get
                Return Book.SheetList.IndexOf(Me) + 1
            End Get
        End Property

        ''' <summary>A chart sheet becomes the active sheet; an embedded chart the active chart.</summary>
        Public Sub Activate()
            If _isSheet Then
                Book.Activate(Me, Book.Selected.Contains(Me))
            Else
                Book.ActiveChart = DirectCast(Me, Chart)
            End If
        End Sub

        Public Sub [Select](Optional Replace As Object = Nothing)
            Book.Activate(Me, Replace IsNot Nothing AndAlso Not CBool(Replace))
        End Sub

        Public Sub Deselect()
            If Book.ActiveChart Is Me Then Book.ActiveChart = Nothing
        End Sub

        Public Function Axes() As Axes
            Return _axes
        End Function

        ''' <summary>The axis of that type and group (made on first use); a chart without axes throws, as in Excel.</summary>
        Public Function Axes(Type As Object, Optional AxisGroup As XlAxisGroup = XlAxisGroup.xlPrimary) As Axis
            If HasNoAxes Then Throw New System.Runtime.InteropServices.COMException("Method 'Axes' of object '_Chart' failed.", &H800A03EC)
            Dim key = CInt(Type) * 10 + AxisGroup
            If Not _axes.Map.ContainsKey(key) Then _axes.Map(key) = New Axis
            Return _axes.Map(key)
        End Function

        Public Function SeriesCollection() As SeriesCollection
            Return _series
        End Function

        Public Function SeriesCollection(Index As Object) As Series
            Return _series(Index)
        End Function
    End Class

    Public Class Chart
        Inherits _Chart

        Friend Sub New(wb As Workbook, isSheet As Boolean)
            MyBase.New(wb, isSheet)
        End Sub
    End Class

    Public Class ChartTitle
        Public Property Text As String = ""
        Public Property Position As XlChartElementPosition = XlChartElementPosition.xlChartElementPositionAutomatic
        Public Property Top As Double
    End Class

    Public Class Legend
        Public Property IncludeInLayout As Boolean = True
        Public Property Position As XlLegendPosition = XlLegendPosition.xlLegendPositionBottom
    End Class

    Public Class PlotArea
        Public Property Position As XlChartElementPosition = XlChartElementPosition.xlChartElementPositionAutomatic
        Public Property Top As Double
    End Class

    Public Class Axes
        Friend ReadOnly Map As New Dictionary(Of Integer, Axis)
        Private ReadOnly _chart As _Chart

        Friend Sub New(chart As _Chart)
            _chart = chart
        End Sub

        ''' <summary>None on a chart without axes; else the primary category and value axes and those made since.</summary>
        Public ReadOnly Property Count As Integer
            Get
                Return If(_chart.HasNoAxes, 0, Map.Count)
            End Get
        End Property
    End Class

    Public Class Axis
        Public Property HasMajorGridlines As Boolean
        Public ReadOnly Property AxisTitle As New AxisTitle
    End Class

    Public Class AxisTitle
        Public Property Text As String = ""
        Public Property Orientation As Object = CInt(XlOrientation.xlHorizontal)
    End Class

    Public Class SeriesCollection
        Inherits XlCollection(Of Series)

        Public Function NewSeries() As Series
            Dim s As New Series
            Items.Add(s)
            Return s
        End Function
    End Class

    Public Class Series
        Private ReadOnly _labels As New DataLabels
        Private ReadOnly _trendlines As New Trendlines
        ''' <summary>e.g. "=SERIES(Sheet1!$B$1,Sheet1!$A$2:$A$7,Sheet1!$B$2:$B$7,1)".</summary>
        Public Property Formula As String = ""
        Public Property HasDataLabels As Boolean

        Public Function DataLabels() As DataLabels
            Return _labels
        End Function

        Public Function DataLabels(Index As Object) As DataLabel
            Return _labels.Item(Index)
        End Function

        Public Function Trendlines() As Trendlines
            Return _trendlines
        End Function

        Public Function Trendlines(Index As Object) As Trendline
            Return _trendlines(Index)
        End Function
    End Class

    Public Class Trendlines
        Inherits XlCollection(Of Trendline)

        ''' <summary>
        ''' Only the trendline type can be given here, whereas Excel's Trendlines.Add also takes the
        ''' order, period, forward and backward spans, intercept, name and display options as
        ''' arguments.
        ''' </summary>
        Public Function Add(Optional Type As XlTrendlineType = XlTrendlineType.xlLinear) As Trendline
            Dim t As New Trendline With {.Type = Type}
            Items.Add(t)
            Return t
        End Function
    End Class

    Public Class Trendline
        Public Property Type As XlTrendlineType
        Public Property Forward As Integer
        Public Property Backward As Integer
    End Class

    ''' <summary>The labels of a series' points. Count (the number of points) may be set; Position set here
    ''' sets every label's.</summary>
    Public Class DataLabels
        Private ReadOnly _l As New List(Of DataLabel)
        Private _position As XlDataLabelPosition = XlDataLabelPosition.xlLabelPositionOutsideEnd
        Public Property ShowCategoryName As Boolean
        Public Property ShowPercentage As Boolean

        Public Property Count As Integer
            Get
                Return _l.Count
            End Get
            Set(value As Integer)
                ' Excel's DataLabels.Count is read-only; here setting it grows the list with
                ' labels at the current Position or trims it from the end.
                While _l.Count < value
                    _l.Add(New DataLabel With {.Position = _position})
                End While
                _l.RemoveRange(value, _l.Count - value)
            End Set
        End Property

        Public Property Position As XlDataLabelPosition
            Get
                Return _position
            End Get
            Set(value As XlDataLabelPosition)
                _position = value
                _l.ForEach(Sub(d) d.Position = value)
            End Set
        End Property

        Public Function Item(Index As Object) As DataLabel
            If CInt(Index) < 1 OrElse CInt(Index) > _l.Count Then Throw BadIndex()
            Return _l(CInt(Index) - 1)
        End Function
    End Class

    Public Class DataLabel
        Public Property Position As XlDataLabelPosition
        Public Property Type As Object = CInt(XlDataLabelsType.xlDataLabelsShowValue)
    End Class

End Namespace
