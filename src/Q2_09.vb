' Grades the header and footer of the 各週集計 sheet. The left header must hold the print date and
' time codes, and the other five header and footer sections must be empty.
Option Compare Text

Imports log4net
Imports Microsoft.Office.Interop

Public Class Q2_09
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

            Dim mark_sheetNo As Integer = findSheetNumber("各週集計")

            If mark_sheetNo > 0 Then

                Dim oSheet As Excel._Worksheet

                Dim oPageSetup As Excel.PageSetup

                With _Excel.App.ActiveWorkbook
                    oSheet = .Sheets(mark_sheetNo)

                    oPageSetup = oSheet.PageSetup
                    ' String.Equals is ordinal, so unlike the = checks below it ignores Option
                    ' Compare Text. &D and &T are Excel codes for the current date and time, and
                    ' the full-width spaces must match exactly.
                    result.AddResult(oPageSetup.LeftHeader.Equals("印刷日時　&D　&T"))

                    ' With the VB = operator a Nothing value equals "", so a section that was
                    ' never set also passes.
                    result.AddResult(oPageSetup.CenterHeader = "")

                    result.AddResult(oPageSetup.RightHeader = "")

                    result.AddResult(oPageSetup.LeftFooter = "")

                    result.AddResult(oPageSetup.CenterFooter = "")

                    result.AddResult(oPageSetup.RightFooter = "")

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
