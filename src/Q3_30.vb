' Prepares, cleans up and grades a task built around the text file uriage.txt. Outside task mode,
' BeforeProject runs the base setup and copies the file from resource folder 3 into the study
' folder on the desktop. AfterProject runs the base teardown, then closes Office and deletes that
' copy when it exists. Mark grades sheets 0701 and 0702: the title text in B1 of 0702, and the
' font name, bold style, size and colour of B1 on both sheets.
Option Compare Text

Imports System.IO
Imports log4net
Imports Microsoft.Office.Interop.Excel

Public Class Q3_30
    Inherits Q3Base
    Private logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Public Overrides Sub BeforeProject(isTask As Boolean)
        If Not isTask Then

            MyBase.BeforeProject(isTask)

            ' The path is the desktop folder, then the study documents folder, then the study
            ' folder; AfterProject builds the same path to find the copy.
            Dim txtFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
            Dim sourcePath As String = clsMosBase.GetResourcesFolderPath(3)

            Dim txtFile As String = Path.Combine(txtFolder, "uriage.txt")
            Dim sourceFile As String = Path.Combine(sourcePath, "uriage.txt")
            clsCommon.CopyFile(sourceFile, txtFile)

        End If
    End Sub

    Public Overrides Sub AfterProject(isTask As Boolean)
        If Not isTask Then
            MyBase.AfterProject(isTask)
            Dim fullPath As String = Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName), "uriage.txt")
            If File.Exists(fullPath) Then
                _App.CloseOffice(False)
                clsCommon.DeleteFile(fullPath, 0)
            End If
        End If
    End Sub
    Protected Overrides Function Mark() As Boolean
        Dim res As New clsResult
        logger.Info("QE01")

        Try
            Dim sheetNumber1 As Integer = findSheetNumber("0701")
            Dim sheetNumber2 As Integer = findSheetNumber("0702")
            ' Both sheets must exist; otherwise a single False is recorded.
            If sheetNumber1 > 0 And sheetNumber2 > 0 Then

                Dim ws1 As _Worksheet = _Excel.App.ActiveWorkbook.Sheets(sheetNumber1)
                Dim ws2 As _Worksheet = _Excel.App.ActiveWorkbook.Sheets(sheetNumber2)

                Dim cl As Range = ws2.Range("B1")

                res.AddResult(cl.Text = "売上日報（7/2）")
                res.AddResult(ws1.Range("B1").Font.Name = "游ゴシック")
                ' FontStyle holds the localized style name, so bold reads as 太字 here.
                res.AddResult(ws1.Range("B1").Font.FontStyle = "太字")
                res.AddResult(ws1.Range("B1").Font.Size = 14)
                ' RGB packs red + green × 256 + blue × 65536, the encoding Font.Color uses: 55 +
                ' 22016 + 2293760 = 2315831.
                res.AddResult(ws1.Range("B1").Font.Color = RGB(55, 86, 35))
                res.AddResult(ws2.Range("B1").Font.Name = "游ゴシック")
                res.AddResult(ws2.Range("B1").Font.FontStyle = "太字")
                res.AddResult(ws2.Range("B1").Font.Size = 14)
                res.AddResult(ws2.Range("B1").Font.Color = RGB(55, 86, 35))
            Else
                res.AddResult(False)
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            res.AddResult(False)
        End Try
        logger.Info("QE02")
        Return res.IsRight
    End Function
End Class
