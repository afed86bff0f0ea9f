' Grades the table on the "商品" sheet. It must be the sheet's only table, span B3:G24, have "備考" as
' its G3 heading and use the TableStyleLight1 style. Each check is added to clsResult, and IsRight
' gives the verdict. A missing sheet or any exception records a failure instead.
Option Compare Text

Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel

''' <summary>型定義</summary>
Public Class Q3_09
    Inherits Q3Base

    ''' <summary>クラス名</summary>
    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>採点</summary>
    ''' <returns>正誤</returns>
    Protected Overrides Function Mark() As Boolean

        Dim result As New clsResult

        Try
            logger.Info("QE01")

            ' "商品"シートの表の形式を設定する

            Dim sheetNumber As Integer = Me.findSheetNumber("商品")

            ' A sheet number of zero or less is treated as the sheet not being found.
            If sheetNumber > 0 Then
                With DirectCast(_Excel.App.ActiveWorkbook.Sheets(sheetNumber), Excel._Worksheet)

                    Dim c As Microsoft.Office.Interop.Excel.Range

                    ' ListObjects(1) is read before the count check, so a sheet with no table
                    ' throws here and the Catch records the failure.
                    c = .ListObjects(1).Range

                    Dim s As Microsoft.Office.Interop.Excel.TableStyle
                    s = c.ListObject.TableStyle
                    Dim tableStyleName1 = s.Name

                    If .ListObjects.Count = 1 Then
                        ' Option Compare Text makes the = comparisons of the address and the style
                        ' name case-insensitive; the Equals call for G3 is not affected by it.
                        result.AddResult(c.Address = .Range("B3:G24").Address)
                        result.AddResult(CStr(.Range("G3").Value).Equals("備考"))
                        result.AddResult(tableStyleName1 = "TableStyleLight1")
                    Else
                        result.AddResult(False)
                    End If
                End With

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
