' Grades the first table on one sheet by checking its style name and five style options through
' Excel interop, recording each outcome in a clsResult. getOKFormula builds, for a given row, a
' list of formula texts that all express the same comparison of columns G and H. Option Compare
' Text makes string comparisons in this file case-insensitive, including the table style name
' check.
Option Compare Text
Imports Microsoft.Office.Interop
Public Class Q1_08
    Inherits Q1Base
    Private logger As log4net.ILog = log4net.LogManager.GetLogger(Reflection.MethodBase.
                                  GetCurrentMethod().DeclaringType)

    'Mark
    Protected Overrides Function Mark() As Boolean
        Dim intIndex As Integer
        Dim oResult = New clsResult()
        Try
            logger.Info("QE01")
            intIndex = Me.findSheetNumber("プログラム詳細")
            If intIndex > 0 Then
                Dim wSheet As Excel._Worksheet = CType(_Excel.App.ActiveWorkbook.Sheets(intIndex), Excel._Worksheet)
                ' Only the first table is graded, since ListObjects is 1-based. A sheet with no
                ' table records a single False.
                If wSheet.ListObjects.Count > 0 Then
                    Dim oRange As Excel.Range = wSheet.ListObjects(1).Range
                    ' The table must use TableStyleMedium8, with column stripes on and totals,
                    ' first column, last column and row stripes all off, giving six results.
                    oResult.AddResult(CType(oRange.ListObject.TableStyle, Excel.TableStyle).Name = "TableStyleMedium8")
                    oResult.AddResult(oRange.ListObject.ShowTableStyleColumnStripes)
                    oResult.AddResult(Not oRange.ListObject.ShowTotals)
                    oResult.AddResult(Not oRange.ListObject.ShowTableStyleFirstColumn)
                    oResult.AddResult(Not oRange.ListObject.ShowTableStyleLastColumn)
                    oResult.AddResult(Not oRange.ListObject.ShowTableStyleRowStripes)
                Else
                    oResult.AddResult(False)
                End If

            Else
                oResult.AddResult(False)
            End If

        Catch ex As Exception
            ' Any interop or cast failure records False instead of propagating, after whatever
            ' results were already added.
            oResult.AddResult(False)
            logger.Warn("QE03")
        End Try
        logger.Info("QE02")
        Return oResult.IsRight
    End Function
    Private Function getOKFormula(intRow As Integer) As List(Of String)
        Dim strNews As New List(Of String)
        strNews.Add("=IF([@売上合計]>=[@売上目標],""達成"",""未達成"")")
        strNews.Add("=IF(G" & intRow & ">=H" & intRow & ",""達成"",""未達成"")")
        strNews.Add("=IF([@売上合計]<[@売上目標],""未達成"",""達成"")")
        strNews.Add("=IF(G" & intRow & "<H" & intRow & ",""未達成"",""達成"")")
        strNews.Add("=IF($G" & intRow & "<$H" & intRow & ",""未達成"",""達成"")")
        strNews.Add("=IF([@売上目標]>[@売上合計],""未達成"",""達成"")")
        strNews.Add("=IF(H" & intRow & ">G" & intRow & ",""未達成"",""達成"")")
        strNews.Add("=IF($H" & intRow & ">$G" & intRow & ",""未達成"",""達成"")")
        strNews.Add("=IFS([@売上合計]>=[@売上目標],""達成"",[@売上合計]<[@売上目標],""未達成"")")
        strNews.Add("=IFS(G" & intRow & ">=H" & intRow & ",""達成"",G" & intRow & "<H" & intRow & ",""未達成"")")
        strNews.Add("=IFS([@売上合計]<[@売上目標],""未達成"",[@売上合計]>=[@売上目標],""達成"")")
        strNews.Add("=IFS(G" & intRow & "<H" & intRow & ",""未達成"",G" & intRow & ">=H" & intRow & ",""達成"")")
        strNews.Add("=IFS([@売上目標]<=[@売上合計],""達成"",[@売上目標]>[@売上合計],""未達成"")")
        strNews.Add("=IFS(H" & intRow & "<=G" & intRow & ",""達成"",H" & intRow & ">G" & intRow & ",""未達成"")")
        strNews.Add("=IFS([@売上目標]>[@売上合計],""未達成"",[@売上目標]<=[@売上合計],""達成"")")
        strNews.Add("=IFS(H" & intRow & ">G" & intRow & ",""未達成"",H" & intRow & "<=G" & intRow & ",""達成"")")

        ' Absolute-column spellings with $G and $H are separate entries, since each entry is a
        ' distinct text.
        strNews.Add("=IFS($G" & intRow & ">=$H" & intRow & ",""達成"",$G" & intRow & "<$H" & intRow & ",""未達成"")")
        strNews.Add("=IFS($G" & intRow & "<$H" & intRow & ",""未達成"",$G" & intRow & ">=$H" & intRow & ",""達成"")")
        strNews.Add("=IFS($H" & intRow & "<=$G" & intRow & ",""達成"",$H" & intRow & ">$G" & intRow & ",""未達成"")")
        strNews.Add("=IFS($H" & intRow & ">$G" & intRow & ",""未達成"",$H" & intRow & "<=$G" & intRow & ",""達成"")")

        ' These IFS forms replace the second condition with TRUE, which acts as the else branch.
        strNews.Add("=IFS([@売上合計]>=[@売上目標],""達成"",TRUE,""未達成"")")
        strNews.Add("=IFS(G" & intRow & ">=H" & intRow & ",""達成"",TRUE,""未達成"")")
        strNews.Add("=IFS([@売上合計]<[@売上目標],""未達成"",TRUE,""達成"")")
        strNews.Add("=IFS(G" & intRow & "<H" & intRow & ",""未達成"",TRUE,""達成"")")
        strNews.Add("=IFS([@売上目標]<=[@売上合計],""達成"",TRUE,""未達成"")")
        strNews.Add("=IFS(H" & intRow & "<=G" & intRow & ",""達成"",TRUE,""未達成"")")
        strNews.Add("=IFS([@売上目標]>[@売上合計],""未達成"",TRUE,""達成"")")
        strNews.Add("=IFS(H" & intRow & ">G" & intRow & ",""未達成"",TRUE,""達成"")")

        strNews.Add("=IF($G" & intRow & ">=$H" & intRow & ",""達成"",""未達成"")")
        strNews.Add("=IF([@売上目標]<=[@売上合計],""達成"",""未達成"")")
        strNews.Add("=IF(H" & intRow & "<=G" & intRow & ",""達成"",""未達成"")")
        strNews.Add("=IF($H" & intRow & "<=$G" & intRow & ",""達成"",""未達成"")")

        Return strNews
    End Function

End Class
