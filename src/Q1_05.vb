' Grades one exercise by comparing the displayed text of columns J, K and L, rows 3 to 19, on the
' sheet named 課題別得点 in the active workbook with fixed expected values. Mark adds one outcome per
' cell to a clsResult, 51 in all when the sheet is found, or a single False when the sheet is
' missing or Excel raises an error, and returns result.IsRight. Under Option Compare Text each =
' comparison ignores case, so a cell showing lesson01 matches Lesson01.
Option Compare Text

Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel

Public Class Q1_05
    Inherits Q1Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>
    ''' 採点処理
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' 目視にて設問内容が、想定している編集内容と一致していることを確認します。
    ''' 【 方針 】
    ''' FCの結果を予想結果と比較し、結果を返す。
    ''' </remarks>
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        Try
            logger.Info("QE01")

            Dim num = findSheetNumber("課題別得点")
            ' A sheet number of zero or below means the sheet was not found, and the single False
            ' added in the Else branch stands for all 51 checks.
            If 0 < num Then
                ' .Text gives what Excel displays, so each score must show as a plain integer in a
                ' column wide enough for it; a 22 shown as 22.0 or #### does not match.
                With CType(_Excel.App.ActiveWorkbook.Sheets(num), _Worksheet)
                    ' Row 3 holds the headers 課題, 得点 and 提出 for columns J, K and L, and rows 4 to
                    ' 19 hold one lesson each, Lesson01 to Lesson16.
                    result.AddResult((CStr(.Range("J3").Text) = "課題"))
                    result.AddResult((CStr(.Range("J4").Text) = "Lesson01"))
                    result.AddResult((CStr(.Range("J5").Text) = "Lesson02"))
                    result.AddResult((CStr(.Range("J6").Text) = "Lesson03"))
                    result.AddResult((CStr(.Range("J7").Text) = "Lesson04"))
                    result.AddResult((CStr(.Range("J8").Text) = "Lesson05"))
                    result.AddResult((CStr(.Range("J9").Text) = "Lesson06"))
                    result.AddResult((CStr(.Range("J10").Text) = "Lesson07"))
                    result.AddResult((CStr(.Range("J11").Text) = "Lesson08"))
                    result.AddResult((CStr(.Range("J12").Text) = "Lesson09"))
                    result.AddResult((CStr(.Range("J13").Text) = "Lesson10"))
                    result.AddResult((CStr(.Range("J14").Text) = "Lesson11"))
                    result.AddResult((CStr(.Range("J15").Text) = "Lesson12"))
                    result.AddResult((CStr(.Range("J16").Text) = "Lesson13"))
                    result.AddResult((CStr(.Range("J17").Text) = "Lesson14"))
                    result.AddResult((CStr(.Range("J18").Text) = "Lesson15"))
                    result.AddResult((CStr(.Range("J19").Text) = "Lesson16"))

                    ' Scores are expected for Lesson01 to Lesson11 only, in K4:K14; K15:K19 must
                    ' be blank, including row 15 for Lesson12 even though L15 expects 済.
                    result.AddResult((CStr(.Range("K3").Text) = "得点"))
                    result.AddResult((CStr(.Range("K4").Text) = "22"))
                    result.AddResult((CStr(.Range("K5").Text) = "21"))
                    result.AddResult((CStr(.Range("K6").Text) = "23"))
                    result.AddResult((CStr(.Range("K7").Text) = "29"))
                    result.AddResult((CStr(.Range("K8").Text) = "19"))
                    result.AddResult((CStr(.Range("K9").Text) = "31"))
                    result.AddResult((CStr(.Range("K10").Text) = "30"))
                    result.AddResult((CStr(.Range("K11").Text) = "36"))
                    result.AddResult((CStr(.Range("K12").Text) = "35"))
                    result.AddResult((CStr(.Range("K13").Text) = "33"))
                    result.AddResult((CStr(.Range("K14").Text) = "44"))
                    result.AddResult((CStr(.Range("K15").Text) = ""))
                    result.AddResult((CStr(.Range("K16").Text) = ""))
                    result.AddResult((CStr(.Range("K17").Text) = ""))
                    result.AddResult((CStr(.Range("K18").Text) = ""))
                    result.AddResult((CStr(.Range("K19").Text) = ""))

                    ' L4:L15 expect 済 for twelve lessons, Lesson01 to Lesson12, which is one row
                    ' more than the scored rows in K, and L16:L19 must be blank.
                    result.AddResult((CStr(.Range("L3").Text) = "提出"))
                    result.AddResult((CStr(.Range("L4").Text) = "済"))
                    result.AddResult((CStr(.Range("L5").Text) = "済"))
                    result.AddResult((CStr(.Range("L6").Text) = "済"))
                    result.AddResult((CStr(.Range("L7").Text) = "済"))
                    result.AddResult((CStr(.Range("L8").Text) = "済"))
                    result.AddResult((CStr(.Range("L9").Text) = "済"))
                    result.AddResult((CStr(.Range("L10").Text) = "済"))
                    result.AddResult((CStr(.Range("L11").Text) = "済"))
                    result.AddResult((CStr(.Range("L12").Text) = "済"))
                    result.AddResult((CStr(.Range("L13").Text) = "済"))
                    result.AddResult((CStr(.Range("L14").Text) = "済"))
                    result.AddResult((CStr(.Range("L15").Text) = "済"))
                    result.AddResult((CStr(.Range("L16").Text) = ""))
                    result.AddResult((CStr(.Range("L17").Text) = ""))
                    result.AddResult((CStr(.Range("L18").Text) = ""))
                    result.AddResult((CStr(.Range("L19").Text) = ""))
                End With
            Else
                result.AddResult(False)
            End If

        Catch ex As Exception
            ' An exception appends one False after any checks already added and is logged as QE03
            ' instead of propagating, so Mark still logs QE02 and returns.
            result.AddResult(False)
            logger.Warn("QE03")
        End Try

        logger.Info("QE02")
        Return result.IsRight
    End Function

End Class
