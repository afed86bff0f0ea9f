' Grades the "学生" sheet. Each of E4:E43 must convert the same row's lowercase romaji to uppercase
' with UPPER. The formula may use either the table's structured reference or a plain reference to
' the D cell in that row. Forty checks are added, one per row.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel

''' <summary>型定義</summary>
Public Class Q3_14
    Inherits Q3Base

    ''' <summary>クラス名</summary>
    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>採点</summary>
    ''' <returns>正誤</returns>
    Protected Overrides Function Mark() As Boolean

        Dim result As New clsResult

        Try
            logger.Info("QE01")


            Dim sheetNumber As Integer = Me.findSheetNumber("学生")

            If sheetNumber > 0 Then
                With DirectCast(_Excel.App.ActiveWorkbook.Sheets(sheetNumber), Excel._Worksheet)

                    ' For row 4 the accepted plain form is =UPPER(D4). OrElse skips the second
                    ' comparison once the structured form matches.
                    For i = 4 To 43
                        result.AddResult(clsExcelQuest.CompFormula(.Range("E" & i).Formula, "=UPPER([@ローマ字（小文字）])") OrElse
                                         clsExcelQuest.CompFormula(.Range("E" & i).Formula, "=UPPER(D" & i & ")"))

                    Next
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
