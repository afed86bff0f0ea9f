' Stand-in for Excel (Microsoft.Office.Interop.Excel), a host program these machines lack: a plain
' in-memory model that holds what a caller sets and hands it back. Application, workbooks, sheet
' collections, windows and names.
Namespace Microsoft.Office.Interop.Excel

    ''' <summary>Helpers shared by the stand-in.</summary>
    Friend Module XlShared
        Friend Const MaxR As Integer = 1048576, MaxC As Integer = 16384

        ''' <summary>What Excel throws for an index or name that is not in a collection.</summary>
        Friend Function BadIndex() As Exception
            Return New System.Runtime.InteropServices.COMException("Invalid index.", &H8002000B)
        End Function

        ''' <summary>Equal values; numbers compare by value whatever their boxed type (5, 5.0, an enum).</summary>
        Friend Function Same(a As Object, b As Object) As Boolean
            If a IsNot Nothing AndAlso b IsNot Nothing AndAlso Not TypeOf a Is String AndAlso Not TypeOf b Is String _
                AndAlso Not IsDBNull(a) AndAlso Not IsDBNull(b) AndAlso IsNumeric(a) AndAlso IsNumeric(b) Then Return CDbl(a) = CDbl(b)
            Return Object.Equals(a, b)
        End Function
    End Module

    ''' <summary>Base of the stand-in's collections: Item(1..Count) or by name; a bad index throws.</summary>
    Public Class XlCollection(Of T)
        Implements IEnumerable
        Friend Items As New List(Of T)
        ''' <summary>When set, the collection shows these (a view of other state) instead of Items.</summary>
        Friend View As Func(Of IEnumerable(Of T))
        Friend KeyOf As Func(Of T, String)

        Friend ReadOnly Property List As List(Of T)
            Get
                Return If(View Is Nothing, Items, View().ToList())
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As T
            Get
                Dim l = List
                If TypeOf Index Is String Then
                    For Each x In l
                        If KeyOf IsNot Nothing AndAlso String.Equals(KeyOf(x), CStr(Index), StringComparison.OrdinalIgnoreCase) Then Return x
                    Next
                ElseIf IsNumeric(Index) AndAlso CInt(Index) >= 1 AndAlso CInt(Index) <= l.Count Then
                    Return l(CInt(Index) - 1)
                End If
                Throw BadIndex()
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.GetEnumerator()
        End Function
    End Class

    <System.Runtime.InteropServices.ComVisible(True), System.Runtime.InteropServices.ProgId("Excel.Application.16")>
    Public Class Application
        Public ReadOnly Property Workbooks As Workbooks
        Public ReadOnly Property ErrorCheckingOptions As New ErrorCheckingOptions
        Public ReadOnly Property CommandBars As New Core.CommandBars
        Public Property DisplayAlerts As Boolean = True
        Public Property EnableAutoComplete As Boolean = True
        Public Property ScreenUpdating As Boolean = True
        Public Property Visible As Boolean
        ''' <summary>No window exists here: 0 unless a caller sets one.</summary>
        Public Property Hwnd As Integer

        Public Sub New()
            Workbooks = New Workbooks(Me)
        End Sub

        Public ReadOnly Property Application As Application
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property ActiveWorkbook As Workbook
            Get
                Return Workbooks.Active
            End Get
        End Property

        Public ReadOnly Property ActiveSheet As Object
            Get
                Return ActiveWorkbook?.ActiveSheet
            End Get
        End Property

        Public ReadOnly Property ActiveWindow As Window
            Get
                Return ActiveWorkbook?.Windows(1)
            End Get
        End Property

        ''' <summary>The activated embedded chart, else the active chart sheet, else Nothing.</summary>
        Public ReadOnly Property ActiveChart As Chart
            Get
                Dim wb = ActiveWorkbook
                If wb Is Nothing Then Return Nothing
                Return If(wb.ActiveChart, TryCast(wb.ActiveSheet, Chart))
            End Get
        End Property

        ''' <summary>Closes every workbook without saving.</summary>
        Public Sub Quit()
            Workbooks.Close()
        End Sub
    End Class

    Public Class ErrorCheckingOptions
        Public Property EvaluateToError As Boolean = True
        Public Property NumberAsText As Boolean = True
    End Class

    Public Class Workbooks
        Inherits XlCollection(Of Workbook)
        Private ReadOnly _app As Application
        Friend Active As Workbook

        Friend Sub New(app As Application)
            _app = app
            KeyOf = Function(w) w.Name
        End Sub

        ''' <summary>Adds a workbook named after the file, holding the file's bytes (which Save writes back) and
        ''' no sheets: whoever stages the workbook adds them. The model is not read from the file.</summary>
        Public Function Open(Filename As String) As Workbook
            Dim bytes = IO.File.ReadAllBytes(Filename)
            Dim wb = New Workbook(_app) With {.Bytes = bytes}
            wb.Rename(Filename)
            Items.Add(wb)
            Active = wb
            Return wb
        End Function

        ''' <summary>A new workbook without a file ("Book1"...) with one worksheet, as Excel makes it.</summary>
        Public Function Add() As Workbook
            Dim n = 1
            While Items.Exists(Function(w) w.Name = "Book" & n)
                n += 1
            End While
            Dim wb = New Workbook(_app) With {.Name = "Book" & n, .FullName = "Book" & n, .Path = ""}
            Items.Add(wb)
            Active = wb
            wb.Sheets.Add()
            Return wb
        End Function

        Public Sub Close()
            For Each wb In Items.ToList()
                wb.Close(False)
            Next
        End Sub
    End Class

    Public Class Workbook
        Private ReadOnly _app As Application
        Friend Bytes As Byte()
        Friend ReadOnly SheetList As New List(Of Object)
        Friend ReadOnly Selected As New List(Of Object)
        Friend ReadOnly Views As New Dictionary(Of Object, SheetView)
        Friend Active As Object
        Friend ActiveChart As Chart

        Public Property Name As String
        Public Property FullName As String
        Public Property Path As String
        Public ReadOnly Property Sheets As Sheets
        Public ReadOnly Property Worksheets As Sheets
        Public ReadOnly Property Windows As New Windows
        Public ReadOnly Property Names As New Names
        ''' <summary>Office.Core DocumentProperties; read by reflection (Item(name).Value).</summary>
        Public ReadOnly Property BuiltinDocumentProperties As Object = New Core.DocumentProperties(
            "Title", "Subject", "Author", "Keywords", "Comments", "Last author", "Category", "Manager", "Company")

        Friend Sub New(app As Application)
            _app = app
            Sheets = New Sheets(Me, Nothing)
            Worksheets = New Sheets(Me, Function(s) TypeOf s Is Worksheet)
            Windows.Items.Add(New Window(Me))
        End Sub

        Public ReadOnly Property ActiveSheet As Object
            Get
                Return Active
            End Get
        End Property

        Friend Sub Rename(file As String)
            FullName = IO.Path.GetFullPath(file)
            Name = IO.Path.GetFileName(FullName)
            Path = IO.Path.GetDirectoryName(FullName)
        End Sub

        ''' <summary>Writes back the bytes of the file that was opened (the model is not written).</summary>
        Public Sub Save()
            If Bytes Is Nothing Then Throw New InvalidOperationException("Only a workbook opened from a file can be saved here.")
            IO.File.WriteAllBytes(FullName, Bytes)
        End Sub

        Public Sub SaveAs(Optional Filename As Object = Nothing)
            If Bytes Is Nothing Then Throw New InvalidOperationException("Only a workbook opened from a file can be saved here.")
            Rename(CStr(Filename))
            Save()
        End Sub

        Public Sub Close(Optional SaveChanges As Object = Nothing)
            If SaveChanges IsNot Nothing AndAlso CBool(SaveChanges) Then Save()
            Dim wbs = _app.Workbooks
            wbs.Items.Remove(Me)
            If wbs.Active Is Me Then wbs.Active = wbs.Items.LastOrDefault()
        End Sub

        ''' <summary>Data connections are not modelled, so there is nothing to enable.</summary>
        Public Sub EnableConnections()
        End Sub

        ''' <summary>Makes a sheet active and selected, alone unless keep (the other selected sheets stay selected).</summary>
        Friend Sub Activate(s As Object, keep As Boolean)
            If Not keep Then Selected.Clear()
            If Not Selected.Contains(s) Then Selected.Add(s)
            Active = s
            ActiveChart = Nothing
        End Sub

        ''' <summary>Window settings of a sheet (Excel keeps them per sheet; the window shows the active one's).</summary>
        Friend Function View(s As Object) As SheetView
            Dim key = If(s, Me)
            If Not Views.ContainsKey(key) Then Views(key) = New SheetView(s)
            Return Views(key)
        End Function
    End Class

    ''' <summary>Sheets of a workbook (worksheets and chart sheets, in order), or a filtered view of them.</summary>
    Public Class Sheets
        Inherits XlCollection(Of Object)
        Private ReadOnly _wb As Workbook
        Private ReadOnly _filter As Func(Of Object, Boolean)

        Friend Sub New(wb As Workbook, filter As Func(Of Object, Boolean))
            _wb = wb
            _filter = filter
            View = Function() wb.SheetList.Where(Function(s) filter Is Nothing OrElse filter(s))
            KeyOf = Function(s) CStr(s.Name)
        End Sub

        ''' <summary>Adds worksheets (Type:=XlSheetType.xlChart for chart sheets) before Before, after After,
        ''' or else before the active sheet, as Excel does; the (last) new sheet becomes active.</summary>
        Public Function Add(Optional Before As Object = Nothing, Optional After As Object = Nothing,
                            Optional Count As Object = Nothing, Optional Type As Object = Nothing) As Object
            Dim s As Object = Nothing
            Dim isChart = Type IsNot Nothing AndAlso CInt(Type) = XlSheetType.xlChart
            For k = 1 To If(Count Is Nothing, 1, CInt(Count))
                Dim l = _wb.SheetList
                Dim at = If(Before IsNot Nothing, l.IndexOf(Before), If(After IsNot Nothing, l.IndexOf(After) + 1,
                            If(_wb.Active Is Nothing, l.Count, l.IndexOf(_wb.Active))))
                Dim prefix = If(isChart, "グラフ", "Sheet")
                Dim n = 1
                While l.Exists(Function(x) CStr(x.Name) = prefix & n)
                    n += 1
                End While
                s = If(isChart, CObj(New Chart(_wb, True)), New Worksheet(_wb))
                s.Name = prefix & n
                l.Insert(at, s)
                _wb.Activate(s, False)
            Next
            Return s
        End Function
    End Class

    Public Class Windows
        Inherits XlCollection(Of Window)
    End Class

    Friend Class SheetView
        Friend DisplayFormulas, FreezePanes, Split As Boolean
        Friend SplitColumn, SplitRow As Integer
        Friend View As XlWindowView = XlWindowView.xlNormalView
        Friend ReadOnly Panes As New Panes

        Friend Sub New(s As Object)
            Panes.Items.Add(New Pane(TryCast(s, _Worksheet)))
        End Sub
    End Class

    ''' <summary>The workbook's window; its settings are those of the active sheet, as in Excel.</summary>
    Public Class Window
        Private ReadOnly _wb As Workbook

        Friend Sub New(wb As Workbook)
            _wb = wb
        End Sub

        Private ReadOnly Property V As SheetView
            Get
                Return _wb.View(_wb.Active)
            End Get
        End Property

        Public ReadOnly Property ActiveSheet As Object
            Get
                Return _wb.Active
            End Get
        End Property

        Public ReadOnly Property SelectedSheets As Sheets
            Get
                Return New Sheets(_wb, Function(s) _wb.Selected.Contains(s))
            End Get
        End Property

        Public ReadOnly Property Panes As Panes
            Get
                Return V.Panes
            End Get
        End Property

        Public Property DisplayFormulas As Boolean
            Get
                Return V.DisplayFormulas
            End Get
            Set(value As Boolean)
                V.DisplayFormulas = value
            End Set
        End Property

        Public Property FreezePanes As Boolean
            Get
                Return V.FreezePanes
            End Get
            Set(value As Boolean)
                V.FreezePanes = value
            End Set
        End Property

        Public Property Split As Boolean
            Get
                Return V.Split
            End Get
            Set(value As Boolean)
                V.Split = value
            End Set
        End Property

        Public Property SplitColumn As Integer
            Get
                Return V.SplitColumn
            End Get
            Set(value As Integer)
                V.SplitColumn = value
            End Set
        End Property

        Public Property SplitRow As Integer
            Get
                Return V.SplitRow
            End Get
            Set(value As Integer)
                V.SplitRow = value
            End Set
        End Property

        Public Property View As XlWindowView
            Get
                Return V.View
            End Get
            Set(value As XlWindowView)
                V.View = value
            End Set
        End Property
    End Class

    Public Class Panes
        Inherits XlCollection(Of Pane)
    End Class

    Public Class Pane
        Private ReadOnly _ws As _Worksheet
        Private _visible As Range
        Public Property ScrollColumn As Integer = 1
        Public Property ScrollRow As Integer = 1

        Friend Sub New(ws As _Worksheet)
            _ws = ws
        End Sub

        ''' <summary>As set; else 30 rows by 15 columns from the scroll position (a window size assumed here).</summary>
        Public Property VisibleRange As Range
            Get
                If _visible IsNot Nothing OrElse _ws Is Nothing Then Return _visible
                Return _ws.Rng(ScrollRow, ScrollColumn, Math.Min(ScrollRow + 29, MaxR), Math.Min(ScrollColumn + 14, MaxC))
            End Get
            Set(value As Range)
                _visible = value
            End Set
        End Property
    End Class

    Public Class Names
        Inherits XlCollection(Of Name)

        Friend Sub New()
            KeyOf = Function(n) n.NameLocal
        End Sub

        ''' <summary>RefersTo is kept as given, e.g. "=Sheet1!$A$1:$B$2"; a sheet-level name is "Sheet1!name".</summary>
        Public Function Add(Name As String, RefersTo As Object) As Name
            Dim n As New Name With {.NameLocal = Name, .Value = CStr(RefersTo)}
            Items.Add(n)
            Return n
        End Function
    End Class

    Public Class Name
        Public Property NameLocal As String
        Public Property Value As String
    End Class

End Namespace
