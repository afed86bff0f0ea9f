' Checks the whole active workbook. It must contain exactly six worksheets, each named from a
' fixed list, with a set number of non-white cells in A1:F10 and set fill and font colours in its
' header rows, and exactly one sheet may be selected in the active window. Every comparison feeds
' a clsResult whose IsRight is returned. An unexpected sheet name stops the per-sheet loop, but
' the selection check still runs.
Option Compare Text
Imports Microsoft.Office.Interop

Public Class Q5_07 : Inherits Q5Base
    Dim logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>
    ''' チェック実処理
    ''' </summary>
    ''' <returns>True:OK False:NG</returns>
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult

        Try

            logger.Info("QE01")

            Dim desiredNames() As String = {"取扱商品", "第4四半期", "種類別", "京都府", "新潟県", "兵庫県"}

            Dim wb As Excel.Workbook = _Excel.App.ActiveWorkbook
            result.AddResult(wb.Worksheets.Count = 6)

            ' Sheets are visited by position 1 to 6, so a name failure on sheet 3 leaves sheets 4
            ' to 6 unchecked.
            For i As Integer = 0 To 5
                Dim sheet As Excel._Worksheet = wb.Sheets(i + 1)
                Dim sheetname As String = sheet.Name
                ' Array.IndexOf uses ordinary string equality, so this name match is
                ' case-sensitive and is not governed by Option Compare Text.
                If Array.IndexOf(desiredNames, sheetname) = -1 Then
                    result.AddResult(False)
                    Exit For
                End If

                ' A1:F10の範囲で背景色が白以外のセルを数える
                Dim nonWhiteCount As Integer = 0

                Dim cols() As String = {"A", "B", "C", "D", "E", "F"}
                For j As Integer = 1 To 10
                    For k As Integer = 0 To 5
                        If CDbl(sheet.Range(cols(k) & CStr(j)).Interior.Color) <> 16777215 Then
                            nonWhiteCount += 1
                        End If
                    Next
                Next
                ' The 60 cells of A1:F10 are tested one by one. 種類別 must have 11 non-white cells
                ' among them, and every other listed sheet must have 6.
                Select Case sheetname
                    Case "取扱商品", "第4四半期", "京都府", "新潟県", "兵庫県"
                        result.AddResult(nonWhiteCount = 6)
                    Case "種類別"
                        result.AddResult(nonWhiteCount = 11)
                End Select
                ' Expected header colours differ by sheet group. 種類別 is also checked on row 3, and
                ' in row 4 only A4 may be filled.
                Select Case sheetname
                    Case "京都府", "新潟県", "兵庫県"
                        result.AddResult(CDbl(sheet.Range("A4:E4").Interior.Color) = 13998939)
                        result.AddResult(CDbl(sheet.Range("A4:E4").Font.Color) = 0)
                    Case "取扱商品"
                        result.AddResult(CDbl(sheet.Range("A4:E4").Interior.Color) = 12874308)
                        result.AddResult(CDbl(sheet.Range("A4:E4").Font.Color) = 16777215)
                    Case "第4四半期"
                        result.AddResult(CDbl(sheet.Range("A4:E4").Interior.Color) = 5855577)
                        result.AddResult(CDbl(sheet.Range("A4:E4").Font.Color) = 0)
                    Case "種類別"
                        result.AddResult(CDbl(sheet.Range("A4").Interior.Color) = 14408667)
                        result.AddResult(CDbl(sheet.Range("B4:E4").Interior.Color) = 16777215)
                        result.AddResult(CDbl(sheet.Range("A4:E4").Font.Color) = 0)
                        result.AddResult(CDbl(sheet.Range("A3:E3").Interior.Color) = 12874308)
                        result.AddResult(CDbl(sheet.Range("A3:E3").Font.Color) = 16777215)
                End Select
            Next

            ' More than one selected sheet means sheets are grouped, which fails this check.
            If _Excel.App.ActiveWindow.SelectedSheets.Count = 1 Then
                result.AddResult(True)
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
