' Checks that column E of the 7月 sheet extracts the third character of the product code. Either a
' table structured reference or a plain D-column reference is accepted, as long as E4 and rows 5
' to 107 all use the same form. Before any cell is read, an active chart is released and a cell on
' 売上集計 is selected. Comparisons go through clsExcelQuest.CompFormula, and the clsResult's IsRight
' is returned.
Option Compare Text
Imports Microsoft.Office.Interop

Public Class Q5_08 : Inherits Q5Base
    Dim logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>
    ''' チェック実処理
    ''' </summary>
    ''' <returns>True:OK False:NG</returns>
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        Dim idx As Integer
        Dim sheet As Excel._Worksheet

        Try

            logger.Info("QE01")

            idx = findSheetNumber("7月")
            If idx > 0 Then
                Dim wb As Excel.Workbook = _Excel.App.ActiveWorkbook
                sheet = wb.Sheets(idx)
                Dim sheet_ss As Excel._Worksheet = wb.Sheets(findSheetNumber("売上集計"))
                ' The first shape on 売上集計 must be a chart object; otherwise the cast throws and
                ' the catch adds False.
                Dim myChart As Excel.Chart = CType(sheet_ss.Shapes.Item(1).OLEFormat.Object, Excel.ChartObject).Chart
                If _Excel.App.ActiveChart IsNot Nothing Then
                    myChart.Deselect()
                    sheet_ss.Range("A14").Select()
                End If
                If CStr(sheet.Range("E4").Formula) = "=MID([@商品コード],3,1)" Then
                    For i As Integer = 5 To 107
                        result.AddResult(clsExcelQuest.CompFormula(sheet.Range("E" & CStr(i)).Formula, "=MID([@商品コード],3,1)"))
                        ' Checking stops at the first row after which IsRight is no longer true.
                        If Not result.IsRight Then
                            Exit For
                        End If
                    Next
                ElseIf CStr(sheet.Range("E4").Formula) = "=MID(D4,3,1)" Then
                    For i As Integer = 5 To 107
                        ' In the plain-reference form each row points at its own D cell, so row 12
                        ' must hold =MID(D12,3,1).
                        result.AddResult(clsExcelQuest.CompFormula(sheet.Range("E" & CStr(i)).Formula, "=MID(D" & CStr(i) & ",3,1)"))
                        If Not result.IsRight Then
                            Exit For
                        End If
                    Next
                Else
                    result.AddResult(False)
                End If
            End If

        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        End Try

        logger.Info("QE02")

        Return result.IsRight
    End Function

End Class
