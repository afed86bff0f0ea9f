' Grades the "売上" sheet. K2 must hold a MIN formula over the sales amounts, written either as the
' table's structured reference or as the K5:K411 range. None of the four cells next to K2 may
' start with =MIN. Each condition adds one entry to clsResult, and a missing sheet or any
' exception adds a failure.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel

''' <summary>型定義</summary>
Public Class Q3_10
    Inherits Q3Base

    ''' <summary>クラス名</summary>
    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>採点</summary>
    ''' <returns>正誤</returns>
    Protected Overrides Function Mark() As Boolean

        Dim result As New clsResult

        Try
            logger.Info("QE01")

            ' "売上"シートに売上金額の最小値を求める関数を入力する

            Dim sheetNumber As Integer = Me.findSheetNumber("売上")

            If sheetNumber > 0 Then

                ' Or, unlike OrElse, evaluates both CompFormula calls before combining them; a
                ' match on either form passes K2.
                With DirectCast(_Excel.App.ActiveWorkbook.Sheets(sheetNumber), Excel._Worksheet)
                    'K2に計算式で最小値
                    result.AddResult(clsExcelQuest.CompFormula(.Range("K2").Formula, "=MIN(売上一覧[売上金額])") Or
                                     clsExcelQuest.CompFormula(.Range("K2").Formula, "=MIN(K5:K411)"))

                    '別の箇所に最小値が入っている場合、途中から文字が入っている場合はエラーとする
                    result.AddResult(Not clsOfficeQuest.BeginWith(.Range("K1").Formula, "=MIN"))
                    ' With the K1 check above, K3, J2 and L2 cover the cells above, below, left
                    ' and right of K2. A MIN formula entered one cell off therefore fails even
                    ' when K2 is correct.
                    result.AddResult(Not clsOfficeQuest.BeginWith(.Range("K3").Formula, "=MIN"))
                    result.AddResult(Not clsOfficeQuest.BeginWith(.Range("J2").Formula, "=MIN"))
                    result.AddResult(Not clsOfficeQuest.BeginWith(.Range("L2").Formula, "=MIN"))

                End With
            Else
                ' A non-positive sheet number means no "売上" sheet, which counts as a failure.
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
