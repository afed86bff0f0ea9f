' Grades the print layout of the 利用状況 sheet in two stages. First it uses the Excel object model:
' the sheet must have no manual page breaks, and it must have either no print area or one of four
' accepted spellings of A1:J35 or B1:J35. Then it saves the workbook as XML in a working folder
' with WriteExcelXML. It reads that sheet's part and requires every sheetView to be in page break
' preview. The Finally block removes the folder on every path, including the early return.
Option Compare Text
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports log4net

Public Class Q1_22
    Inherits Q1Base
    Private logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean

        Dim ret As New clsResult
        Dim wkdir As String = ""
        Try
            logger.Info("QE01")

            Dim sheet_no As Integer = findSheetNumber("利用状況")
            If sheet_no > 0 Then
                Dim pageSetup As Excel.PageSetup = CType(_Excel.App.ActiveWorkbook.Sheets(sheet_no), Excel._Worksheet).PageSetup
                Dim pbreak_v As Excel.VPageBreaks = CType(_Excel.App.ActiveWorkbook.Sheets(sheet_no), Excel._Worksheet).VPageBreaks
                Dim pbreak_h As Excel.HPageBreaks = CType(_Excel.App.ActiveWorkbook.Sheets(sheet_no), Excel._Worksheet).HPageBreaks
                Dim xmldoc As New System.Xml.XmlDocument()
                Dim XmlNameTbl As System.Xml.XmlNameTable = xmldoc.NameTable
                Dim XmlNameSpaceMgr As New System.Xml.XmlNamespaceManager(XmlNameTbl)
                clsXml.AddNamespace(XmlNameSpaceMgr)
                XmlNameSpaceMgr.AddNamespace("xl", "http://schemas.openxmlformats.org/spreadsheetml/2006/main")

                ' An empty folder path means the export failed, and the method returns False
                ' before reading any file.
                wkdir = WriteExcelXML(_Excel.App)
                If wkdir.Length <= 0 Then
                    Return False
                End If

                ' Any manual break, horizontal or vertical, fails the check whatever the print
                ' area is.
                If pbreak_v.Count = 0 And pbreak_h.Count = 0 Then
                    ' An empty PrintArea means the whole used range prints, and that is accepted
                    ' as correct.
                    If pageSetup.PrintArea <> "" Then
                        ret.AddResult(pageSetup.PrintArea = "A1:J35" OrElse
                                      pageSetup.PrintArea = "$A$1:$J$35" OrElse
                                      pageSetup.PrintArea = "B1:J35" OrElse
                                      pageSetup.PrintArea = "$B$1:$J$35")
                    Else
                        ret.AddResult(True)
                    End If


                Else
                    ret.AddResult(False)

                End If

                ' The part path is built from the sheet's index, so sheet 3 reads
                ' xl/worksheets/sheet3.xml.
                xmldoc.LoadXml(My.Computer.FileSystem.ReadAllText(IO.Path.Combine(wkdir, "xl", "worksheets", "sheet" & sheet_no & ".xml")))
                Dim pagbreakPreview As Boolean = False
                Dim sheetview_element As Xml.XmlNodeList = xmldoc.DocumentElement.GetElementsByTagName("sheetViews")
                ' Each child of the first sheetViews element adds its own result. A view with no
                ' view attribute raises an error, which the Catch records as False.
                For cnt As Integer = 0 To sheetview_element.Item(0).ChildNodes.Count - 1
                    If sheetview_element.Item(0).ChildNodes(cnt).Attributes("view").Value = "pageBreakPreview" Then
                        pagbreakPreview = True
                    Else
                        pagbreakPreview = False
                    End If
                    ret.AddResult(pagbreakPreview)
                Next

            Else
                ret.AddResult(False)

            End If

        Catch ex As Exception
            ret.AddResult(False)
            logger.Warn("QE03")
        Finally
            ' This runs even when the sheet was missing and wkdir is still empty.
            DeleteExcelXML(wkdir)
        End Try

        logger.Info("QE02")
        Return ret.IsRight

    End Function

End Class
