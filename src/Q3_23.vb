' Grades the page setup of the sheet named 申込確認書 in two passes that share one clsResult. The first
' pass exports the open workbook to XML with WriteExcelXML, loads that sheet's part and requires
' the first pageSetup element to carry scale 95. The export folder is removed in the Finally block
' on every exit. The second pass uses the Excel object model: it selects the sheet, switches it to
' page break preview, records orientation, page-break and print-area checks, then restores the
' view and reselects the sheet that was active before. Any exception adds a False result and logs
' QE03 instead of propagating.
Option Compare Text

Imports System.IO
Imports System.Xml
Imports log4net
Imports Microsoft.Office.Interop.Excel

Public Class Q3_23
    Inherits Q3Base
    Private logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim PreView As XlWindowView
        Dim res As New clsResult
        Dim xmlPath As String = ""

        Try
            logger.Info("QE01")
            ' XMLファイルのページ設定を比較
            Dim xmlDoc As XmlDocument = New XmlDocument()
            Dim xmlNt As XmlNameTable = xmlDoc.NameTable
            Dim xmlNm As XmlNamespaceManager = New XmlNamespaceManager(xmlNt)
            clsXml.AddNamespace(xmlNm)

            ' ページ設定は「null」「<pageSetup scale="95" orientation="portrait" horizontalDpi="360" r:id="rId1"/>」のように設定した場合は要素が生成されず存在しないとなる為デフォルト値をFalseに設定
            ' この要素が見つかった場合は期待している値が含まれているかチェックする
            ' 拡大印刷
            ' 印刷向き
            Dim isXmlValid As Boolean = False

            ' pageSetup
            xmlPath = WriteExcelXML(_Excel.App)

            If xmlPath.Length > 0 Then
                ' The sheet part is read from the xl subfolder of the export folder, at the
                ' relative path that GetSheetXmlPath returns for the sheet name.
                xmlDoc.LoadXml(My.Computer.FileSystem.ReadAllText(System.IO.Path.Combine(xmlPath, "xl", GetSheetXmlPath(xmlPath, "申込確認書"))))
                Dim pageSetupNodes = xmlDoc.DocumentElement.GetElementsByTagName("pageSetup")
                ' The first pageSetup element must carry scale="95". If pageSetup or its scale
                ' attribute is absent, the read throws and the Catch adds False.
                If pageSetupNodes.Item(0).Attributes("scale").Value = "95" Then
                    isXmlValid = True
                Else
                    isXmlValid = False
                End If
                res.AddResult(isXmlValid)
            Else
                ' An empty export path ends marking at once with False; the Finally block still
                ' runs, and the object-model checks below are skipped.
                Return False
            End If
        Catch ex As Exception
            res.AddResult(False)
            logger.Warn("QE03")
        Finally
            ' Runs on every exit, including when WriteExcelXML threw and xmlPath is still empty.
            DeleteExcelXML(xmlPath)
        End Try

        ' それ以外はXMLからページ設定情報を取得できない為ExcelオブジェクトモデルからPageSetupオブジェクトを取得し比較

        Dim wb As Workbook = _Excel.App.ActiveWorkbook

        Dim preSheetNumber As Long

        Try
            ' 設定判定
            Dim sheetNumber As Integer = findSheetNumber("申込確認書")
            If sheetNumber > 0 Then
                ' Screen updating is switched off while sheets and views change, and the Finally
                ' block below turns it back on even when a check throws.
                _Excel.App.ScreenUpdating = False

                ' Index of the sheet that was active before marking, reselected once the checks
                ' are done.
                preSheetNumber = wb.ActiveSheet.Index

                For i As Long = 1 To wb.Sheets.Count
                    If wb.Sheets(i).Name = "申込確認書" Then
                        wb.Sheets(i).Select()

                        ' When there is no active window, PreView keeps its default of 0, which
                        ' the test before the restore reads as nothing to restore.
                        If Not IsNothing(_Excel.App.ActiveWindow) Then
                            PreView = _Excel.App.ActiveWindow.View
                        End If

                        ' ページ分割表示モードに変更して印刷範囲を目視で確認（印刷範囲外のセルに値が入っていた場合印刷範囲に改ページが発生する為）
                        _Excel.App.ActiveWindow.View = XlWindowView.xlPageBreakPreview

                        ' 印刷向き・印刷範囲・改ページなしを比較
                        Dim setup As PageSetup = CType(_Excel.App.ActiveWorkbook.Sheets(sheetNumber), _Worksheet).PageSetup
                        Dim vBreaks As VPageBreaks = CType(_Excel.App.ActiveWorkbook.Sheets(sheetNumber), _Worksheet).VPageBreaks
                        Dim hBreaks As HPageBreaks = CType(_Excel.App.ActiveWorkbook.Sheets(sheetNumber), _Worksheet).HPageBreaks

                        res.AddResult(setup.Orientation = XlPageOrientation.xlPortrait)
                        res.AddResult(vBreaks.Count = 0 And hBreaks.Count = 0)
                        ' No print area ("", as Excel reads it when none is set) counts as passing.
                        ' Otherwise the area must start at A1 or B1 and end at F38 or G38, written
                        ' with relative or absolute references.
                        If setup.PrintArea <> "" Then
                            ' Option Compare Text makes these comparisons case-insensitive, so a
                            ' value such as $a$1:$g$38 also passes.
                            res.AddResult(setup.PrintArea = "A1:G38" _
                                                        OrElse setup.PrintArea = "$A$1:$G$38" _
                                                        OrElse setup.PrintArea = "A1:F38" _
                                                        OrElse setup.PrintArea = "$A$1:$F$38" _
                                                        OrElse setup.PrintArea = "B1:G38" _
                                                        OrElse setup.PrintArea = "$B$1:$G$38" _
                                                        OrElse setup.PrintArea = "B1:F38" _
                                                        OrElse setup.PrintArea = "$B$1:$F$38")
                        Else
                            res.AddResult(True)
                        End If

                        If PreView <> 0 Then
                            _Excel.App.ActiveWindow.View = PreView
                        End If

                        wb.Sheets(preSheetNumber).Select()
                    End If
                Next

            Else
                res.AddResult(False)
            End If

        Catch ex As Exception
            logger.Warn("QE03")
            ' Results added before the exception stay in res; this adds one more False.
            res.AddResult(False)
        Finally
            Try
                _Excel.App.ScreenUpdating = True
            Catch ex As Exception
            End Try
        End Try

        logger.Info("QE02")
        Return res.IsRight
    End Function
End Class
