' Marks the chart on the 実務系 sheet by combining interop checks with a read of the saved chart XML.
' Mark treats the first shape as a chart and checks that its legend is hidden. It then has
' clsExcelQuest.WriteExcelXML write the workbook package to a temporary folder and reads
' xl/charts/chart2.xml from it to inspect the category labels. The Finally block passes that
' folder to DeleteExcelXML on every exit, including the early Return False.
Option Compare Text
Imports MOS365.clsCommon
Imports MOS365.clsExcelQuest
Public Class Q2_22
    Inherits Q2Base
    Dim logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    Protected Overrides Function Mark() As Boolean
        Dim objResult As New clsResult        '結果用
        Dim xlObjSheet As Microsoft.Office.Interop.Excel.Worksheet    '操作するシートオブジェクト
        Dim xlObjChart As Microsoft.Office.Interop.Excel.Chart    '操作するチャートオブジェクト
        Dim xlObjShape As Microsoft.Office.Interop.Excel.Shape    '操作するシェイプオブジェクト
        Dim xmlTempLocation As String = ""
        Try
            logger.Info("QE01")
            Dim SheetNumber As Integer = findSheetNumber("実務系")    '指定するシート名
            If SheetNumber > 0 Then
                xlObjSheet = _Excel.App.ActiveWorkbook.Sheets(SheetNumber)
                ' Shape 1 is assumed to be a chart; if it is not, the cast below throws and the
                ' catch records False.
                xlObjShape = xlObjSheet.Shapes.Item(1)

                xlObjChart = CType(xlObjShape.OLEFormat.Object, Microsoft.Office.Interop.Excel.ChartObject).Chart

                '「凡例を表示しない」こと
                objResult.AddResult(xlObjChart.HasLegend = False)
                'XMLを読み込む
                Dim oXml As New System.Xml.XmlDocument

                Dim nt As System.Xml.XmlNameTable = oXml.NameTable
                Dim nsmgr As New System.Xml.XmlNamespaceManager(nt)
                clsXml.AddNamespace(nsmgr)

                xmlTempLocation = clsExcelQuest.WriteExcelXML(_Excel.App)
                If xmlTempLocation.Length > 0 Then
                    oXml.LoadXml(My.Computer.FileSystem.ReadAllText(IO.Path.Combine(xmlTempLocation, "xl", "charts", "chart2.xml")))
                    '項目
                    Dim nodes1 As System.Xml.XmlNodeList = oXml.SelectNodes("//c:plotArea/c:barChart/c:ser/c:cat/c:strRef/c:strCache", nsmgr)
                    If nodes1.Count > 0 Then
                        Dim node1 As System.Xml.XmlNode = nodes1(0)
                        ' In a strCache the first child is ptCount, followed by one pt element per
                        ' category. A count of 3 therefore means exactly two categories, and
                        ' ChildNodes(1) and ChildNodes(2) are those pt elements, whose first child
                        ' holds the text.
                        objResult.AddResult(node1.ChildNodes.Count = 3)
                        objResult.AddResult(node1.ChildNodes(1).ChildNodes(0).InnerText = "習字")
                        objResult.AddResult(node1.ChildNodes(2).ChildNodes(0).InnerText = "賞状毛筆")
                        '代替え尺
                        objResult.AddResult(xlObjSheet.Shapes.Item(1).AlternativeText = "実務系受講者数")
                    Else
                        objResult.AddResult(False)
                    End If
                Else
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
