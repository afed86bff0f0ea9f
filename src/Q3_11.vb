' Grades a line chart by exporting the open workbook as XML through clsExcelQuest.WriteExcelXML,
' reading xl/charts/chart1.xml and checking its series and categories. The four series must be
' named スリム器具, ダイエット食品, フェイスケア and ボディケア in that order. Each series' category cache must report
' six points. The exported folder is removed in Finally whether grading finishes, returns early or
' throws.
Option Compare Text

Imports Microsoft.Office.Interop

''' <summary>
''' カスタムグラフを作成する
''' </summary>
Public Class Q3_11
    Inherits Q3Base

    ''' <summary>クラス名</summary>
    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)


    ''' <summary>採点</summary>
    ''' <returns>正誤</returns>
    Protected Overrides Function Mark() As Boolean

        Dim result As New clsResult
        Dim path As String = ""

        Try
            logger.Info("QE01")


            Dim sheetNumber As Integer = Me.findSheetNumber("集計")

            ' Returning False here, or after an empty export path, skips the QE02 log line, but
            ' the Finally cleanup still runs.
            If sheetNumber <= 0 Then
                Return False
            End If


            With DirectCast(_Excel.App.ActiveWorkbook.Sheets(sheetNumber), Excel._Worksheet)

                Dim xmlDocument As Xml.XmlDocument = New Xml.XmlDocument
                Dim xmlNameTable As Xml.XmlNameTable = xmlDocument.NameTable

                Dim xmlNamespaceManager As Xml.XmlNamespaceManager = New Xml.XmlNamespaceManager(xmlNameTable)
                ' The XPath queries below use the c: prefix, so it has to be registered on this
                ' manager; an unregistered prefix makes SelectNodes throw.
                clsXml.AddNamespace(xmlNamespaceManager)

                path = clsExcelQuest.WriteExcelXML(_Excel.App)
                If path.Length <= 0 Then
                    Return False
                End If

                xmlDocument.LoadXml(My.Computer.FileSystem.ReadAllText(IO.Path.Combine(path, "xl", "charts", "chart1.xml")))
                Dim serList As Xml.XmlNodeList = xmlDocument.SelectNodes("//c:plotArea/c:lineChart/c:ser/c:tx/c:strRef/c:strCache", xmlNamespaceManager)
                Dim catList As Xml.XmlNodeList = xmlDocument.SelectNodes("//c:plotArea/c:lineChart/c:ser/c:cat/c:strRef/c:strCache", xmlNamespaceManager)

                ' Any series count other than four adds one failure, and the names are not
                ' inspected.
                If serList.Count = 4 Then
                    ' In a DrawingML strCache the children are ptCount and then pt.
                    ' ChildNodes(1).ChildNodes(0) is therefore the v element of the first cached
                    ' point, which is the series name.
                    result.AddResult(serList(0).ChildNodes(1).ChildNodes(0).InnerText = "スリム器具")
                    result.AddResult(serList(1).ChildNodes(1).ChildNodes(0).InnerText = "ダイエット食品")
                    result.AddResult(serList(2).ChildNodes(1).ChildNodes(0).InnerText = "フェイスケア")
                    result.AddResult(serList(3).ChildNodes(1).ChildNodes(0).InnerText = "ボディケア")
                Else
                    result.AddResult(False)
                End If

                If catList.Count = 4 Then
                    ' ChildNodes(0) is ptCount, whose first attribute is val, so "6" means six
                    ' cached category labels for that series.
                    result.AddResult(catList(0).ChildNodes(0).Attributes(0).InnerText = "6")
                    result.AddResult(catList(1).ChildNodes(0).Attributes(0).InnerText = "6")
                    result.AddResult(catList(2).ChildNodes(0).Attributes(0).InnerText = "6")
                    result.AddResult(catList(3).ChildNodes(0).Attributes(0).InnerText = "6")
                Else
                    result.AddResult(False)
                End If

            End With

        Catch ex As Exception
            result.AddResult(False)
            logger.Warn("QE03")
        Finally
            ' Runs on every exit path, including the early Return False branches, so the exported
            ' files do not outlive a grading run.
            clsExcelQuest.DeleteExcelXML(path)
        End Try
        logger.Info("QE02")

        Return result.IsRight
    End Function
End Class
