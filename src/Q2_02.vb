' Grades formatting on the 歴代優勝者 sheet. B1 must carry the 見出し 1 style, and column D rows 4 to 39
' must be indented one level and right-aligned. Columns C and E must keep no indent, with general
' and centred alignment, and cells A1 and I1 must have no border on any of their four edges. Each
' check adds one result, and Mark returns result.IsRight after all of them; a missing sheet or an
' exception adds False.
Option Compare Text

Imports log4net
Imports Microsoft.Office.Interop

Public Class Q2_02
    Inherits Q2Base

    Private logger As log4net.ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>
    ''' 採点
    ''' </summary>
    ''' <returns></returns>
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        Try
            logger.Info("QE01")

            Dim mark_sheetNo As Integer = findSheetNumber("歴代優勝者")

            If mark_sheetNo > 0 Then
                ' 対象シートの OEJECT を取得
                Dim oSheet As Excel._Worksheet

                With _Excel.App.ActiveWorkbook
                    oSheet = .Sheets(mark_sheetNo)

                    ' Style comes back as an Object, so it is cast to Excel.Style to read its
                    ' name; Option Compare Text makes the name match case-insensitive.
                    result.AddResult(CType(oSheet.Range("B1").Style, Excel.Style).Name = "見出し 1")

                    For i As Integer = 4 To 39
                        ' Column D is checked cell by cell, so each of the 36 rows adds its own
                        ' indent result and its own alignment result.
                        result.AddResult(CInt(oSheet.Range("D" & i).IndentLevel) = 1)
                        ' Alignment is compared as a raw integer value, so these constants must
                        ' match the values Excel returns.
                        result.AddResult(CInt(oSheet.Range("D" & i).HorizontalAlignment) = Excel.XlHAlign.xlHAlignRight)
                    Next

                    ' These checks read whole-column ranges, so they can pass only when every cell
                    ' in the range shares the same indent or alignment; mixed cells give no single
                    ' value to compare.
                    result.AddResult(CInt(oSheet.Range("C4:C39").IndentLevel) = 0)
                    result.AddResult(CInt(oSheet.Range("E4:E39").IndentLevel) = 0)
                    result.AddResult(CInt(oSheet.Range("C4:C39").HorizontalAlignment) = Excel.XlHAlign.xlHAlignGeneral)
                    result.AddResult(CInt(oSheet.Range("E4:E39").HorizontalAlignment) = Excel.XlHAlign.xlHAlignCenter)

                    Dim oDoubleBorders As Excel.Borders
                    Dim oEdge As Excel.XlBordersIndex()

                    oDoubleBorders = oSheet.Range("A1").Borders
                    ' 枠線を指定 (上、左、下、右）
                    oEdge = New Excel.XlBordersIndex() {Excel.XlBordersIndex.xlEdgeTop, Excel.XlBordersIndex.xlEdgeLeft, Excel.XlBordersIndex.xlEdgeBottom, Excel.XlBordersIndex.xlEdgeRight}

                    For i As Integer = 0 To oEdge.Length() - 1
                        If (i = 0 OrElse i = 1 OrElse i = 2 OrElse i = 3) Then

                            ' A1 passes only if each edge reports xlLineStyleNone, and any drawn
                            ' line on that edge adds False.
                            If CInt(oDoubleBorders.Item(oEdge(i)).LineStyle) = Excel.XlLineStyle.xlLineStyleNone Then
                                result.AddResult(True)
                            Else
                                result.AddResult(False)
                            End If

                        End If
                    Next

                    Dim oSingleBorders As Excel.Borders

                    ' I1 is checked against the same four edges, top, left, bottom and right, with
                    ' the edge array rebuilt before the loop.
                    oSingleBorders = oSheet.Range("I1").Borders
                    ' 枠線を指定 (上、左、下、右）
                    oEdge = New Excel.XlBordersIndex() {Excel.XlBordersIndex.xlEdgeTop, Excel.XlBordersIndex.xlEdgeLeft, Excel.XlBordersIndex.xlEdgeBottom, Excel.XlBordersIndex.xlEdgeRight}

                    For i As Integer = 0 To oEdge.Length() - 1
                        If (i = 0 OrElse i = 1 OrElse i = 2 OrElse i = 3) Then
                            If CInt(oSingleBorders.Item(oEdge(i)).LineStyle) = Excel.XlLineStyle.xlLineStyleNone Then
                                result.AddResult(True)
                            Else
                                result.AddResult(False)
                            End If
                        End If
                    Next

                End With
            Else
                result.AddResult(False)
            End If

        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False) '例外 = 不正解
        End Try

        logger.Info("QE02")

        Return result.IsRight
    End Function

End Class
