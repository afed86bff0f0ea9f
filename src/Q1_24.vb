' Grades the table on the 会員名簿 sheet. The first ListObject must span B3:I28, its TableStyle must
' compare equal to Chr(0), and the header cells B3:I3 must have one specific fill colour. A
' missing sheet or a sheet with no table scores False.
Option Compare Text
Imports Microsoft.Office.Interop
Imports log4net

Public Class Q1_24
    Inherits Q1Base
    Private logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean

        Dim ret As New clsResult
        Try
            logger.Info("QE01")
            Dim sheet_no As Integer = findSheetNumber("会員名簿")
            If sheet_no > 0 Then
                With _Excel.App.ActiveWorkbook
                    Dim ws As Excel._Worksheet = CType(_Excel.App.ActiveWorkbook.Sheets(sheet_no), Excel._Worksheet)
                    If ws.ListObjects.Count > 0 Then
                        Dim xlRng As Excel.Range = ws.ListObjects.Item(1).Range
                        ' Both sides are converted through Range.Address, so the comparison is
                        ' between the same absolute form, for example $B$3:$I$28.
                        ret.AddResult(xlRng.Address = ws.Range("B3:I28").Address)
                        ret.AddResult(CStr(xlRng.ListObject.TableStyle) = Chr(0))
                        ' Interior.Color is converted to an integer and compared with a single
                        ' fixed colour value.
                        ret.AddResult(CInt(ws.Range("B3:I3").Interior.Color) = 12566463)
                    Else
                        ret.AddResult(False)
                    End If
                End With
            Else
                ret.AddResult(False)
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            ret.AddResult(False)
        End Try

        logger.Info("QE02")

        Return ret.IsRight

    End Function

End Class
