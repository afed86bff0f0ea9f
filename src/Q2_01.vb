' Grades the 歴代優勝者 sheet as correct only if it holds exactly one table that covers B3:H39 and is
' named 歴代優勝者一覧. A missing sheet or any exception counts as wrong.
Option Compare Text

Imports log4net
Imports Microsoft.Office.Interop

Public Class Q2_01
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

            Dim mark_sheetNo As Integer = findSheetNumber("歴代優勝者")

            If mark_sheetNo > 0 Then
                ' 対象シートの OEJECT を取得
                Dim oSheet As Excel._Worksheet

                With _Excel.App.ActiveWorkbook
                    oSheet = .Sheets(mark_sheetNo)

                    If oSheet.ListObjects.Count = 1 Then
                        ' Range.ListObject is Nothing when the range is not part of a table, so
                        ' this fails if the single table sits elsewhere on the sheet.
                        result.AddResult(Not IsNothing(oSheet.Range("B3:H39").ListObject))

                        ' Option Compare Text makes this name comparison case-insensitive.
                        result.AddResult(oSheet.ListObjects(1).Name = "歴代優勝者一覧")
                    Else
                        result.AddResult(False)
                    End If
                End With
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
