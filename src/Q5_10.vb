' Checks that cell F2 on 売上集計 is blank and unformatted: black 標準 游ゴシック font at size 11, no borders
' of any kind, and a white fill with no pattern. It also checks that the workbook name 作成日 points
' at that cell. Each test is added to a clsResult whose IsRight is returned, and a missing sheet
' or any exception adds False.
Option Compare Text
Imports Microsoft.Office.Interop

Public Class Q5_10 : Inherits Q5Base
    Dim logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>
    ''' チェック実処理
    ''' </summary>
    ''' <returns>True:OK False:NG</returns>
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        Dim idx As Integer
        Dim sheet As Excel._Worksheet
        Dim nam As Excel.Range

        Try

            logger.Info("QE01")

            idx = findSheetNumber("売上集計")

            If idx > 0 Then

                With _Excel.App.ActiveWorkbook

                    sheet = _Excel.App.ActiveWorkbook.Sheets(idx)

                    nam = sheet.Range("F2")
                    result.AddResult(CStr(nam.Formula) = "")

                    Dim fnt As Excel.Font = nam.Font
                    ' CInt rounds the font size, so a size of 11.25 still counts as 11.
                    result.AddResult(CInt(fnt.Size) = 11)
                    ' Under Option Compare Text, the font name and style comparisons ignore case.
                    result.AddResult(fnt.Name.ToString = "游ゴシック")
                    result.AddResult(CInt(fnt.Color) = 0)
                    result.AddResult(fnt.FontStyle.ToString = "標準")

                    Dim bdr As Excel.Borders = nam.Borders
                    Dim bdg As Excel.XlBordersIndex() = {Excel.XlBordersIndex.xlEdgeTop,
                                      Excel.XlBordersIndex.xlEdgeLeft,
                                      Excel.XlBordersIndex.xlEdgeBottom,
                                      Excel.XlBordersIndex.xlEdgeRight}
                    ' Each outer edge must have both colour 0 and line style none, so the loop
                    ' adds two results per edge, eight in all.
                    For i As Integer = 0 To bdg.Length - 1
                        result.AddResult(CInt(bdr.Item(bdg(i)).Color) = 0)
                        result.AddResult(CInt(bdr.Item(bdg(i)).LineStyle) = Excel.XlLineStyle.xlLineStyleNone)
                    Next

                    Dim inr As Excel.Interior = nam.Interior
                    ' The fill must be 16777215, the value the other checks treat as white, and no
                    ' pattern may be applied.
                    result.AddResult(CInt(inr.Color) = 16777215)
                    result.AddResult(CInt(inr.Pattern) = Excel.XlPattern.xlPatternNone)

                    ' The diagonal and inside borders must also have no line, and the four outer
                    ' edges are tested again here.
                    result.AddResult(CInt(nam.Borders.Item(Excel.XlBordersIndex.xlDiagonalDown).LineStyle) = Excel.XlLineStyle.xlLineStyleNone)
                    result.AddResult(CInt(nam.Borders.Item(Excel.XlBordersIndex.xlDiagonalUp).LineStyle) = Excel.XlLineStyle.xlLineStyleNone)
                    result.AddResult(CInt(nam.Borders.Item(Excel.XlBordersIndex.xlEdgeBottom).LineStyle) = Excel.XlLineStyle.xlLineStyleNone)
                    result.AddResult(CInt(nam.Borders.Item(Excel.XlBordersIndex.xlEdgeLeft).LineStyle) = Excel.XlLineStyle.xlLineStyleNone)
                    result.AddResult(CInt(nam.Borders.Item(Excel.XlBordersIndex.xlEdgeRight).LineStyle) = Excel.XlLineStyle.xlLineStyleNone)
                    result.AddResult(CInt(nam.Borders.Item(Excel.XlBordersIndex.xlEdgeTop).LineStyle) = Excel.XlLineStyle.xlLineStyleNone)
                    result.AddResult(CInt(nam.Borders.Item(Excel.XlBordersIndex.xlInsideHorizontal).LineStyle) = Excel.XlLineStyle.xlLineStyleNone)
                    result.AddResult(CInt(nam.Borders.Item(Excel.XlBordersIndex.xlInsideVertical).LineStyle) = Excel.XlLineStyle.xlLineStyleNone)

                    ' idx is reused here as the loop counter. The name 作成日 must refer to
                    ' "=売上集計!$F$2", and only the first match is checked. If no such name exists,
                    ' the loop ends with idx past the last name, and the task fails.
                    For idx = 1 To .Names.Count
                        If .Names.Item(idx).NameLocal = "作成日" Then
                            ' Value holds the name's reference as text. A 作成日 pointing at another
                            ' cell or sheet fails this check, and the loop still exits.
                            result.AddResult(.Names.Item(idx).Value = "=売上集計!$F$2")
                            Exit For
                        End If
                    Next
                    result.AddResult(idx <= .Names.Count)
                End With
            Else
                result.AddResult(False)
            End If

        Catch ex As Exception
            result.AddResult(False)
            logger.Warn("QE03")
        End Try

        logger.Info("QE02")

        Return result.IsRight
    End Function

End Class
