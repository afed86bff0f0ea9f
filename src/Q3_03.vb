' Grades data labels on the sales chart and accepts the chart either embedded on the named
' worksheet or on a separate chart sheet. When the worksheet has shapes, exactly one must be a
' chart, and that chart's first series is used. When it has none, the first sheet whose type name
' is Chart is used instead. Either way the series must have six data labels, each showing its
' value at the inside end. A label count other than six or a chart count other than one returns
' False at once, and an exception adds False before the Finally cleanup.
Option Compare Text
Imports log4net
Imports Excel = Microsoft.Office.Interop.Excel

Public Class Q3_03
    Inherits Q3Base

    Private logger As ILog
    Sub New()
        logger = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType)
    End Sub

    Protected Overrides Function Mark() As Boolean
        Dim result As clsResult = New clsResult
        Dim newFolder As String = ""
        Try
            logger.Info("QE01")
            Dim sheetNumber = findSheetNumber("営業所別売上")
            Dim curBook As Excel.Workbook = _Excel.App.ActiveWorkbook
            Dim sheetCount As Integer = _Excel.App.ActiveWorkbook.Sheets.Count
            Dim workSheet As Excel.Worksheet
            workSheet = _Excel.App.ActiveWorkbook.Sheets(sheetNumber)
            If workSheet.Shapes.Count > 0 Then
                If sheetNumber <= 0 Then
                    Return False
                End If
                If workSheet.Shapes.Count <= 0 Then
                    Return False
                End If

                Dim numChartOnSheet As Integer = 0
                Dim lastChartNumber As Integer = 0

                ' Counting the charts and keeping the index of the last one lets a sheet with
                ' other shapes, such as pictures, still pass as long as it holds exactly one
                ' chart.
                For index As Integer = 1 To workSheet.Shapes.Count
                    If workSheet.Shapes.Item(index).Type = Microsoft.Office.Core.MsoShapeType.msoChart Then
                        lastChartNumber = index
                        numChartOnSheet += 1
                    End If
                Next
                If Not numChartOnSheet = 1 Then
                    Return False
                End If
                Dim chartOnSheet As Excel.Chart
                ' The shape's OLEFormat.Object is the ChartObject wrapper, and its Chart property
                ' gives the chart whose series are read.
                Dim xlsChartObj As Excel.ChartObject = workSheet.Shapes.Item(lastChartNumber).OLEFormat.Object
                chartOnSheet = xlsChartObj.Chart
                Dim valueAxis As Excel.Axes
                valueAxis = chartOnSheet.Axes()
                Dim series As Excel.Series
                series = chartOnSheet.SeriesCollection(1)
                ' Six labels with two checks each add twelve results; any other label count fails
                ' without checking positions.
                If CType(series.DataLabels(), Excel.DataLabels).Count = 6 Then
                    For i As Integer = 1 To 6
                        Dim dataLabel As Excel.DataLabel
                        dataLabel = CType(series.DataLabels(i), Excel.DataLabel)
                        result.AddResult(CInt(dataLabel.Type) = Excel.XlDataLabelsType.xlDataLabelsShowValue)
                        result.AddResult(dataLabel.Position = Excel.XlDataLabelPosition.xlLabelPositionInsideEnd)
                    Next
                Else
                    Return False
                End If
            ElseIf workSheet.Shapes.Count = 0 Then
                Dim curChartSheet As Integer
                For k As Integer = 1 To sheetCount Step 1
                    ' TypeName on a chart sheet's COM object returns "Chart", which tells it apart
                    ' from the worksheets in the Sheets collection.
                    If TypeName(_Excel.App.ActiveWorkbook.Sheets(k)) = "Chart" Then
                        curChartSheet = k
                        Exit For
                    End If
                Next
                Dim series As Excel.Series
                series = CType(curBook.Sheets(curChartSheet), Excel.Chart).SeriesCollection(1)
                If CType(series.DataLabels(), Excel.DataLabels).Count = 6 Then

                    For i As Integer = 1 To 6
                        Dim dataLabel As Excel.DataLabel
                        dataLabel = CType(series.DataLabels(i), Excel.DataLabel)
                        result.AddResult(CInt(dataLabel.Type) = Excel.XlDataLabelsType.xlDataLabelsShowValue)
                        result.AddResult(dataLabel.Position = Excel.XlDataLabelPosition.xlLabelPositionInsideEnd)
                    Next
                Else
                    Return False
                End If
            End If
        Catch ex As Exception
            result.AddResult(False)
            logger.Warn("QE03")
        Finally
            DeleteExcelXML(newFolder)
        End Try
        logger.Info("QE02")
        Return result.IsRight
    End Function

End Class
