' Marks a filter on the table in the 会場リスト sheet, accepting it in either of two forms. Mark writes
' the workbook package to a temporary folder with WriteExcelXML, loads a table XML part, and
' inspects its autoFilter. When that XML holds exactly one value list, Mark expects three listed
' venues. Otherwise it falls back to interop and checks a two-condition custom filter on the
' table's second column. The temporary folder is removed in Finally on every path.
Option Compare Text
Imports MOS365.clsCommon
Imports MOS365.clsExcelQuest
Public Class Q2_26
    Inherits Q2Base
    Dim logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    Protected Overrides Function Mark() As Boolean
        Dim objResult As New clsResult        '結果用
        Dim xlObjSheet As Microsoft.Office.Interop.Excel.Worksheet    '操作するシートオブジェクト
        Dim xmlTempLocation As String = ""
        Try
            logger.Info("QE01")
            Dim SheetNumber As Integer = findSheetNumber("会場リスト")    '指定するシート名
            If SheetNumber > 0 Then
                xlObjSheet = _Excel.App.ActiveWorkbook.Sheets(SheetNumber)
                'XMLを読み込む
                Dim oXml As New System.Xml.XmlDocument
                Dim nt As System.Xml.XmlNameTable = oXml.NameTable
                Dim nsmgr As New System.Xml.XmlNamespaceManager(nt)
                clsXml.AddNamespace(nsmgr)
                ' Table parts put their elements in the SpreadsheetML main namespace, so the XPath
                ' queries below need the xl prefix to match.
                nsmgr.AddNamespace("xl", "http://schemas.openxmlformats.org/spreadsheetml/2006/main")


                xmlTempLocation = clsExcelQuest.WriteExcelXML(_Excel.App)
                If xmlTempLocation.Length > 0 Then
                    Dim tableXmlPath = GetSheetXmlPath(xmlTempLocation, "会場リスト")
                    ' xl/tables/table2.xml is tried first, and the path that GetSheetXmlPath
                    ' returns under xl is tried second. If neither exists, no XML is loaded and
                    ' the filter query below finds nothing, which leads to the interop branch.
                    If System.IO.File.Exists(System.IO.Path.Combine(xmlTempLocation, "xl", "tables", "table2.xml")) Then
                        oXml.LoadXml(My.Computer.FileSystem.ReadAllText(IO.Path.Combine(xmlTempLocation, "xl", "tables", "table2.xml")))
                    ElseIf System.IO.File.Exists(System.IO.Path.Combine(xmlTempLocation, "xl", tableXmlPath)) Then
                        oXml.LoadXml(My.Computer.FileSystem.ReadAllText(IO.Path.Combine(xmlTempLocation, "xl", tableXmlPath)))
                    End If
                    '「抽出先」「目黒」に「青山」または「表参道」を含まないよう抽出されていること
                    Dim nodes As System.Xml.XmlNodeList = oXml.SelectNodes("//xl:autoFilter/xl:filterColumn/xl:filters", nsmgr)
                    Dim nodes3 As System.Xml.XmlNodeList = oXml.SelectNodes("//xl:autoFilter/xl:filterColumn", nsmgr)
                    ' Reading ListObjects(1) throws when the sheet has no table, and the catch
                    ' turns that into False.
                    Dim oRange As Microsoft.Office.Interop.Excel.Range = xlObjSheet.ListObjects(1).Range
                    If nodes.Count = 1 Then '条件にり目黒を除き、いずれかの場所が選択されている
                        Dim node As System.Xml.XmlNode = nodes(0)
                        Dim node3 As System.Xml.XmlNode = nodes3(0)
                        If node.ChildNodes.Count = 3 Then
                            ' colId is zero-based in the table XML, so 1 names the second column,
                            ' the same column that Filters(2) reads with its one-based index.
                            objResult.AddResult(node3.Attributes("colId").Value = "1")
                            objResult.AddResult(node.ChildNodes(0).Attributes("val").Value = "恵比寿")
                            objResult.AddResult(node.ChildNodes(1).Attributes("val").Value = "広尾")
                            objResult.AddResult(node.ChildNodes(2).Attributes("val").Value = "目黒")
                        Else
                            objResult.AddResult(False)
                        End If
                    Else
                        ' Without a single value list, the second column's filter must be on. Its
                        ' two criteria must exclude 青山 and 表参道 joined by xlAnd, written either
                        ' with wildcards such as <>*青山* or as exact values such as <>青山.
                        If oRange.ListObject.AutoFilter.Filters(2).[On] Then
                            objResult.AddResult(oRange.ListObject.AutoFilter.FilterMode)  '列フィルター
                            objResult.AddResult(((CStr(oRange.ListObject.AutoFilter.Filters(2).Criteria1) = "<>*青山*" AndAlso CStr(oRange.ListObject.AutoFilter.Filters(2).Criteria2) = "<>*表参道*") AndAlso oRange.ListObject.AutoFilter.Filters(2).[Operator] = Microsoft.Office.Interop.Excel.XlAutoFilterOperator.xlAnd) OrElse ((CStr(oRange.ListObject.AutoFilter.Filters(2).Criteria1) = "<>青山" AndAlso CStr(oRange.ListObject.AutoFilter.Filters(2).Criteria2) = "<>表参道") AndAlso oRange.ListObject.AutoFilter.Filters(2).[Operator] = Microsoft.Office.Interop.Excel.XlAutoFilterOperator.xlAnd))
                        Else
                            objResult.AddResult(False)
                        End If
                    End If
                Else
                    ' Returning here skips the closing log line, but Finally still runs
                    ' DeleteExcelXML.
                    Return False
                End If

            Else
                objResult.AddResult(False)
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            objResult.AddResult(False)
        Finally
            clsExcelQuest.DeleteExcelXML(xmlTempLocation)    '一時フォルダーを削除
        End Try
        logger.Info("QE02")
        Return objResult.IsRight
    End Function
End Class
