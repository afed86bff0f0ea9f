' Grades whether the workbook defines a name for the range C33:D35 on the 利用状況 sheet under one of
' four accepted names. It scans the workbook's Names collection and scores only the first name
' whose reference matches. Each check goes into the result object, whose IsRight value is
' returned. Option Compare Text makes the string equalities case-insensitive.
Option Compare Text
Imports Microsoft.Office.Interop
Imports log4net

Public Class Q1_21
    Inherits Q1Base
    Private logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean

        Dim ret As New clsResult
        Try
            logger.Info("QE01")
            Dim sheet_no As Integer = findSheetNumber("利用状況")
            If sheet_no > 0 Then
                With _Excel.App.ActiveWorkbook
                    For no As Integer = 1 To .Names.Count
                        ' The match is on the reference text, so the name's scope and spelling are
                        ' checked separately below.
                        If .Names.Item(no).Value = "=利用状況!$C$33:$D$35" Then
                            ' A sheet-scoped name is listed as SheetName!Name in NameLocal, so a
                            ' qualified form under any of three sheets passes, as does the plain
                            ' workbook-level name.
                            ret.AddResult(.Names.Item(no).NameLocal = "利用状況!会員種別" OrElse
                                          .Names.Item(no).NameLocal = "施設利用状況!会員種別" OrElse
                                          .Names.Item(no).NameLocal = "会員名簿!会員種別" OrElse
                                          .Names.Item(no).NameLocal = "会員種別")
                            ' Only the first name pointing at the range is scored; any later
                            ' duplicates are ignored.
                            Exit For
                        End If
                    Next
                End With
            Else
                ' A missing sheet is scored as a failure rather than skipped.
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
