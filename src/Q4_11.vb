' Checks the first table on the worksheet named 社員リスト in the active workbook. Its style must be
' TableStyleMedium2 with banded rows shown, and its totals row, first-column, last-column and
' banded-column formatting all switched off. Each check is added to a clsResult, and Mark returns
' that object's IsRight. A missing sheet, a sheet with no table, or any exception adds False
' instead.
Option Compare Text
Public Class Q4_11
	Inherits Q4Base

	Dim logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

	Protected Overrides Function Mark() As Boolean
		Dim result As New clsResult
		Try
			logger.Info("QE01")
			Dim sheetNumber As Integer = findSheetNumber("社員リスト")
			If sheetNumber > 0 Then
				Dim xwbook As Microsoft.Office.Interop.Excel.Workbook = _Excel.App.ActiveWorkbook
				Dim xwSheet As Microsoft.Office.Interop.Excel._Worksheet = xwbook.Sheets(sheetNumber)
				If xwSheet.ListObjects.Count > 0 Then
					Dim xwTable As Microsoft.Office.Interop.Excel.Range = xwSheet.ListObjects(1).Range
					' Option Compare Text makes this name comparison ignore case.
					result.AddResult(CType(xwTable.ListObject.TableStyle, Microsoft.Office.Interop.Excel.TableStyle).Name = "TableStyleMedium2")
					result.AddResult(xwTable.ListObject.ShowTableStyleRowStripes)
					result.AddResult(Not xwTable.ListObject.ShowTotals)
					result.AddResult(Not xwTable.ListObject.ShowTableStyleFirstColumn)
					result.AddResult(Not xwTable.ListObject.ShowTableStyleLastColumn)
					result.AddResult(Not xwTable.ListObject.ShowTableStyleColumnStripes)
				Else
					result.AddResult(False)
				End If
			Else
				result.AddResult(False)
			End If
		Catch ex As Exception
			result.AddResult(False)
			logger.Warn("QE03")
		End Try
		logger.Info("QE02")
		Return result.IsRight
	End Function
End Class
