' Grades font formatting on the "会員" sheet by walking every cell of B1:G24. Row 13 must be struck
' through and red. Row 3 and cell B1 must use the colour 801923. Every other cell must be black
' and not struck through. BeforeOpen closes Office before the base open. Mark adds two checks per
' cell to clsResult and stops scanning a row once IsRight turns false.
Imports Microsoft.Office.Interop

''' <summary>型定義</summary>
Public Class Q3_12
    Inherits Q3Base

    ''' <summary>クラス名</summary>
    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>起動前処理</summary>
    Public Overrides Sub BeforeOpen(Optional ByVal isRestore As Boolean = False)
        ' Office is closed before the base open runs.
        _Excel.CloseOffice()
        MyBase.BeforeOpen(isRestore)

    End Sub

    ''' <summary>採点</summary>
    ''' <returns>正誤</returns>
    Protected Overrides Function Mark() As Boolean

        Dim result As New clsResult

        Try
            logger.Info("QE01")


            Dim sheetNumber As Integer = Me.findSheetNumber("会員")

            If sheetNumber > 0 Then
                With DirectCast(_Excel.App.ActiveWorkbook.Sheets(sheetNumber), Excel._Worksheet)
                    ' colno 0 to 5 indexes these letters, so cellAddress runs B1 to G1, then B2 to
                    ' G2, and so on up to row 24.
                    Dim alphabetList As String() = {"B", "C", "D", "E", "F", "G"}

                    For rowno = 1 To 24
                        For colno = 0 To 5
                            Dim cellAddress As String = alphabetList(colno) & rowno

                            '13行目は取り消し線
                            If rowno = 13 Then
                                ' Strikethrough comes back as a variant and is compared in its
                                ' string form, so a Boolean True matches "True".
                                result.AddResult(CStr(.Range(cellAddress).Font.Strikethrough).Equals("True"))
                                ' Font.Color is red + green×256 + blue×65536, so 255 is pure red.
                                result.AddResult(CInt(.Range(cellAddress).Font.Color) = 255)

                            ElseIf rowno = 1 Then
                                ' In row 1 only column B, where colno is 0, takes the 801923
                                ' colour; C1 to G1 must stay black.
                                result.AddResult(CStr(.Range(cellAddress).Font.Strikethrough).Equals("False"))

                                If colno = 0 Then
                                    '1行1列目の色
                                    result.AddResult(CInt(.Range(cellAddress).Font.Color) = 801923)
                                Else
                                    '1行目は1列目以外は黒
                                    result.AddResult(CInt(.Range(cellAddress).Font.Color) = 0)
                                End If

                            ElseIf rowno = 3 Then
                                result.AddResult(CStr(.Range(cellAddress).Font.Strikethrough).Equals("False"))
                                result.AddResult(CInt(.Range(cellAddress).Font.Color) = 801923)

                            Else
                                result.AddResult(CStr(.Range(cellAddress).Font.Strikethrough).Equals("False"))
                                result.AddResult(CInt(.Range(cellAddress).Font.Color) = 0)
                            End If

                            If result.IsRight = False Then
                                ' Exit For leaves only the column loop. The row loop still goes
                                ' on, so later rows keep adding checks after a failure.
                                Exit For
                            End If
                        Next
                    Next
                End With
            End If

        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        End Try
        logger.Info("QE02")

        Return result.IsRight
    End Function
End Class
