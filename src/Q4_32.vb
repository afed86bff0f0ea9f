' Marks whether an above-average conditional format was applied to exactly E4:E15 on the 集計 sheet,
' and checks this twice. The first check reads the worksheet XML written by WriteExcelXML, and the
' second goes through the Excel object model. The export folder is removed in Finally whether the
' XML check passes or throws. The second check activates the target sheet for a while and then
' restores the sheet that was active when Mark started. Option Compare Text makes the string =
' comparisons case-insensitive.
Option Compare Text
Imports System.Xml
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Excel
Public Class Q4_32
    Inherits Q4Base


    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim res As New clsResult
        Dim tmpPath As String = ""

        Dim tmpBook As Workbook = _Excel.App.ActiveWorkbook
        ' The sheet number and the active sheet are captured before either Try, so both checks use
        ' them and the original sheet can be reactivated at the end.
        Dim tmpSheetNo As Integer = findSheetNumber("集計")
        Dim tmpActiveSheet As _Worksheet = _Excel.App.ActiveSheet


        Try

            logger.Info("QE01")


            If (tmpSheetNo > 0) Then
                Dim xmlDocument As New XmlDocument
                Dim xmlNameTable As XmlNameTable = xmlDocument.NameTable
                'Set up nameSpaceManager
                Dim xmlNameSpaceManager As New XmlNamespaceManager(xmlNameTable)

                Dim flgConditionalFormat = False


                clsXml.AddNamespace(xmlNameSpaceManager)
                xmlNameSpaceManager.AddNamespace("xl", "http://schemas.openxmlformats.org/spreadsheetml/2006/main")

                Dim xpathConditionalFormattings As XmlNodeList

                tmpPath = WriteExcelXML(_Excel.App)
                If tmpPath.Length <= 0 Then

                    ' Returning here skips the object-model check as well; the Finally below still
                    ' runs, with the empty path.
                    Return False
                End If

                ' The sheet number is used directly as the part name, e.g. sheet 3 reads
                ' xl\worksheets\sheet3.xml.
                xmlDocument.LoadXml(My.Computer.FileSystem.ReadAllText(IO.Path.Combine(tmpPath, "xl", "worksheets", "sheet" & tmpSheetNo & ".xml")))

                xpathConditionalFormattings = xmlDocument.SelectNodes("//xl:conditionalFormatting", xmlNameSpaceManager)

                If xpathConditionalFormattings.Count > 0 Then
                    For cfCount As Integer = 0 To xpathConditionalFormattings.Count - 1

                        ' The sqref must equal E4:E15 exactly, so a rule on E4:E16 or on a split
                        ' range such as E4:E10 E11:E15 does not set the flag.
                        If xpathConditionalFormattings(cfCount).Attributes("sqref").Value = "E4:E15" Then
                            flgConditionalFormat = True
                        End If

                        If xpathConditionalFormattings(cfCount).ChildNodes(0).Attributes("type").Value = "aboveAverage" Then
                        End If
                    Next
                End If

                res.AddResult(flgConditionalFormat)

            Else
                res.AddResult(False)
            End If


        Catch ex As Exception
            res.AddResult(False)
            logger.Warn("QE03")
        Finally
            DeleteExcelXML(tmpPath)
        End Try


        Try
            If (tmpSheetNo > 0) Then
                Dim tmpSheet As _Worksheet = tmpBook.Sheets(tmpSheetNo)
                _Excel.App.ScreenUpdating = False
                tmpSheet.Activate()

                ' The range must have exactly one rule, and the neighbouring cells D4, F4, E3 and
                ' E16 must have none, which rejects a rule applied to a larger area.
                If tmpSheet.Range("E4:E15").FormatConditions.Count = 1 AndAlso
                    tmpSheet.Range("F4").FormatConditions.Count = 0 AndAlso
                    tmpSheet.Range("D4").FormatConditions.Count = 0 AndAlso
                    tmpSheet.Range("E3").FormatConditions.Count = 0 AndAlso
                    tmpSheet.Range("E16").FormatConditions.Count = 0 Then

                    ' If the first rule is not an above-average rule, this assignment throws and
                    ' the Catch records a failure.
                    Dim tmpAboveAverage As AboveAverage = tmpSheet.Range("E4:E15").FormatConditions(1)
                    res.AddResult(tmpAboveAverage.AboveBelow = XlAboveBelow.xlAboveAverage)
                    ' The font and fill colours are compared as whole numbers against fixed
                    ' values.
                    res.AddResult(CDbl(tmpAboveAverage.Font.Color) = 22428)
                    res.AddResult(CDbl(tmpAboveAverage.Interior.Color) = 10284031)
                Else
                    res.AddResult(False)
                End If

                tmpActiveSheet.Activate()
            Else
                res.AddResult(False)
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            res.AddResult(False)
        Finally
            ' Screen updating is switched back on even after an error, and a failure here is
            ' ignored so it cannot change the result.
            Try
                _Excel.App.ScreenUpdating = True
            Catch ex As Exception

            End Try
        End Try

        logger.Info("QE02")

        Return res.IsRight

    End Function
End Class
