' Grades the table on the 優勝回数 sheet. The first table must span B3:D31, use the TableStyleLight20
' style and show its header row, and B3 and B31 must hold the expected values. When the sheet has
' no table, no result is added for it.
Option Compare Text

Imports log4net
Imports Microsoft.Office.Interop

Public Class Q2_05
    Inherits Q2Base

    Private logger As log4net.ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>
    ''' 採点
    ''' </summary>
    ''' <returns></returns>
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        Try
            logger.Info("QE01")

            Dim mark_sheetNo As Integer = findSheetNumber("優勝回数")

            If mark_sheetNo > 0 Then
                ' 対象シートの OEJECT を取得
                Dim oSheet As Excel._Worksheet

                With _Excel.App.ActiveWorkbook
                    oSheet = .Sheets(mark_sheetNo)
                    If oSheet.ListObjects.Count > 0 Then
                        Dim oRange As Excel.Range
                        oRange = oSheet.ListObjects.Item(1).Range

                        ' Both sides come from Address in the same default absolute form, so this
                        ' compares exact position with the header row included.
                        result.AddResult(oRange.Address = oSheet.Range("B3:D31").Address)

                        result.AddResult(CType(oRange.ListObject.TableStyle, Excel.TableStyle).Name = "TableStyleLight20")

                        result.AddResult(oRange.ListObject.ShowHeaders = True)

                        ' CStr turns an empty cell value into an empty string, so a blank B31
                        ' fails the check instead of raising an exception.
                        result.AddResult(CStr(oSheet.Range("B31").Value) = "YSU")

                        result.AddResult(CStr(oSheet.Range("B3").Value) = "所属コード")
                    End If
                End With
            Else
                result.AddResult(False)
            End If

        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False) '例外 = 不正解
        End Try

        logger.Info("QE02")

        Return result.IsRight
    End Function

End Class
