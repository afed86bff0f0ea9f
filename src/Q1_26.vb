' Grades whether cell E3 on the 料金表 sheet carries a comment whose text contains 下期より料金改定. The
' check fails if the sheet or the comment is missing.
Option Compare Text
Imports Microsoft.Office.Interop
Imports log4net

Public Class Q1_26
    Inherits Q1Base
    Private logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean

        Dim ret As New clsResult
        Try
            logger.Info("QE01")
            Dim sheet_no As Integer = findSheetNumber("料金表")
            If sheet_no > 0 Then
                Dim ws As Excel._Worksheet = CType(_Excel.App.ActiveWorkbook.Sheets(sheet_no), Excel._Worksheet)
                Dim retcomt As String = ""
                If ws.Range("E3").Comment IsNot Nothing Then
                    retcomt = ws.Range("E3").Comment.Text
                    ' Like with * on both sides accepts the phrase anywhere in the comment, for
                    ' example after an author prefix. Option Compare Text makes the match
                    ' case-insensitive.
                    ret.AddResult(retcomt Like "*下期より料金改定*")
                Else
                    ret.AddResult(False)

                End If
            Else
                ret.AddResult(False)
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            ret.AddResult(False)
        End Try

        logger.Info("QE02")

        Return ret.IsRight

    End Function
End Class
