' Grades the sparklines on the 各週集計 sheet. The first group found in A1:R28 must sit in J4:J12 and
' draw from D4:G12. It must also be line sparklines, with the vertical minimum fixed at 0 and one
' maximum shared across the group.
Option Compare Text

Imports log4net
Imports Microsoft.Office.Interop

Public Class Q2_08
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

                With _Excel.App.ActiveWorkbook
                    oSheet = .Sheets(mark_sheetNo)

                    Dim oSparklineGroup As Excel.SparklineGroup

                    ' SparklineGroups(1) is the first group Excel reports for the range, so only
                    ' that one group is graded.
                    oSparklineGroup = oSheet.Range("A1:R28").SparklineGroups(1)

                    If Not IsNothing(oSparklineGroup) Then
                        result.AddResult(oSparklineGroup.Location.Address = "$J$4:$J$12")

                        ' SourceData is compared as text, so only the exact form D4:G12 matches,
                        ' with letter case aside.
                        result.AddResult(oSparklineGroup.SourceData = "D4:G12")

                        result.AddResult(oSparklineGroup.Type = Excel.XlSparkType.xlSparkLine)

                        result.AddResult(oSparklineGroup.Axes.Vertical.MinScaleType = Excel.XlSparkScale.xlSparkScaleCustom)

                        ' CInt rounds before comparing, so a custom minimum of 0.4 also compares
                        ' as 0 and passes.
                        result.AddResult(CInt(oSparklineGroup.Axes.Vertical.CustomMinScaleValue) = 0)

                        result.AddResult(oSparklineGroup.Axes.Vertical.MaxScaleType = Excel.XlSparkScale.xlSparkScaleGroup)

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
