' Checks that the first table on the 7月 sheet is filtered on its sixth column to the single value
' セレクトギフト. Each test adds to a clsResult whose IsRight is returned. A missing sheet, an inactive
' filter on that column or any exception adds False.
Option Compare Text
Imports Microsoft.Office.Interop

Public Class Q5_09 : Inherits Q5Base
    Dim logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>
    ''' チェック実処理
    ''' </summary>
    ''' <returns>True:OK False:NG</returns>
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        Dim idx As Integer
        Dim sheet As Excel._Worksheet

        Try

            logger.Info("QE01")

            idx = findSheetNumber("7月")
            If idx > 0 Then
                sheet = _Excel.App.ActiveWorkbook.Sheets(idx)
                If sheet.ListObjects.Count > 0 Then

                    Dim targetRng As Excel.Range = sheet.ListObjects(1).Range
                    Dim aFilter As Excel.Filters = targetRng.ListObject.AutoFilter.Filters
                    ' Filters are indexed by column position within the table. Index 6 is the
                    ' table's sixth column, which is sheet column F only when the table starts in
                    ' column A.
                    If aFilter.Item(6).On Then
                        result.AddResult(targetRng.ListObject.AutoFilter.FilterMode)
                        result.AddResult(CStr(targetRng.ListObject.AutoFilter.Filters(6).Criteria1) = "=セレクトギフト" AndAlso targetRng.ListObject.AutoFilter.Filters(6).Operator = 0)
                    Else
                        result.AddResult(False)
                    End If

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
