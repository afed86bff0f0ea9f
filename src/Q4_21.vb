' Prepares and grades a task on the 3Q売上 sheet. BeforeProject copies 売上.xml from resources folder
' 4 into the study folder on the desktop, and AfterProject deletes that copy; both return at once
' when isTask is True. Mark requires L5 to L246 to hold one of two accepted products of 価格 and 数量,
' with the spelling chosen by L5.
Imports Microsoft.Office.Interop

Public Class Q4_21
    Inherits Q4Base
    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Sub New()
    End Sub

    Public Overrides Sub BeforeProject(isTask As Boolean)
        ' When isTask is True, both the base BeforeProject and the file copy are skipped.
        If isTask Then
            Return
        End If
        MyBase.BeforeProject(isTask)


        '試験用ファイルの準備
        Dim dst_dir As String = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
        Dim wrk As String = clsMosBase.GetResourcesFolderPath(4)
        Dim dst As String = System.IO.Path.Combine(dst_dir, "売上.xml")
        ' Overwrite is True, so an existing 売上.xml in the study folder is replaced instead of
        ' raising an error.
        System.IO.File.Copy(System.IO.Path.Combine((wrk), "売上.xml"), dst, True)
    End Sub

    Public Overrides Sub AfterProject(isTask As Boolean)
        If isTask Then
            Return
        End If
        ' Runs the base cleanup first, then deletes the file from the same desktop path that
        ' BeforeProject wrote to.
        MyBase.AfterProject(isTask)
        '試験終了処理
        clsCommon.DeleteFile(System.IO.Path.Combine(System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName), "売上.xml"), 0)
    End Sub

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        Try
            logger.Info("QE01")
            Dim sheetNumber As Integer = findSheetNumber("3Q売上")
            If (sheetNumber > 0) Then
                Dim wSheet As Excel.Worksheet
                wSheet = _Excel.App.ActiveWorkbook.Sheets(sheetNumber)

                ' L5 only picks the spelling; the loop then requires all 242 rows, L5 included, to
                ' match it.
                If clsExcelQuest.CompFormula(wSheet.Range("L5").Formula, "＝［＠価格］＊［＠数量］") Then
                    For row As Integer = 5 To 246
                        Dim cell As Excel.Range = wSheet.Range("L" & row)
                        result.AddResult(clsExcelQuest.CompFormula(cell.Formula, "＝［＠価格］＊［＠数量］"))
                        ' Stops at the first row that leaves IsRight False, so the remaining rows
                        ' are not read.
                        If (result.IsRight = False) Then
                            Exit For
                        End If
                    Next
                ElseIf clsExcelQuest.CompFormula(wSheet.Range("L5").Formula, "＝［＠数量］*［＠価格］") Then
                    For row As Integer = 5 To 246
                        Dim cell As Excel.Range = wSheet.Range("L" & row)
                        result.AddResult(clsExcelQuest.CompFormula(cell.Formula, "＝［＠数量］*［＠価格］"))
                        If (result.IsRight = False) Then
                            Exit For
                        End If
                    Next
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
