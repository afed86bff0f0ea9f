' Marks the guide-format sheet of the active workbook by reading the displayed text and border
' styles of its cells. Each check adds one entry to a single clsResult, and its IsRight value
' becomes the mark. Rows 24 to 26 must hold the expected codes, prices, region, area and lodging
' names. Rows 27 and 28 of columns B to D must be blank, and their borders must match a fixed
' pattern. A missing sheet or any exception adds a single False, and the log entries bracket the
' run.
Option Compare Text

Imports log4net
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel

Public Class Q1_30
    Inherits Q1Base
    Private logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    '宿泊先リスト (R3.3.24)
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult

        Try
            logger.Info("QE01")

            Dim intSheetNum As Integer = findSheetNumber("案内フォーマット")

            If intSheetNum > 0 Then
                Dim targetSheet As Excel._Worksheet = _Excel.App.ActiveWorkbook.Sheets(intSheetNum)

                ' Option Compare Text makes these equality tests case-insensitive, so a displayed
                ' "n-011" would also pass. Text is the cell's displayed string, so the number
                ' format of a cell changes what is compared.
                result.AddResult(CStr(targetSheet("A24").Text) = "N-011")
                ' The price passes whether or not the displayed text ends in one extra space.
                result.AddResult(CStr(targetSheet("E24").Text) = "¥17,500" OrElse CStr(targetSheet("E24").Text) = "¥17,500 ")
                result.AddResult(CStr(targetSheet("A25").Text) = "N-012")
                result.AddResult(CStr(targetSheet("E25").Text) = "¥17,000" OrElse CStr(targetSheet("E25").Text) = "¥17,000 ")
                result.AddResult(CStr(targetSheet("B24").Text) = "長野")
                result.AddResult(CStr(targetSheet("B25").Text) = "長野")
                result.AddResult(CStr(targetSheet("B26").Text) = "長野")
                result.AddResult(CStr(targetSheet("C24").Text) = "野沢温泉")
                result.AddResult(CStr(targetSheet("C25").Text) = "野沢温泉")
                result.AddResult(CStr(targetSheet("C26").Text) = "野沢温泉")
                result.AddResult(CStr(targetSheet("D24").Text) = "満点星亭")
                result.AddResult(CStr(targetSheet("D25").Text) = "ホテルゆたか")
                result.AddResult(CStr(targetSheet("D26").Text) = "山の湯旅館")

                ' The emptied rows 27 and 28 must show no text in columns B, C or D.
                result.AddResult(CStr(targetSheet("B27").Text) = "")
                result.AddResult(CStr(targetSheet("B28").Text) = "")
                result.AddResult(CStr(targetSheet("C27").Text) = "")
                result.AddResult(CStr(targetSheet("C28").Text) = "")
                result.AddResult(CStr(targetSheet("D27").Text) = "")
                result.AddResult(CStr(targetSheet("D28").Text) = "")

                ' The Borders of a B:D range give its outer edges, checked here in the order top,
                ' left, bottom, right. Row 27 needs a continuous top edge and no line on its other
                ' three edges. Row 28 needs no line on all four, so the two rows add eight
                ' results.
                For row As Integer = 27 To 28
                    Dim bds As Borders = targetSheet("B" & row & ":D" & row).Borders
                    Dim myEdgeItems() As XlBordersIndex =
                        New XlBordersIndex() {XlBordersIndex.xlEdgeTop,
                                              XlBordersIndex.xlEdgeLeft,
                                              XlBordersIndex.xlEdgeBottom,
                                              XlBordersIndex.xlEdgeRight}

                    For j As Integer = 0 To myEdgeItems.Length - 1
                        If row = 27 Then
                            If j = 0 Then
                                result.AddResult(CInt(bds(myEdgeItems(j)).LineStyle) = XlLineStyle.xlContinuous)
                            Else
                                result.AddResult(CInt(bds(myEdgeItems(j)).LineStyle) = XlLineStyle.xlLineStyleNone)
                            End If
                        Else
                            If j = 0 OrElse j = 1 OrElse j = 2 OrElse j = 3 Then
                                result.AddResult(CInt(bds(myEdgeItems(j)).LineStyle) = XlLineStyle.xlLineStyleNone)
                            Else
                                result.AddResult(False)
                            End If
                        End If
                    Next
                Next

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
