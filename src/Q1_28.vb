' Grades the conditional formatting and values in G4:G44 on the 会員利用明細 sheet. The first format
' condition must be a three-flag icon set that covers exactly that range. Columns B to F must have
' no conditional formats. Each of the 41 cells must then hold its expected number. If column G has
' no format condition at all, none of these checks are added.
Option Compare Text
Imports Microsoft.Office.Interop
Imports log4net

Public Class Q1_28
    Inherits Q1Base
    Private logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean

        Dim ret As New clsResult
        Try
            logger.Info("QE01")
            Dim sheet_no As Integer = findSheetNumber("会員利用明細")

            If sheet_no > 0 Then

                Dim ws As Excel._Worksheet = CType(_Excel.App.ActiveWorkbook.Sheets(sheet_no), Excel._Worksheet)

                If ws.Range("G4 : G44").FormatConditions.Count > 0 Then

                    ' Only the first condition is examined, and the cast fails if it is not an
                    ' icon set. That failure is caught and recorded as False.
                    Dim ic As Excel.IconSetCondition = CType(ws.Range("G4:G44").FormatConditions(1), Excel.IconSetCondition)
                    Dim icSet As Excel.IconSet = CType(ic.IconSet, Excel.IconSet)

                    ' The address must match exactly, so an icon set spread over a larger or
                    ' smaller range fails here.
                    ret.AddResult(ic.AppliesTo.Address = "$G$4:$G$44")
                    ret.AddResult(ic.Type = Excel.XlFormatConditionType.xlIconSets)
                    ret.AddResult(icSet.ID = Excel.XlIconSet.xl3Flags)

                    Dim array = {"B", "C", "D", "E", "F"}
                    For Each col As String In array
                        ' For example, col "B" tests B4:B44, so every column except G must be free
                        ' of conditional formatting.
                        ret.AddResult(ws.Range(col + "4 : " + col + "44").FormatConditions.Count = 0)
                    Next

                    ' The 41 entries line up with rows 4 to 44 in order: the first value, 6, is
                    ' checked against G4 and the last, 5, against G44.
                    Dim Values As Integer() = {6, 2, 2, 3, 2, 6, 2, 4, 1, 2, 8, 7, 6, 4, 2, 2, 4, 6, 8, 7, 6, 3, 5, 2, 6, 6, 4, 2,
                              3, 4, 2, 1, 6, 4, 3, 2, 5, 7, 2, 1, 5}

                    Dim row As Integer = 4
                    For Each value As Integer In Values
                        Dim cell As Excel.Range
                        cell = ws.Range("G" + CStr(row))
                        ret.AddResult(CInt(cell.Value()) = value)
                        row = row + 1
                    Next

                End If

            Else
                ret.AddResult(False)
            End If
        Catch ex As Exception
            ret.AddResult(False)
            logger.Warn("QE03")
        End Try

        logger.Info("QE02")

        Return ret.IsRight

    End Function

End Class
