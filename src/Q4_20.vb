' Checks that cell D7 on the 献立分析 sheet has a comment whose text contains the expected sentence.
Option Compare Text
Imports Microsoft.Office.Interop

Public Class Q4_20
    Inherits Q4Base
    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Sub New()
    End Sub

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        Try
            logger.Info("QE01")
            Dim sheetNumber As Integer = findSheetNumber("献立分析")
            If (sheetNumber > 0) Then
                Dim wSheet As Excel.Worksheet
                wSheet = _Excel.App.ActiveWorkbook.Sheets(sheetNumber)
                Dim str As String = ""
                ' Without a comment, str stays empty, so the Like test below fails instead of
                ' throwing.
                If Not wSheet.Range("D7").Comment Is Nothing Then
                    str = (wSheet.Range("D7").Comment.Text())
                End If

                ' The surrounding asterisks let the sentence appear anywhere in the comment text.
                ' Option Compare Text makes Like case-insensitive.
                result.AddResult(str Like "*食物繊維を積極的に取りましょう。*")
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
