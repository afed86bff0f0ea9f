' Grades the 売上一覧 sheet. Its first table must span B3:H256, and row 12 must hold the expected
' entry, including a structured-reference total in H12 and matching values in J12 and K12 outside
' the table. When the sheet or table is missing, no result is added before IsRight is returned.
Option Compare Text

Imports log4net
Imports Microsoft.Office.Interop

Public Class Q2_07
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

            Dim mark_sheetNo As Integer = findSheetNumber("売上一覧")

            If mark_sheetNo > 0 Then
                Dim oSheet As Excel._Worksheet

                With _Excel.App.ActiveWorkbook
                    oSheet = .Sheets(mark_sheetNo)

                    If oSheet.ListObjects.Count > 0 Then
                        Dim oRange As Excel.Range

                        oRange = oSheet.ListObjects.Item(1).Range

                        result.AddResult(oRange.Address = oSheet.Range("B3:H256").Address)

                        ' Formula on a constant cell returns the constant as text, so this
                        ' compares the value as typed rather than as formatted.
                        result.AddResult(CStr(oSheet.Range("B12").Formula) = "9")

                        ' Value2 gives a date as its serial number without date formatting, so it
                        ' is compared with a number string.
                        result.AddResult(CStr(oSheet.Range("C12").Value2) = "44958")

                        result.AddResult(CStr(oSheet.Range("D12").Formula) = "J0030")

                        result.AddResult(CStr(oSheet.Range("E12").Text) = "ミックスジュース")

                        result.AddResult(CStr(oSheet.Range("F12").Formula) = "700")

                        result.AddResult(CStr(oSheet.Range("G12").Formula) = "22")

                        ' H12 must use the table's structured references, so a plain cell formula
                        ' such as =F12*G12 does not match.
                        result.AddResult(CStr(oSheet.Range("H12").Formula) = "=[@価格]*[@数量]")

                        result.AddResult(CStr(oSheet.Range("J12").Formula) = "J0030")

                        result.AddResult(CStr(oSheet.Range("K12").Text) = "ミックスジュース")

                    End If
                End With
            End If


        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False) '例外 = 不正解
        End Try

        logger.Info("QE02")

        Return result.IsRight
    End Function

End Class
