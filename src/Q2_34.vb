' Checks the formula in I3 of a named worksheet. It must be =MAX(...) over exactly five
' comma-separated arguments and mention each of five fixed names. Its displayed result must not be
' one of three error values.
Option Compare Text

Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Excel

Public Class Q2_34
    Inherits Q2Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim retv As New clsResult

        Try
            logger.Info("QE01")

            Dim sn As Integer = findSheetNumber("売上数量")
            If sn > 0 Then

                Dim sheet As _Worksheet
                sheet = _Excel.App.ActiveWorkbook.Sheets.Item(sn)

                ' Splitting on commas counts the arguments: =MAX(a,b,c,d,e) yields five parts,
                ' though a comma anywhere else in the formula would also count.
                Dim str() As String = Split(sheet.Range("I3").Formula, ",")

                retv.AddResult(str.Length = 5)

                ' The names are matched anywhere in the formula text and in any order.
                If sheet.Range("I3").Formula.Contains("はちみつ") AndAlso
                    sheet.Range("I3").Formula.Contains("しそ漬け") AndAlso
                    sheet.Range("I3").Formula.Contains("こんぶ") AndAlso
                    sheet.Range("I3").Formula.Contains("かつお") AndAlso
                    sheet.Range("I3").Formula.Contains("うす塩") AndAlso
                    sheet.Range("I3").Formula.StartsWith("=MAX(") AndAlso
                    sheet.Range("I3").Formula.EndsWith(")") Then
                    retv.AddResult(True)
                Else
                    retv.AddResult(False)
                End If

                ' Only these three error texts fail; any other displayed value, including other
                ' error texts, passes these checks.
                retv.AddResult(sheet.Range("I3").Text <> "#VALUE!")
                retv.AddResult(sheet.Range("I3").Text <> "#NAME?")
                retv.AddResult(sheet.Range("I3").Text <> "#NULL!")

            Else
                retv.AddResult(False)
            End If

        Catch ex As Exception
            logger.Warn("QE03")
            retv.AddResult(False)
        End Try

        logger.Info("QE02")
        Return retv.IsRight
    End Function

End Class
