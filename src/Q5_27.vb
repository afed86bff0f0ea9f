' Checks the 8月入会者 sheet for a RANDBETWEEN formula in K4 through K6, with K7 and L4 left empty and
' K4 not showing a #VALUE!, #NAME? or #NULL! error. Formulas are matched through
' clsExcelQuest.CompFormula, and a missing sheet or any exception adds False.
Option Compare Text

Public Class Q5_27
    Inherits Q5Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim objRes As New clsResult
        Try
            logger.Info("QE01")

            Dim sheetNo As Integer = findSheetNumber("8月入会者")
            If (sheetNo > 0) Then
                Dim sheet1 As Microsoft.Office.Interop.Excel._Worksheet = _Excel.App.ActiveWorkbook.Sheets(sheetNo)

                ' K4 is tested first, so a wrong K4 adds a single False; the loop then checks K4
                ' again along with K5 and K6.
                If (clsExcelQuest.CompFormula(sheet1.Range("K4").Formula, "=RANDBETWEEN（8001,8027）")) Then
                    For row = 4 To 6
                        Dim objRange As Microsoft.Office.Interop.Excel.Range = sheet1.Range("K" & row)
                        objRes.AddResult(clsExcelQuest.CompFormula(objRange.Formula, "=RANDBETWEEN（8001,8027）"))
                        ' IsRight covers every result added so far, so the loop stops at the first
                        ' row that fails.
                        If Not objRes.IsRight Then
                            Exit For
                        End If
                    Next
                Else
                    objRes.AddResult(False)
                End If

                objRes.AddResult(clsExcelQuest.CompFormula(sheet1.Range("K7").Formula, ""))
                objRes.AddResult(clsExcelQuest.CompFormula(sheet1.Range("L4").Formula, ""))

                ' Text is the displayed value, so these checks catch a formula that is stored
                ' correctly but evaluates to an error.
                objRes.AddResult(sheet1.Range("K4").Text <> "#VALUE!")
                objRes.AddResult(sheet1.Range("K4").Text <> "#NAME?")
                objRes.AddResult(sheet1.Range("K4").Text <> "#NULL!")
            Else
                objRes.AddResult(False)
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            objRes.AddResult(False)
        End Try
        logger.Info("QE02")
        Return objRes.IsRight
    End Function
End Class
