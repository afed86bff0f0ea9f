' Grades column widths on the "学生" sheet. Column C must be exactly 18 wide while columns B and D
' must not be, so only C was widened. Unlike the other graders here, this class derives from
' Q4Base.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel

''' <summary>型定義</summary>
Public Class Q3_13
    Inherits Q4Base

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
                    ' ColumnWidth comes back as a variant. CDbl makes this an exact numeric
                    ' comparison, so a width such as 18.01 fails.
                    result.AddResult(CDbl(.Range("C:C").ColumnWidth) = 18)
                    result.AddResult(CDbl(.Range("B:B").ColumnWidth) <> 18)
                    result.AddResult(CDbl(.Range("D:D").ColumnWidth) <> 18)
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
