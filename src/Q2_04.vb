' Grades the print setup of the 歴代優勝者 sheet, which is correct only when rows 1 to 3 are set as the
' title rows repeated on every printed page.
Option Compare Text

Imports log4net
Imports Microsoft.Office.Interop

Public Class Q2_04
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

                    With oSheet.PageSetup
                        ' PrintTitleRows is read as an absolute A1-style row reference in text, so
                        ' the match needs exactly "$1:$3"; Option Compare Text only relaxes letter
                        ' case.
                        result.AddResult(.PrintTitleRows = "$1:$3")
                    End With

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
