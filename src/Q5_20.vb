' Marks a task on the 予約状況 sheet by comparing its current layout with column widths captured
' before the task began. BeforeProject must run first: it writes the widths of columns C, B and L,
' in that order, as one comma-separated Shift_JIS line to a text file, and Mark reads that file
' back by position. Both methods pick the same file path from fomExam.ExamEnd: a backup folder
' under the history folder while the exam is running, and the study folder on the desktop once it
' has ended. After the exam ends, AfterProject deletes a file of the same name from the desktop
' Result folder.
Option Compare Text

Imports System.IO

Public Class Q5_20
    Inherits Q5Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Public Overrides Sub BeforeProject(ByVal isTask As Boolean)
        Dim objBook As Microsoft.Office.Interop.Excel.Workbook
        objBook = _Excel.App.ActiveWorkbook
        ' Connections are enabled on every call, whether or not isTask is set.
        objBook.EnableConnections()

        If isTask Then
            Dim ExamFolder As String = System.IO.Path.Combine(Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
            Dim backupFolderPath As String = IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")
            Dim fileName As String = "mogi5-project4.txt"

            Dim examFilePath As String = ""
            ' Only this method creates the backup folder; Mark builds the same path without
            ' creating it and adds no results when the file is absent.
            If fomExam.ExamEnd = False Then
                If Not Directory.Exists(backupFolderPath) Then
                    Directory.CreateDirectory(backupFolderPath)
                End If
                examFilePath = IO.Path.Combine(backupFolderPath, fileName)
            Else
                examFilePath = IO.Path.Combine(ExamFolder, fileName)
            End If

            Dim sheetNo As Integer = findSheetNumber("予約状況")
            If (sheetNo > 0) Then
                Dim sheet1 As Microsoft.Office.Interop.Excel._Worksheet = objBook.Sheets(sheetNo)

                Dim width_c As Double = sheet1.Range("C:C").ColumnWidth
                Dim width_b As Double = sheet1.Range("B:B").ColumnWidth
                Dim width_l As Double = sheet1.Range("L:L").ColumnWidth
                ' The file is written only when it does not exist yet, so repeated calls keep the
                ' first widths captured instead of overwriting them with widths that have since
                ' changed.
                If IO.File.Exists(examFilePath) = False Then
                    ' Format example: widths 8.38, 10 and 12 are written as 8.38,10,12, so after
                    ' Mark splits on commas C is at index 0, B at index 1 and L at index 2.
                    Dim sw1 As New IO.StreamWriter(examFilePath, False, System.Text.Encoding.GetEncoding("shift_jis"))
                    sw1.Write(width_c)
                    sw1.Write("," & width_b)
                    sw1.Write("," & width_l)
                    sw1.Close()
                End If
            End If
        End If
    End Sub

    Public Overrides Sub AfterProject(ByVal isTask As Boolean)

        If isTask Then
            Dim backupFolderPath As String = IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")
            Dim ResultFolderPath As String = Path.Combine(Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, "Result")
            Dim fileName As String = "mogi5-project4.txt"

            Dim examFilePath As String = IO.Path.Combine(ResultFolderPath, fileName)
            ' The files at the paths BeforeProject writes to are not deleted here.
            If fomExam.ExamEnd AndAlso IO.File.Exists(examFilePath) Then
                IO.File.Delete(examFilePath)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each check appends one result to objRes, and the method returns objRes.IsRight; a missing
    ''' sheet or any exception adds False instead.
    ''' </summary>
    Protected Overrides Function Mark() As Boolean
        Dim objRes As New clsResult
        Try
            logger.Info("QE01")

            Dim sheetNo As Integer = findSheetNumber("予約状況")
            If (sheetNo > 0) Then
                Dim sheet1 As Microsoft.Office.Interop.Excel._Worksheet = _Excel.App.ActiveWorkbook.Sheets(sheetNo)

                Dim ExamFolder As String = System.IO.Path.Combine(Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
                Dim backupFolderPath As String = IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")
                Dim fileName As String = "mogi5-project4.txt"

                Dim examFilePath As String = ""
                If fomExam.ExamEnd = False Then
                    examFilePath = IO.Path.Combine(backupFolderPath, fileName)
                Else
                    examFilePath = IO.Path.Combine(ExamFolder, fileName)
                End If

                If System.IO.File.Exists(examFilePath) Then
                    Dim sr As New IO.StreamReader(examFilePath, System.Text.Encoding.GetEncoding("shift_jis"))
                    Dim widthText As String = sr.ReadToEnd()
                    sr.Close()
                    ' arrWidth needs at least three entries; with a shorter file the index access
                    ' below throws, and the Catch turns that into a False result, as it does for a
                    ' width that CDbl cannot parse.
                    Dim arrWidth() As String = Split(widthText, ",")
                    ' Header cells D5 through K5 must hold a repeating three-value cycle that
                    ' starts with 午後; under Option Compare Text these comparisons use text
                    ' ordering, not binary ordering.
                    objRes.AddResult(CStr(sheet1.Range("D5").Formula) = "午後")
                    objRes.AddResult(CStr(sheet1.Range("E5").Formula) = "夜間")
                    objRes.AddResult(CStr(sheet1.Range("F5").Formula) = "午前")
                    objRes.AddResult(CStr(sheet1.Range("G5").Formula) = "午後")
                    objRes.AddResult(CStr(sheet1.Range("H5").Formula) = "夜間")
                    objRes.AddResult(CStr(sheet1.Range("I5").Formula) = "午前")
                    objRes.AddResult(CStr(sheet1.Range("J5").Formula) = "午後")
                    objRes.AddResult(CStr(sheet1.Range("K5").Formula) = "夜間")

                    ' B and L must keep their original widths, while every column from C to K must
                    ' end up equal to the original width of C, arrWidth(0).
                    objRes.AddResult(CDbl(sheet1.Range("B:B").ColumnWidth) = CDbl(arrWidth(1)))
                    objRes.AddResult(CDbl(sheet1.Range("L:L").ColumnWidth) = CDbl(arrWidth(2)))

                    ' In row 5, every column needs black on all four edges and a double bottom
                    ' edge; the style of the other edges depends on the column's position in its
                    ' group of three.
                    Dim arrColumn() As String = {"C", "D", "E", "F", "G", "H", "I", "J", "K"}
                    For Each c In arrColumn
                        objRes.AddResult(CDbl(sheet1.Range(c & ":" & c).ColumnWidth) = CDbl(arrWidth(0)))
                        Dim objBorders As Microsoft.Office.Interop.Excel.Borders = sheet1.Range(c & "5").Borders
                        ' The idx tests below rely on this order: 0 top, 1 left, 2 bottom, 3
                        ' right.
                        Dim arrIndex() As Microsoft.Office.Interop.Excel.XlBordersIndex = {Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeTop, Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeLeft, Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeBottom, Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeRight}
                        For idx As Integer = 0 To arrIndex.Length - 1
                            If c = "C" Or c = "F" Or c = "I" Then
                                ' Color 0 is black; each edge adds a colour check and a style
                                ' check, so with the eight headers and two widths Mark records 91
                                ' results in all.
                                objRes.AddResult(CInt(objBorders(arrIndex(idx)).Color) = 0)
                                If idx = 2 Then
                                    objRes.AddResult(CInt(objBorders(arrIndex(idx)).LineStyle) = Microsoft.Office.Interop.Excel.XlLineStyle.xlDouble)
                                ElseIf idx = 3 Then
                                    objRes.AddResult(CInt(objBorders(arrIndex(idx)).LineStyle) = Microsoft.Office.Interop.Excel.XlLineStyle.xlDot)
                                Else
                                    objRes.AddResult(CInt(objBorders(arrIndex(idx)).LineStyle) = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous)
                                End If
                            ElseIf c = "D" Or c = "G" Or c = "J" Then
                                objRes.AddResult(CInt(objBorders(arrIndex(idx)).Color) = 0)
                                If idx = 0 Then
                                    objRes.AddResult(CInt(objBorders(arrIndex(idx)).LineStyle) = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous)
                                ElseIf idx = 2 Then
                                    objRes.AddResult(CInt(objBorders(arrIndex(idx)).LineStyle) = Microsoft.Office.Interop.Excel.XlLineStyle.xlDouble)
                                Else
                                    objRes.AddResult(CInt(objBorders(arrIndex(idx)).LineStyle) = Microsoft.Office.Interop.Excel.XlLineStyle.xlDot)
                                End If
                            Else
                                objRes.AddResult(CInt(objBorders(arrIndex(idx)).Color) = 0)
                                If idx = 1 Then
                                    objRes.AddResult(CInt(objBorders(arrIndex(idx)).LineStyle) = Microsoft.Office.Interop.Excel.XlLineStyle.xlDot)
                                ElseIf idx = 2 Then
                                    objRes.AddResult(CInt(objBorders(arrIndex(idx)).LineStyle) = Microsoft.Office.Interop.Excel.XlLineStyle.xlDouble)
                                Else
                                    objRes.AddResult(CInt(objBorders(arrIndex(idx)).LineStyle) = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous)
                                End If
                            End If
                        Next
                    Next
                End If
            Else
                objRes.AddResult(False)
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            objRes.AddResult(False)
        End Try
        logger.Info("QE02")
        Return objRes.IsRight
    End Function
End Class
