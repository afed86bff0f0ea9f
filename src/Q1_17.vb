' Marks the AutoFilter on 売上一覧 by reading the workbook's Open XML parts rather than the Excel
' object model. The workbook is written out to a temporary folder. The filter definition is read
' from the first table part when one exists and from the sheet part otherwise. XPath queries over
' the autoFilter element then check which columns are filtered and on what values. The temporary
' folder is removed in Finally on every path, including the early return.
Option Compare Text

Imports MOS365.clsOfficeQuest
Imports Microsoft.Office.Interop
Imports System.IO
Imports System.Xml


Public Class Q1_17
    Inherits MOS365.Q1Base

    Dim logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult()

        Dim writeExcelXMLPath As String = ""
        Try
            logger.Info("QE01")
            Dim sheetnumber As Integer = Me.findSheetNumber("売上一覧")

            Dim xmlDoc As New XmlDocument
            Dim nTable As XmlNameTable = xmlDoc.NameTable
            ' SpreadsheetML elements sit in a default namespace, so XPath needs the xl prefix
            ' bound to it; unprefixed element names would match nothing.
            Dim nsMgr As New XmlNamespaceManager(nTable)
            Call clsXml.AddNamespace(nsMgr)
            nsMgr.AddNamespace("xl", "http://schemas.openxmlformats.org/spreadsheetml/2006/main")

            '一時フォルダにエクセルファイルを書き込む
            writeExcelXMLPath = clsExcelQuest.WriteExcelXML(_Excel.App)
            ' An empty path means nothing was written; the Finally block still runs on this
            ' return.
            If writeExcelXMLPath.Length <= 0 Then
                Return False
            End If
            Dim sheetDirectory As String = GetSheetXmlPath(writeExcelXMLPath, "売上一覧")
            ' A table keeps its own autoFilter in table1.xml, while a plain range keeps it in the
            ' sheet part. If neither file exists, the document stays empty and the queries below
            ' find nothing, so the outer else adds False.
            If System.IO.File.Exists(IO.Path.Combine(writeExcelXMLPath, "xl", "tables", "table1.xml")) Then
                xmlDoc.LoadXml(My.Computer.FileSystem.ReadAllText(IO.Path.Combine(writeExcelXMLPath, "xl", "tables", "table1.xml")))
            Else
                If System.IO.File.Exists(IO.Path.Combine(writeExcelXMLPath, "xl", sheetDirectory)) Then
                    xmlDoc.LoadXml(My.Computer.FileSystem.ReadAllText(IO.Path.Combine(writeExcelXMLPath, "xl", sheetDirectory)))
                End If
            End If

            Dim filtersNodes As XmlNodeList = xmlDoc.SelectNodes("//xl:autoFilter/xl:filterColumn/xl:filters", nsMgr)
            Dim filterColumnNodes As XmlNodeList = xmlDoc.SelectNodes("//xl:autoFilter/xl:filterColumn", nsMgr)
            Dim customFiltersNodes As XmlNodeList = xmlDoc.SelectNodes("//xl:autoFilter/xl:filterColumn/xl:customFilters", nsMgr)

            ' filterColumn nodes are paired with filters nodes by position, so the first filtered
            ' column is expected to be a value-list filter. colId is zero-based within the filter
            ' range, so "1" is its second column, which must hold the single value 秋葉原.
            If filtersNodes.Count > 0 Then
                Dim filtersNode1 As XmlNode = filtersNodes(0)
                Dim filterColumnNode1 As XmlNode = filterColumnNodes(0)
                result.AddResult(filterColumnNode1.Attributes("colId").Value = "1")
                result.AddResult(filtersNode1.ChildNodes.Count = 1)
                result.AddResult(filtersNode1.ChildNodes(0).Attributes("val").Value = "秋葉原")
                ' For the second filtered column (colId 4, the fifth column) two value lists are
                ' accepted: 30,000 and 43,200, or 30,000, 38,000 and 43,200, in that order. The
                ' values are compared as stored, with thousands separators.
                If filtersNodes.Count = 2 Then
                    Dim filtersNode2 As XmlNode = filtersNodes(1)
                    Dim filterColumnNode2 As XmlNode = filterColumnNodes(1)
                    result.AddResult(filterColumnNode2.Attributes("colId").Value = "4")
                    If filtersNode2.ChildNodes.Count = 2 Then
                        result.AddResult(filtersNode2.ChildNodes(0).Attributes("val").Value = "30,000")
                        result.AddResult(filtersNode2.ChildNodes(1).Attributes("val").Value = "43,200")
                    ElseIf filtersNode2.ChildNodes.Count = 3 Then
                        result.AddResult(filtersNode2.ChildNodes(0).Attributes("val").Value = "30,000")
                        result.AddResult(filtersNode2.ChildNodes(1).Attributes("val").Value = "38,000")
                        result.AddResult(filtersNode2.ChildNodes(2).Attributes("val").Value = "43,200")
                    Else
                        result.AddResult(False)
                    End If
                ElseIf customFiltersNodes.Count = 1 Then
                    Dim customFiltersNode1 As XmlNode = customFiltersNodes(0)
                    Dim filterColumnNode2 As XmlNode = filterColumnNodes(1)
                    result.AddResult(filterColumnNode2.Attributes("colId").Value = "4")
                    If customFiltersNode1.ChildNodes(0).Attributes("operator").Value = "greaterThanOrEqual" Then
                        result.AddResult(customFiltersNode1.ChildNodes(0).Attributes("val").Value = "30000")
                    Else
                        result.AddResult(False)
                    End If
                Else
                    result.AddResult(False)
                End If
            Else
                result.AddResult(False)
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        Finally
            ' Runs on success, on failure and on the early return alike.
            DeleteExcelXML(writeExcelXMLPath)
        End Try

        logger.Info("QE02")
        Return result.IsRight

    End Function

End Class
