' Grades whether the 顧客 CSV was imported into a table at B3:G32 of the 顧客 sheet. BeforeProject
' copies the CSV from resource folder 5 into the study folder, and AfterProject deletes it again;
' both act only when isTask is True. Mark requires a table on the sheet. It then checks the
' headings, the customer number in every data row, and the address, style and header row of the
' first table.
Option Compare Text

Imports log4net

''' <summary>
''' 問31
''' 顧客シートのセル範囲B3:G32の表にデータが反映されるように、CSVファイル「顧客」のデータをインポートし、セル範囲B3:G32にテーブルスタイル「テーブルスタイル (中間) 9」を設定してください。
''' 作業条件
''' CSVファイル「顧客」は、「作業条件を再現するためのファイル」フォルダーにあります。
''' </summary>
Public Class Q5_31
    Inherits Q5Base

    Private logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Public Overrides Sub BeforeProject(ByVal isTask As Boolean)

        If isTask = True Then
            Dim studyDocumentPath As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
            Dim resourceFolder As String = clsMosBase.GetResourcesFolderPath(5)

            Dim filePath As String = IO.Path.Combine(studyDocumentPath, "顧客.csv")
            clsCommon.CopyFile(IO.Path.Combine(resourceFolder, "顧客.csv"), filePath)
        End If

    End Sub

    Public Overrides Sub AfterProject(ByVal isTask As Boolean)

        If isTask = True Then
            Dim studyDocumentPath As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
            Dim filePath As String = IO.Path.Combine(studyDocumentPath, "顧客.csv")


            ' Office is closed only when the CSV is present, and before the delete, so that Excel
            ' no longer has the file open when it is removed.
            If IO.File.Exists(filePath) Then
                ' Excel を閉じる
                _App.CloseOffice(False)

                ' 前回のファイルを削除
                clsCommon.DeleteFile(filePath, 0)
            End If
        End If
    End Sub

    '===========================================================================
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult

        Try

            logger.Info("QE01")
            ' (1) 顧客
            Dim sheetNo As Integer = findSheetNumber("顧客")
            If sheetNo > 0 Then
                Dim ws As Microsoft.Office.Interop.Excel._Worksheet = _Excel.App.ActiveWorkbook.Sheets(sheetNo)

                ' With no table on the sheet, nothing further is checked and the answer fails.
                If ws.ListObjects.Count > 0 Then
                    ' (3) セル範囲B3:G32にテーブルを設定
                    result.AddResult(CStr(ws.Range("B2").Value) = "")

                    ' B2 must be blank and B3:G3 must hold the six headings, so an import that
                    ' lands one row off fails.
                    result.AddResult(CStr(ws.Range("B3").Value) = "顧客番号")
                    result.AddResult(CStr(ws.Range("C3").Value) = "顧客名")
                    result.AddResult(CStr(ws.Range("D3").Value) = "郵便番号")
                    result.AddResult(CStr(ws.Range("E3").Value) = "住所")
                    result.AddResult(CStr(ws.Range("F3").Value) = "電話番号")
                    result.AddResult(CStr(ws.Range("G3").Value) = "担当者名")
                    ' (2) データ CSVファイル「顧客」のデータをインポートする
                    For i As Long = 4 To 32
                        ' Text is the displayed value. Row i must show "A" followed by i+997, so
                        ' row 4 expects A1001 and row 32 expects A1029.
                        result.AddResult(CStr(ws.Range("B" & i).Text) = "A" & (i + 997))
                    Next


                    ' Only the first table is graded. Its address must equal B3:G32 exactly, and
                    ' its style is compared by the internal name TableStyleMedium9.
                    Dim targetTable As Microsoft.Office.Interop.Excel.Range = ws.ListObjects(1).Range
                    ' 範囲
                    result.AddResult(targetTable.Address = ws.Range("B3:G32").Address)
                    ' スタイル
                    result.AddResult(CType(targetTable.ListObject.TableStyle, Microsoft.Office.Interop.Excel.TableStyle).Name = "TableStyleMedium9")
                    ' 先頭行を含む
                    result.AddResult(targetTable.ListObject.ShowHeaders)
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
