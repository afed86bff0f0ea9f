' Grades a worksheet task on a sheet named 4Q売上 and prepares the data file it needs. BeforeProject
' copies the sales XML from the resources folder into the study folder on the desktop,
' AfterProject deletes that copy, and Mark reads the finished sheet. Mark requires a table on the
' sheet, an empty B2, the expected header texts in B3:K3 and a running number in column B. Each
' check is added to one clsResult whose IsRight is returned.
Option Compare Text

Imports log4net

Public Class Q4_25
    Inherits Q4Base

    Private logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Public Overrides Sub BeforeProject(isTask As Boolean)
        If (isTask) Then
            MyBase.BeforeProject(isTask)
            Dim DocumentsPath = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
            Dim Q25Path = clsMosBase.GetResourcesFolderPath(4)
            ' The copy overwrites any existing file of that name, so each task run starts from the
            ' resource version.
            Dim Q25Xml = System.IO.Path.Combine(DocumentsPath, "売上.xml")
            System.IO.File.Copy(System.IO.Path.Combine(Q25Path, "売上.xml"), Q25Xml, True)
        End If
    End Sub
    Public Overrides Sub AfterProject(isTask As Boolean)
        If (isTask) Then
            MyBase.AfterProject(isTask)
            Dim DocumentsPath = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
            clsCommon.DeleteFile(System.IO.Path.Combine(DocumentsPath, "売上.xml"), 0)
        End If
    End Sub
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult

        Try
            logger.Info("QE01")
            Dim sheetIndex = findSheetNumber("4Q売上")
            If sheetIndex > 0 Then
                Dim ws = CType(_Excel.App.ActiveWorkbook.Sheets(sheetIndex), Microsoft.Office.Interop.Excel._Worksheet)
                With ws

                    ' Without any table, the header and numbering checks are skipped and one False
                    ' is recorded instead.
                    If ws.ListObjects.Count > 0 Then
                        result.AddResult(CStr(.Range("B2").Value) = "")
                        result.AddResult(CStr(.Range("B3").Value) = "No.")
                        result.AddResult(CStr(.Range("C3").Value) = "注文日")
                        result.AddResult(CStr(.Range("D3").Value) = "店舗番号")
                        result.AddResult(CStr(.Range("E3").Value) = "店舗名")
                        result.AddResult(CStr(.Range("F3").Value) = "地区")
                        result.AddResult(CStr(.Range("G3").Value) = "商品番号")
                        result.AddResult(CStr(.Range("H3").Value) = "商品名")
                        result.AddResult(CStr(.Range("I3").Value) = "分類名")
                        result.AddResult(CStr(.Range("J3").Value) = "価格")
                        result.AddResult(CStr(.Range("K3").Value) = "数量")
                        ' Column B must show 1 through 255: row 4 expects "1" and row 258 expects
                        ' "255". Text is the displayed value, so a cell formatted to show 1.0
                        ' fails.
                        For row As Long = 4 To 258
                            result.AddResult(CStr(.Range("B" & row).Text) = CStr(row - 3))
                        Next
                    Else
                        result.AddResult(False)
                    End If

                End With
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
