' Grades the header row of the 商品一覧 sheet in the active workbook. It reads cell properties through
' Excel interop and records one pass/fail entry per check in a clsResult. Mark finds the sheet,
' then checks the B3:E3 text, bold, font, alignment and colours and every edge of each cell, and
' finally returns objResult.IsRight. Option Compare Text makes the = string comparisons here use
' text rather than binary rules. An exception raised during the checks is caught and recorded as a
' failed check.
Option Compare Text

Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop.Excel
Imports VBIDE = Microsoft.Vbe.Interop

Public Class Q4_03
    Inherits Q4Base

    ''' <summary>
    ''' The logger is named after the declaring class, so log lines from each grader can be told
    ''' apart by type.
    ''' </summary>
    Private logger As log4net.ILog = log4net.LogManager.GetLogger(
                             System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)


    Protected Overrides Function Mark() As Boolean
        Dim objResult as New clsResult()
        Try
            logger.Info("QE01")

            ' A value above zero is taken as the sheet being found; otherwise the Else branch
            ' records a single failure.
            dim iSheetNum As Integer = findSheetNumber("商品一覧")
            ' ----------------------
            ' 正答条件のファイル・シートと異なる場合は終了
            ' ----------------------
            If iSheetNum > 0 Then

                Dim objWorksheet As _Worksheet = _Excel.App.ActiveWorkbook.Sheets(iSheetNum)

                ' Formula returns the literal text of a constant cell, so a header produced by a
                ' formula would not match.
                objResult.AddResult(CStr(objWorksheet.Range("B3").Formula) = "型番")
                objResult.AddResult(CStr(objWorksheet.Range("C3").Formula) = "商品名")
                objResult.AddResult(CStr(objWorksheet.Range("D3").Formula) = "分類")
                objResult.AddResult(CStr(objWorksheet.Range("E3").Formula) = "希望小売価格")
                ' On a multi-cell range Excel returns a null value when the cells differ, so mixed
                ' bold fails the CBool conversion and ends in the Catch.
                objResult.AddResult(CBool(objWorksheet.Range("B3:E3").Font.Bold))

                With objWorksheet.Range("B3:E3")
                    ' ----------------------
                    ' フォントのチェック
                    ' ----------------------
                    Dim objFont As Font = .Font
                    ' CInt rounds, so a size of 12.5 becomes 12 and passes, while 11 fails.
                    objResult.AddResult(CInt(objFont.Size) = 12)
                    objResult.AddResult(objFont.Name.ToString() = "游ゴシック")

                    ' ----------------------
                    ' 横位置のチェック
                    ' ----------------------
                    objResult.AddResult(CInt(.HorizontalAlignment) = Constants.xlCenter)

                    ' ----------------------
                    ' 縦位置のチェック
                    ' ----------------------
                    objResult.AddResult(CInt(.VerticalAlignment) = Constants.xlCenter)
                End With
                ' F3 and A3 sit on either side of the header and must stay non-bold, so bold
                ' formatting applied beyond B3:E3 is rejected.
                objResult.AddResult(Not CBool(objWorksheet.Range("F3").Font.Bold))

                objResult.AddResult(Not CBool(objWorksheet.Range("A3").Font.Bold))
                objResult.AddResult(CDbl(objWorksheet.Range("B3:E3").Font.Color) = 5193523)
                objResult.AddResult(CDbl(objWorksheet.Range("B3:E3").Interior.Color) = 15123099)
                ' These constants expect no visible line: every edge below must report colour 0,
                ' thin weight and no line style.
                Const LINE_COLOR As Integer = 0
                Const LINE_WIDTH As Integer = XlBorderWeight.xlThin
                Const LINE_TYPE As Integer = XlLineStyle.xlLineStyleNone

                ' ----------------------
                ' ボーダーのチェック
                ' ----------------------
                For Each strTempColumn As String In {"B3", "C3", "D3", "E3"}
                    With objWorksheet.Range(strTempColumn).Borders
                        For Each iIndex As XlBordersIndex In {XlBordersIndex.xlEdgeTop, _
                            XlBordersIndex.xlEdgeLeft, XlBordersIndex.xlEdgeBottom, _
                            XlBordersIndex.xlEdgeRight}
                            objResult.AddResult(CInt(.Item(iIndex).Color) = LINE_COLOR)
                            objResult.AddResult(CInt(.Item(iIndex).Weight) = LINE_WIDTH)
                            objResult.AddResult(CInt(.Item(iIndex).LineStyle) = LINE_TYPE)
                        Next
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
