' Checks that the guide-format sheet is shown in Page Layout view. It exports the workbook to XML
' files and reads that sheet's sheetViews element. Any active chart is deselected first, and the
' exported folder is deleted in Finally whatever the outcome.
Option Compare Text

Imports log4net
Imports System.IO
Imports System.Xml
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel

Public Class Q1_34
    Inherits Q1Base
    Private logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    '宿泊先リスト (R3.3.24)
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        Dim xmlSpace As String = ""
        Try
            logger.Info("QE01")

            Dim intSheetNum1 As Integer = findSheetNumber("案内フォーマット")

            If intSheetNum1 > 0 Then
                Dim wb As Workbook = _Excel.App.ActiveWorkbook

                Dim targetSheet1 As Excel._Worksheet = wb.Sheets(intSheetNum1)
                Dim targetSheet2 As Excel._Worksheet = wb.Sheets(findSheetNumber("支店別売上"))

                Dim objChart As Chart = CType(targetSheet2.Shapes.Item(1).OLEFormat.Object, ChartObject).Chart

                ' The chart is deselected and D1 on the branch sales sheet selected only when some
                ' chart is active.
                If _Excel.App.ActiveChart IsNot Nothing Then
                    objChart.Deselect()
                    targetSheet2.Range("D1").Select()
                End If

                Dim xmlDoc As New XmlDocument
                Dim nsmgr As XmlNamespaceManager = New XmlNamespaceManager(xmlDoc.NameTable)
                clsXml.AddNamespace(nsmgr)
                nsmgr.AddNamespace("xl", "http://schemas.openxmlformats.org/spreadsheetml/2006/main")
                Dim attr As Boolean
                Dim XmlElm As XmlNodeList
                xmlSpace = clsExcelQuest.WriteExcelXML(_Excel.App)
                ' An empty path means nothing was exported, so the method returns False directly.
                ' Finally still runs, with the empty path.
                If xmlSpace.Length > 0 Then
                    ' The sheet file is chosen by the sheet's index, so sheet 3 is read from
                    ' xl\worksheets\sheet3.xml under the exported folder.
                    xmlDoc.LoadXml(My.Computer.FileSystem.ReadAllText(Path.Combine(xmlSpace, "xl", "worksheets", "sheet" & intSheetNum1 & ".xml")))
                    attr = False
                    XmlElm = xmlDoc.DocumentElement.GetElementsByTagName("sheetViews")
                    ' Each child of the first sheetViews element adds one result, True only when
                    ' its view attribute is pageLayout. Option Compare Text makes that test
                    ' case-insensitive.
                    For intLoop As Integer = 0 To XmlElm.Item(0).ChildNodes.Count - 1
                        If XmlElm.Item(0).ChildNodes(intLoop).Attributes("view").Value = "pageLayout" Then
                            attr = True
                        Else
                            attr = False
                        End If
                        result.AddResult(attr)
                    Next
                Else
                    Return False
                End If
            Else
                result.AddResult(False)
            End If

        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        Finally
            DeleteExcelXML(xmlSpace)
        End Try

        logger.Info("QE02")

        Return result.IsRight
    End Function
End Class
