''' <summary>
''' Checks that cell G5 on the 評価ポイント sheet holds a formula multiplying ベースアップ by the row total,
''' adding the outcome to a clsResult whose IsRight Mark returns.
''' </summary>
Public Class Q4_13
	Inherits Q4Base

	Dim logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

	Protected Overrides Function Mark() As Boolean
		Dim result As New clsResult
		Try
			logger.Info("QE01")
			Dim sheetNumber As Integer = findSheetNumber("評価ポイント")
			If sheetNumber > 0 Then
				Dim xwSheet As Microsoft.Office.Interop.Excel._Worksheet = _Excel.App.ActiveWorkbook.Sheets(sheetNumber)
				' Four forms pass: the total given as [@合計] or as F5, with either operand first.
				result.AddResult(clsExcelQuest.CompFormula(xwSheet.Range("G5").Formula, "=[@合計]*ベースアップ") OrElse clsExcelQuest.CompFormula(xwSheet.Range("G5").Formula, "=F5*ベースアップ") OrElse clsExcelQuest.CompFormula(xwSheet.Range("G5").Formula, "=ベースアップ*[@合計]") OrElse clsExcelQuest.CompFormula(xwSheet.Range("G5").Formula, "=ベースアップ*F5"))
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
