' Prepares, marks and cleans up a question whose workbook works with a 会員名簿.txt file in the
' desktop study folder. BeforeProject copies that file from the resources folder, and AfterProject
' closes Office and deletes it; both act only when isTask is False. Mark then checks on the 講座マスター
' sheet that the discount formula sits in G4 and not in F4.
Imports MOS365.clsExcelQuest
Imports MOS365.clsCommon
Public Class Q2_20
    Inherits Q2Base
    Dim logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    ''' <summary>
    ''' AfterProject builds the destination path the same way, so the two paths must stay in step
    ''' for the delete to find the copied file.
    ''' </summary>
    Public Overrides Sub BeforeProject(ByVal isTask As Boolean)
        If isTask = False Then  '試験のとき
            '学習ファイルがデスクトップ\MOS問題集\Excell365学習ファイルに存在しなければコピー
            '学習ファイルのフルパスを編集
            Dim StudyDistPath As String = System.IO.Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
            Dim ResourcesPath As String = clsMosBase.GetResourcesFolderPath(2) 'Excel2016リソース格納フォルダパス
            Dim FPath As String = System.IO.Path.Combine(StudyDistPath, "会員名簿.txt")
            CopyFile(System.IO.Path.Combine(ResourcesPath, "会員名簿.txt"), FPath)
        End If
    End Sub
    Public Overrides Sub AfterProject(ByVal isTask As Boolean)
        If isTask = False Then  '試験のとき
            Dim StudyDistPath As String = System.IO.Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
            Dim TargetCsv As String = System.IO.Path.Combine(StudyDistPath, "会員名簿.txt")
            ' Office is closed before the delete, and only when the file is present; a missing
            ' file skips both steps.
            If System.IO.File.Exists(TargetCsv) Then _App.CloseOffice(False) : DeleteFile(TargetCsv, 0)
        End If
    End Sub
    Protected Overrides Function Mark() As Boolean
        Dim objResult As New clsResult        '結果用
        Dim xlObjSheet As Microsoft.Office.Interop.Excel.Worksheet    '操作するシートオブジェクト
        Dim xlObjRange As Microsoft.Office.Interop.Excel.Range    '操作するレンジオブジェクト
        Try
            logger.Info("QE01")
            Dim SheetNumber As Integer = findSheetNumber("講座マスター")    '指定するシート名
            If SheetNumber > 0 Then
                xlObjSheet = _Excel.App.ActiveWorkbook.Sheets(SheetNumber)
                xlObjRange = xlObjSheet.Cells("G4")    '操作するセル
                ' G4 may use either the structured reference [@価格] or the plain address F4; both
                ' forms subtract 割引額.
                objResult.AddResult(clsExcelQuest.CompFormula(xlObjRange.Formula, "=[@価格]-割引額") Or clsExcelQuest.CompFormula(xlObjRange.Formula, "=F4-割引額"))
                xlObjRange = xlObjSheet.Cells("F4")    '操作するセル
                ' F4 must not start with either form of the formula, so typing it into the price
                ' column instead of G4 fails these two checks.
                objResult.AddResult(clsOfficeQuest.BeginWith(xlObjRange.Formula, "=[@価格]-割引額") = False)
                objResult.AddResult(clsOfficeQuest.BeginWith(xlObjRange.Formula, "=F4-割引額") = False)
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
