' Marks the AutoFilter on the 商品一覧 list by reading the filter settings from the exported workbook
' XML rather than from the object model. The filter is read from table1.xml when the workbook has
' a table part, and otherwise from the sheet's own XML; the export folder is deleted in Finally.
' The first filter column must be offset 2 with the single value 炊飯器. The second condition is
' accepted either as a greaterThan 95000 custom filter or as a value list on offset 3 holding
' 98,000 and 110,000. Option Compare Text makes the string comparisons case-insensitive.
Option Compare Text
Imports System.Xml
Imports Microsoft.Office.Interop.Excel

Public Class Q4_34
    Inherits Q4Base


    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim res As New clsResult
        Dim tmpPath As String = ""


        Try

            logger.Info("QE01")

            Dim tmpSheetNo As Integer = findSheetNumber("商品一覧")
            Dim xmlDocument As New XmlDocument
            Dim xmlNameTable As XmlNameTable = xmlDocument.NameTable
            'Set up nameSpaceManager
            Dim xmlNameSpaceManager As New XmlNamespaceManager(xmlNameTable)

            AddNamespaceManager(xmlNameSpaceManager)

            Dim tmpSheetXmlPath As String

            Dim xpathFilters As XmlNodeList
            Dim xpathFilterColumn As XmlNodeList
            Dim xpathCustomFilters As XmlNodeList


            tmpPath = WriteExcelXML(_Excel.App)
            If tmpPath.Length <= 0 Then

                Return False
            End If
            ' The returned path is treated as relative to the xl folder, which is why it is
            ' combined with xl below.
            tmpSheetXmlPath = GetSheetXmlPath(tmpPath, "商品一覧")

            ' If neither file exists, the document stays empty, no filter nodes are found and the
            ' check fails.
            If IO.File.Exists(IO.Path.Combine(tmpPath, "xl", "tables", "table1.xml")) Then
                xmlDocument.LoadXml(My.Computer.FileSystem.ReadAllText(IO.Path.Combine(tmpPath, "xl", "tables", "table1.xml")))
            ElseIf IO.File.Exists(IO.Path.Combine(tmpPath, "xl", tmpSheetXmlPath)) Then
                xmlDocument.LoadXml(My.Computer.FileSystem.ReadAllText(IO.Path.Combine(tmpPath, "xl", tmpSheetXmlPath)))

            End If


            xpathFilters = xmlDocument.SelectNodes("//xl:autoFilter/xl:filterColumn/xl:filters", xmlNameSpaceManager)
            xpathFilterColumn = xmlDocument.SelectNodes("//xl:autoFilter/xl:filterColumn", xmlNameSpaceManager)
            xpathCustomFilters = xmlDocument.SelectNodes("//xl:autoFilter/xl:filterColumn/xl:customFilters", xmlNameSpaceManager)

            If xpathFilters.Count > 0 Then
                Dim xnFilters As XmlNode = xpathFilters(0)
                Dim xnFilterColumn As XmlNode = xpathFilterColumn(0)

                ' colId is a zero-based offset within the filter range, so 2 is the third column
                ' of the range.
                res.AddResult(xnFilterColumn.Attributes("colId").Value = "2")
                res.AddResult(xnFilters.ChildNodes(0).Attributes("val").Value = "炊飯器")
                res.AddResult(xnFilters.ChildNodes.Count = 1)

                ' One filters element means the second condition must be a custom filter.
                ' Otherwise, two filters elements and no customFilters are expected.
                If xpathFilters.Count = 1 Then

                    ' A missing customFilters node leaves this Nothing, so the member access
                    ' throws and the Catch records a failure.
                    Dim xnCustomFilters As XmlNode = xpathCustomFilters(0)
                    If xnCustomFilters.ChildNodes(0).Attributes("operator").Value = "greaterThan" Then
                        res.AddResult(xnCustomFilters.ChildNodes(0).Attributes("val").Value = "95000")
                    Else
                        res.AddResult(False)
                    End If


                ElseIf xpathCustomFilters.Count = 0 Then
                    Dim xnFilters2 As XmlNode = xpathFilters(1)
                    Dim xnFilterColumn2 As XmlNode = xpathFilterColumn(1)

                    res.AddResult(xnFilterColumn2.Attributes("colId").Value = "3")

                    If xnFilters2.ChildNodes.Count = 2 Then

                        ' Values are compared as stored text, including the thousands separators.
                        res.AddResult(xnFilters2.ChildNodes(0).Attributes("val").Value = "98,000")
                        res.AddResult(xnFilters2.ChildNodes(1).Attributes("val").Value = "110,000")
                    Else
                        res.AddResult(False)
                    End If

                Else
                    res.AddResult(False)

                End If

            Else
                res.AddResult(False)

            End If

        Catch ex As Exception
            res.AddResult(False)
            logger.Warn("QE03")
        Finally
            DeleteExcelXML(tmpPath)
        End Try

        logger.Info("QE02")

        Return res.IsRight

    End Function

    ''' <summary>
    ''' Registers the namespaces that clsXml adds, plus the prefix xl for the SpreadsheetML main
    ''' namespace used in every XPath above.
    ''' </summary>
    Private Sub AddNamespaceManager(ByRef xmlNameSpaceManager As XmlNamespaceManager)
        clsXml.AddNamespace(xmlNameSpaceManager)
        xmlNameSpaceManager.AddNamespace("xl", "http://schemas.openxmlformats.org/spreadsheetml/2006/main")
    End Sub

End Class
