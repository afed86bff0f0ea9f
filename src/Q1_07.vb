Imports Microsoft.Office.Interop
''' <summary>
''' Grades a task in the active Excel workbook by reading horizontal alignment on one named
''' worksheet. Mark finds the sheet by name, then adds one boolean per checked cell to a clsResult,
''' whose IsRight value becomes the return value. Six cells in column B must be right-aligned with
''' no indent, while a list of neighbouring cells must not be right-aligned.
''' </summary>
Public Class Q1_07
    Inherits Q1Base
    Private logger As log4net.ILog = log4net.LogManager.GetLogger(Reflection.MethodBase.
                                  GetCurrentMethod().DeclaringType)

    'Mark
    Protected Overrides Function Mark() As Boolean
        Dim intIndex As Integer
        Dim oResult = New clsResult()
        Try
            logger.Info("QE01")
            ' A result of zero or less means the sheet was not found; then no cell checks run and
            ' the return value is IsRight with nothing added.
            intIndex = Me.findSheetNumber("留学案内")
            If intIndex > 0 Then
                Dim wSheet As Excel._Worksheet = CType(_Excel.App.ActiveWorkbook.Sheets(intIndex), Excel._Worksheet)
                ' These target cells must be right-aligned with no indent. Both conditions go into
                ' one result.
                With wSheet.Range("B10")
                    oResult.AddResult(CInt(.HorizontalAlignment) = Excel.XlHAlign.xlHAlignRight AndAlso CInt(.IndentLevel) = 0)
                End With
                With wSheet.Range("B11")
                    oResult.AddResult(CInt(.HorizontalAlignment) = Excel.XlHAlign.xlHAlignRight AndAlso CInt(.IndentLevel) = 0)
                End With
                With wSheet.Range("B14")
                    oResult.AddResult(CInt(.HorizontalAlignment) = Excel.XlHAlign.xlHAlignRight AndAlso CInt(.IndentLevel) = 0)
                End With
                With wSheet.Range("B15")
                    oResult.AddResult(CInt(.HorizontalAlignment) = Excel.XlHAlign.xlHAlignRight AndAlso CInt(.IndentLevel) = 0)
                End With
                '追加
                With wSheet.Range("B16")
                    oResult.AddResult(CInt(.HorizontalAlignment) = Excel.XlHAlign.xlHAlignRight AndAlso CInt(.IndentLevel) = 0)
                End With
                With wSheet.Range("B17")
                    oResult.AddResult(CInt(.HorizontalAlignment) = Excel.XlHAlign.xlHAlignRight AndAlso CInt(.IndentLevel) = 0)
                End With
                ' Cells in this list must not be right-aligned, so right-aligning a whole block
                ' fails the question.
                Dim colNoImportant = New List(Of String) From {
                 "B7",
                 "B8",
                 "B9",
                 "B12",
                 "B13",
                 "B18",
                 "B19",
                 "B20"
            }

                ' Each cell adds its own result, so a single wrong cell is enough to fail.
                For Each strName As String In colNoImportant
                    With wSheet.Range(strName)
                        ' Only right alignment is rejected here, so left, centre or general
                        ' alignment passes, and indent level is not checked for these cells.
                        oResult.AddResult(CInt(.HorizontalAlignment) <> Excel.XlHAlign.xlHAlignRight)
                    End With
                Next
            End If
        Catch ex As Exception
            ' Any exception while reading the workbook adds a False result alongside whatever
            ' results were added before the error.
            oResult.AddResult(False)
            logger.Warn("QE03")
        End Try
        ' This runs on both the normal and exception paths because it sits after the Try block.
        logger.Info("QE02")
        Return oResult.IsRight
    End Function
    End Class
