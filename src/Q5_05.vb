' Checks the page setup of 第4四半期. Every header and footer section must be empty except the centre
' footer, which must carry the page number. Each section adds one result to the clsResult whose
' IsRight is returned.
Option Compare Text
Imports Microsoft.Office.Interop

Public Class Q5_05 : Inherits Q5Base
    Dim logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>
    ''' チェック実処理
    ''' </summary>
    ''' <returns>True:OK False:NG</returns>
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        Dim idx As Integer
        Dim sheet As Excel._Worksheet

        Try
            logger.Info("QE01")
            idx = findSheetNumber("第4四半期")
            If idx > 0 Then
                sheet = _Excel.App.ActiveWorkbook.Sheets(idx)
                Dim ps As Excel.PageSetup = sheet.PageSetup
                result.AddResult(ps.LeftHeader = "")
                result.AddResult(ps.CenterHeader = "")
                result.AddResult(ps.RightHeader = "")
                result.AddResult(ps.LeftFooter = "")
                ' &P is Excel's page-number code. Both the bare code and the code followed by "
                ' ページ" are accepted, and Option Compare Text makes the comparison
                ' case-insensitive.
                result.AddResult(ps.CenterFooter = "&P" OrElse ps.CenterFooter = "&P ページ")
                result.AddResult(ps.RightFooter = "")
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
