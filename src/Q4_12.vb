''' <summary>
''' Checks that the worksheet named 評価ポイント has no frozen panes and no split in the workbook's first
''' window, adding each check to a clsResult whose IsRight Mark returns.
''' </summary>
Public Class Q4_12
	Inherits Q4Base

	Dim logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

	Protected Overrides Function Mark() As Boolean
		Dim result As New clsResult
		Try
			logger.Info("QE01")
			Dim saveSheet As Microsoft.Office.Interop.Excel._Worksheet = _Excel.App.ActiveSheet
			_Excel.App.ScreenUpdating = False
			Dim sheetNumber As Integer = findSheetNumber("評価ポイント")
			If sheetNumber > 0 Then
				Dim xwbook As Microsoft.Office.Interop.Excel.Workbook = _Excel.App.ActiveWorkbook
				Dim xwSheet As Microsoft.Office.Interop.Excel._Worksheet = xwbook.Sheets(sheetNumber)
				Dim xwWindow As Microsoft.Office.Interop.Excel.Window = xwbook.Windows(1)
				' Freeze and split settings are read from the window and describe the active
				' sheet, so the target sheet is activated first and the previous sheet is restored
				' afterwards.
				xwSheet.Activate()
				result.AddResult(Not xwWindow.FreezePanes)
				result.AddResult(xwWindow.SplitRow = 0)
				result.AddResult(xwWindow.SplitColumn = 0)
				saveSheet.Activate()

			Else
				result.AddResult(False)
			End If
		Catch ex As Exception
			logger.Warn("QE03")
			result.AddResult(False)
		Finally
			' Screen updating is restored even after a failure, and any error from doing so is
			' ignored so the result still stands.
			Try
				_Excel.App.ScreenUpdating = True
			Catch ex As Exception
			End Try
		End Try
		logger.Info("QE02")
		Return result.IsRight
	End Function
End Class
