' Grades converting B3:F9 of the named sheet into a table. Exactly one table must exist, with its
' header row at B3:F3 and the header text kept in B3, row stripes on and the style
' TableStyleMedium2, and row 10 must stay outside it. BeforeOpen calls CloseOffice before the base
' preparation runs. A missing sheet, a wrong table count or an exception adds False, and
' result.IsRight is returned.
Option Compare Text
Imports log4net
Imports Excel = Microsoft.Office.Interop.Excel

Public Class Q3_06
    Inherits Q3Base
    Private logger As ILog
    Sub New()
        logger = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType)
    End Sub
    Public Overrides Sub BeforeOpen(Optional ByVal isRestore As Boolean = False)
        _Excel.CloseOffice(False)
        MyBase.BeforeOpen(isRestore)
    End Sub

    Protected Overrides Function Mark() As Boolean
        Dim result As clsResult = New clsResult
        Try
            logger.Info("QE01")
            Dim sheetNumber = findSheetNumber("営業所")
            If (sheetNumber > 0) Then
                Dim workSheet As Excel.Worksheet
                workSheet = _Excel.App.ActiveWorkbook.Sheets(sheetNumber)
                If workSheet.ListObjects.Count = 1 Then
                    result.AddResult(Not IsNothing(workSheet.Range("B3:F9").ListObject))
                    result.AddResult(Not CBool(workSheet.Range("B3").Font.Bold))

                    If workSheet.ListObjects.Count = 1 Then
                        Dim table As Excel.ListObject
                        table = workSheet.ListObjects.Item(1)
                        result.AddResult(table.HeaderRowRange.Address = "$B$3:$F$3")
                        result.AddResult(workSheet.Range("B3").Value = "営業所")
                        ' B10:F10 having no ListObject pins the table's last row at 9, so a table
                        ' that took in row 10 fails.
                        result.AddResult(IsNothing(workSheet.Range("B10:F10").ListObject))
                        result.AddResult(table.ShowTableStyleRowStripes)
                        ' The style name is compared with = under Option Compare Text, so
                        ' differences in case are ignored.
                        result.AddResult(table.TableStyle.Name = "TableStyleMedium2")
                        result.AddResult(table.ShowHeaders)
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
        End Try
        logger.Info("QE02")
        Return result.IsRight
    End Function
End Class
