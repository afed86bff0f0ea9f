' Finds the sheet by name and takes the first sparkline group in A1:R28, then checks the header
' months and the group's settings, adding each outcome to result. The placement and data-range
' checks run only when C3 already reads 4月, because a wrong header row has already added False.
' The type and axis checks run whenever a group exists. A missing sheet, a missing group or an
' exception adds False, and result.IsRight is returned.
Option Compare Text
Imports log4net
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' Grades a sparkline task: the month header row, then one column sparkline group whose vertical
''' axis is the same for all sparklines.
''' </summary>
Public Class Q3_02
    Inherits Q3Base

    Private logger As ILog
    Sub New()
        logger = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType)
    End Sub

    Protected Overrides Function Mark() As Boolean
        Dim result As clsResult = New clsResult
        Try
            logger.Info("QE01")
            Dim sheetNumber = findSheetNumber("営業所別売上")
            If (sheetNumber > 0) Then
                Dim workSheet As Excel.Worksheet
                workSheet = _Excel.App.ActiveWorkbook.Sheets(sheetNumber)
                Dim sparkGroup As Excel.SparklineGroup = workSheet.Range("A1:R28").SparklineGroups.Item(1)
                ' Under Option Compare Text this = ignores case and width, but the Equals calls
                ' below are ordinal and need the exact text.
                If workSheet.Range("C3").Text = "4月" Then
                    ' The headers run in fiscal order, from 4月 in C3 to 3月 in N3, across the
                    ' twelve columns C through N.
                    result.AddResult(workSheet.Range("D3").Text.Equals("5月"))
                    result.AddResult(workSheet.Range("E3").Text.Equals("6月"))
                    result.AddResult(workSheet.Range("F3").Text.Equals("7月"))
                    result.AddResult(workSheet.Range("G3").Text.Equals("8月"))
                    result.AddResult(workSheet.Range("H3").Text.Equals("9月"))
                    result.AddResult(workSheet.Range("I3").Text.Equals("10月"))
                    result.AddResult(workSheet.Range("J3").Text.Equals("11月"))
                    result.AddResult(workSheet.Range("K3").Text.Equals("12月"))
                    result.AddResult(workSheet.Range("L3").Text.Equals("1月"))
                    result.AddResult(workSheet.Range("M3").Text.Equals("2月"))
                    result.AddResult(workSheet.Range("N3").Text.Equals("3月"))
                Else
                    result.AddResult(False)
                End If
                If Not IsNothing(sparkGroup) Then
                    ' Expects one sparkline per data row, rows 4 to 9, in column P, each drawn
                    ' from the twelve month columns C:N of its row.
                    If workSheet.Range("C3").Text = "4月" Then result.AddResult(sparkGroup.Location.Address = "$P$4:$P$9")
                    If workSheet.Range("C3").Text = "4月" Then result.AddResult(sparkGroup.SourceData = "C4:N9")
                    result.AddResult(sparkGroup.Type = Excel.XlSparkType.xlSparkColumn)
                    ' With both minimum and maximum set to the group scale type, all sparklines in
                    ' the group share one vertical axis.
                    result.AddResult(sparkGroup.Axes.Vertical.MinScaleType = Excel.XlSparkScale.xlSparkScaleGroup)
                    result.AddResult(sparkGroup.Axes.Vertical.MaxScaleType = Excel.XlSparkScale.xlSparkScaleGroup)
                Else
                    result.AddResult(False)
                End If
            Else
                result.AddResult(False)
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        End Try
        logger.Info("QE02")
        Return result.IsRight
    End Function

End Class
