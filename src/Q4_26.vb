' Checks the font and text of cell B2 on the sheet named チケット売上: size 11, the named font, color 0,
' the standard style and the exact period caption. Option Compare Text makes these string
' comparisons ignore case.
Option Compare Text

Imports log4net

Public Class Q4_26
    Inherits Q4Base

    Private logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult

        Try
            logger.Info("QE01")
            Dim sheetIndex = findSheetNumber("チケット売上")

            ' A missing sheet records one False.
            If sheetIndex > 0 Then
                Dim ws = CType(_Excel.App.ActiveWorkbook.Sheets(sheetIndex), Microsoft.Office.Interop.Excel._Worksheet)

                Dim TicketSalesTitle = ws.Range("B2")
                Dim TicketSalesTitleFont = TicketSalesTitle.Font
                ' CInt rounds the size, so a fractional size near 11, such as 10.6, also passes.
                result.AddResult(CInt(TicketSalesTitleFont.Size) = 11)
                result.AddResult(TicketSalesTitleFont.Name.ToString = "游ゴシック")  'フォント
                result.AddResult(CInt(TicketSalesTitleFont.Color) = 0)              '色
                result.AddResult(TicketSalesTitleFont.FontStyle.ToString = "標準")  'スタイル
                result.AddResult(CStr(TicketSalesTitle.Text) = "(集計期間：2023年7月21日～2023年8月31日)")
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
