' Grades the table-like formatting of B3:H23 on the 団体総合 sheet. The sheet must have no
' ListObjects, and each row range is checked for font, style, borders, fill and alignment. Row 3
' is the header and must be bold, filled with a fixed colour in a solid pattern, and centred. Rows
' 4 to 23 must use the regular style, a fixed interior colour with no pattern and general
' horizontal alignment. All checks go into one clsResult whose IsRight is returned, and exceptions
' are recorded as failures.
Option Compare Text

Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop.Excel
Imports VBIDE = Microsoft.Vbe.Interop

Public Class Q4_07
    Inherits Q4Base
    Private logger As log4net.ILog = log4net.LogManager.GetLogger(
                             System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)


    Protected Overrides Function Mark() As Boolean
        Dim objResult as New clsResult()
        Try
            logger.Info("QE01")

            dim iSheetNum As Integer = findSheetNumber("団体総合")
            ' ----------------------
            ' 正答条件のファイル・シートと異なる場合は終了
            ' ----------------------
            If iSheetNum > 0 Then
                Dim objSheet As _Worksheet = _Excel.App.ActiveWorkbook.Sheets(iSheetNum)

                ' Converting the range to an Excel table adds a ListObject, which fails this
                ' check.
                objResult.AddResult(objSheet.ListObjects.Count = 0)

                For iRow As Integer = 3 To 23
                    ' Each row is read as one B:H range, so a property that varies across the row
                    ' comes back as a null value and the conversions below throw into the Catch.
                    With objSheet.Range("B" & CStr(iRow) & ":" & "H" & CStr(iRow))
                        Dim objFont As Font = .Font
                        objResult.AddResult(CInt(objFont.Size) = 11)
                        objResult.AddResult(objFont.Name.ToString() = "游ゴシック")
                        If iRow = 3 Then
                            objResult.AddResult(CInt(objFont.Color) = 0)
                            ' FontStyle returns the localised style name, so these comparisons
                            ' expect Japanese names: 太字 for bold here and 標準 for regular below.
                            objResult.AddResult(objFont.FontStyle.ToString = "太字")
                        Else
                            ' A row whose B cell holds a hyperlink skips the font colour check.
                            If objSheet.Range("B" & CStr(iRow)).Hyperlinks.Count = 0 Then
                                objResult.AddResult(CInt(objFont.Color) = 0)
                            End If
                            objResult.AddResult(objFont.FontStyle.ToString = "標準")
                        End If

                        Const LINE_COLOR As Integer = 13998939
                        Const LINE_TYPE As Integer = XlLineStyle.xlContinuous

                        ' For a multi-cell range these edges are the outline of the whole row, not
                        ' the divisions between cells; each row adds 8 border results.
                        With .Borders
                            For Each iBorder As XlBordersIndex In {XlBordersIndex.xlEdgeTop,
                                XlBordersIndex.xlEdgeLeft, XlBordersIndex.xlEdgeBottom,
                                XlBordersIndex.xlEdgeRight}
                                objResult.AddResult(CInt(.Item(iBorder).Color) = LINE_COLOR)
                                objResult.AddResult(CInt(.Item(iBorder).LineStyle) = LINE_TYPE)
                            Next
                        End With
                        Dim objInterior As Interior = .Interior
                        If iRow = 3 Then
                            objResult.AddResult(CInt(objInterior.Color) = 15123099)
                            objResult.AddResult(CInt(objInterior.Pattern) = Constants.xlSolid)
                        Else
                            objResult.AddResult(CInt(objInterior.Color) = 16777215)
                            objResult.AddResult(CInt(objInterior.Pattern) = XlPattern.xlPatternNone)
                        End If
                        If iRow = 3 Then
                            objResult.AddResult(CInt(.HorizontalAlignment) = Constants.xlCenter)
                            objResult.AddResult(CInt(.VerticalAlignment) = Constants.xlCenter)
                        Else
                            objResult.AddResult(CInt(.HorizontalAlignment) = XlHAlign.xlHAlignGeneral)
                            ' Body rows differ from the header only in horizontal alignment;
                            ' vertical centring is required on every row.
                            objResult.AddResult(CInt(.VerticalAlignment) = Constants.xlCenter)
                        End If
                    End With
                Next
            Else
                objResult.AddResult(False)
            End If

        Catch ex As Exception
            logger.Warn("QE03")
            objResult.AddResult(False)

        End Try

        logger.Info("QE02")
        Return objResult.IsRight

    End Function

End Class
