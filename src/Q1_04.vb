' Grades one exercise by comparing the displayed text of C3:C19 on the sheet named 課題別得点 in the
' active workbook with fixed expected values. Mark adds one outcome per cell to a clsResult, or a
' single False when the sheet is missing or Excel raises an error, then returns result.IsRight.
' Option Compare Text makes each = comparison ignore case.
Option Compare Text

Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel

Public Class Q1_04
    Inherits Q1Base

    ''' <summary>
    ''' GetCurrentMethod in a field initializer runs inside the constructor, so DeclaringType is
    ''' this class and log lines are tagged with it.
    ''' </summary>
    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>
    ''' 採点処理
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' 目視にて設問内容が、想定している編集内容と一致していることを確認します。
    ''' 【 方針 】
    ''' FCの結果を予想結果と比較し、結果を返す。
    ''' </remarks>
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        Try
            logger.Info("QE01")

            Dim num = findSheetNumber("課題別得点")
            ' findSheetNumber comes from Q1Base; only a positive number counts as a found sheet,
            ' and zero or below takes the Else branch.
            If 0 < num Then
                ' .Text returns the cell as Excel displays it, so number format and column width
                ' matter; a 39 shown as 39.0, or as #### in a narrow column, fails.
                With CType(_Excel.App.ActiveWorkbook.Sheets(num), _Worksheet)
                    result.AddResult((CStr(.Range("C3").Text) = "得点"))
                    ' The expected scores run 39, 37, 36, 36, 25, 24, 24, 21 down C4:C11, ties
                    ' included, so the rows must be in exactly this order.
                    result.AddResult((CStr(.Range("C4").Text) = "39"))
                    result.AddResult((CStr(.Range("C5").Text) = "37"))
                    result.AddResult((CStr(.Range("C6").Text) = "36"))
                    result.AddResult((CStr(.Range("C7").Text) = "36"))
                    result.AddResult((CStr(.Range("C8").Text) = "25"))
                    result.AddResult((CStr(.Range("C9").Text) = "24"))
                    result.AddResult((CStr(.Range("C10").Text) = "24"))
                    result.AddResult((CStr(.Range("C11").Text) = "21"))
                    ' C12:C19 must display nothing, so any value below the eight scores adds a
                    ' failed check.
                    result.AddResult((CStr(.Range("C12").Text) = ""))
                    result.AddResult((CStr(.Range("C13").Text) = ""))
                    result.AddResult((CStr(.Range("C14").Text) = ""))
                    result.AddResult((CStr(.Range("C15").Text) = ""))
                    result.AddResult((CStr(.Range("C16").Text) = ""))
                    result.AddResult((CStr(.Range("C17").Text) = ""))
                    result.AddResult((CStr(.Range("C18").Text) = ""))
                    result.AddResult((CStr(.Range("C19").Text) = ""))
                End With
            Else
                result.AddResult(False)
            End If

        Catch ex As Exception
            ' An exception thrown partway appends one False after whatever checks were already
            ' added and is logged as QE03 instead of propagating.
            result.AddResult(False)
            logger.Warn("QE03")
        End Try

        logger.Info("QE02")
        Return result.IsRight
    End Function

End Class
