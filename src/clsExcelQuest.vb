' Compares Excel formatting, formulas, validation rules and sheets, and prepares and restores
' Excel's environment around an exam task. Before a task opens, BeforeOpen records registry
' options, custom margin defaults and the user's chart and theme template files, then applies the
' exam's values. AfterOpen and BeforeClose do the same for application settings held in fields,
' and AfterClose writes everything back. The quick access toolbar style moves through pairs of
' text files: the user's values sit in a backup folder and the exam's in the study folder, so
' either can be reloaded later. WriteExcelXML unpacks a saved workbook into a folder that
' GetSheetXmlPath reads and DeleteExcelXML removes. Option Compare Text makes every = and <> on
' strings in this file ignore case.
Option Compare Text

Imports Microsoft.Office.Core
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports xl = Microsoft.Office.Interop.Excel
Imports System.IO
Imports Ionic.Zip
Imports System.Text
Imports System.Drawing
Imports System.Windows.Input
Imports System.Xml

''' <summary>
''' Derived tasks inherit the lifecycle overrides below, and each of them relies on _App holding a
''' clsExcelWindow, because _Excel casts it on every access.
''' </summary>
Public MustInherit Class clsExcelQuest
    Inherits clsOfficeQuest

    Protected ReadOnly Property _Excel As clsExcelWindow
        Get
            ' CType throws if _App is some other window type. A Nothing _App comes back as Nothing
            ' and fails only at the first member access.
            Return CType(_App, clsExcelWindow)
        End Get
    End Property

    'エクセル列に使われているアルファベットの配列
    Private Shared Property _ColStringList As String() =
                                                    {"A", "B", "C", "D", "E", "F", "G", "H", "I", "J", "K", "L", "M", "N", "O",
                                                    "P", "Q", "R", "S", "T", "U", "V", "W", "X", "Y", "Z"}

    ''' <summary>
    ''' 列番号に対するExcel列名取得
    ''' </summary>
    ''' <param name="colNum">1から始まる列番号</param>
    ''' <param name="rowNum">1から始まる行番号</param>
    ''' <returns></returns>
    Public Shared Function GetRangeString(ByVal colNum As Integer, ByVal rowNum As Integer) As String
        ' Delegates with both absolute flags off, so colNum 3 and rowNum 7 give "C7".
        Return GetRangeString(colNum, rowNum, False, False)
    End Function
    ''' <summary>
    ''' 列番号に対するExcel列名取得
    ''' </summary>
    ''' <param name="colNum">1から始まる列番号</param>
    ''' <param name="rowNum">1から始まる行番号</param>
    ''' <param name="isAbsolute">絶対参照の場合true</param>
    ''' <returns></returns>
    Public Shared Function GetRangeString(ByVal colNum As Integer, ByVal rowNum As Integer, ByVal isAbsolute As Boolean) _
                                                                                                                    As String
        ' One flag drives both parts, so (3, 7, True) gives "$C$7".
        Return GetRangeString(colNum, rowNum, isAbsolute, isAbsolute)
    End Function
    ''' <summary>
    ''' 列番号に対するExcel列名取得
    ''' </summary>
    ''' <param name="colNum">1から始まる列番号</param>
    ''' <param name="rowNum">1から始まる行番号</param>
    ''' <param name="isAbsoluteCol">列を絶対参照の場合true</param>
    ''' <param name="isAbsoluteRow">行を絶対参照の場合true</param>
    ''' <returns></returns>
    Public Shared Function GetRangeString(ByVal colNum As Integer, ByVal rowNum As Integer, ByVal isAbsoluteCol As Boolean,
                                          ByVal isAbsoluteRow As Boolean) As String
        Dim s As New StringBuilder("")
        Dim m As Integer = _ColStringList.Length
        ' Bijective base 26. Each pass subtracts 1 so that 1..26 map to A..Z with no zero digit,
        ' takes the remainder as the next letter to the left, then divides the rest. For colNum
        ' 28, n becomes 27 and index 1 gives "B"; 27 minus 1 is 26, divided by 26 is 1; the next
        ' pass makes n 0, giving "A", so the result is "AB". For 26, n becomes 25, giving "Z",
        ' then 0, so there is one letter.
        Dim n As Integer = colNum
        ' A colNum of 0 or below skips the loop, and the result is just the row, possibly with "$"
        ' marks.
        While n >= 1
            n -= 1
            s.Insert(0, _ColStringList(n Mod m))
            ' Removing the remainder first makes the division exact, so CInt's rounding of n / m
            ' never changes the value.
            n -= (n Mod m)
            n = CInt(n / m)
        End While
        ' The column "$" goes before the letters and the row "$" after them, so (28, 5, True,
        ' True) yields "$AB$5" and (28, 5, False, True) yields "AB$5".
        If (isAbsoluteCol) Then
            s.Insert(0, "$")
        End If
        If (isAbsoluteRow) Then
            s.Append("$")
        End If
        s.Append(rowNum.ToString)
        Return s.ToString()
    End Function

    ''' <summary>
    ''' 画面表示モード比較
    ''' </summary>
    ''' <param name="excelWindow"></param>
    ''' <param name="workSheet"></param>
    ''' <param name="windowView"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CompWindowView(ByVal excelWindow As xl.Window, ByVal workSheet As xl.Worksheet,
                                          ByVal windowView As xl.XlWindowView) As Boolean

        Dim result As Boolean = False

        ' The view is read from the window, which reports it for its active sheet. For that reason
        ' the sheet under test is activated for the read, and the sheet that was active is brought
        ' back afterwards.
        Dim targetSheet As xl.Worksheet = CType(excelWindow.ActiveSheet, xl.Worksheet)

        If Not workSheet.Equals(targetSheet) Then
            workSheet.Activate()
        End If

        If excelWindow.View = windowView Then
            result = True
        End If


        ' The old sheet is reactivated only when a switch happened. An exception from the View
        ' read skips this step and leaves workSheet active.
        If Not workSheet.Equals(targetSheet) Then
            targetSheet.Activate()
        End If

        Return result

    End Function

    ''' <summary>
    ''' 列挙体
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum CompRangeStatuses
        ''' <summary>
        ''' Bit flags combined with Or: NumberFormat Or Font is 5, and CompRange tests each bit with
        ''' And. All is 63, the sum of the six single bits.
        ''' </summary>
        NumberFormat = 1
        Alignment = 2
        Font = 4
        Border = 8
        Interior = 16
        Lock = 32
        All = 63
    End Enum
    ''' <summary>
    ''' Both formulas pass through _RemoveSpace before the text comparison. Under Option Compare
    ''' Text, "=sum(A1)" and "=SUM( a1 )" count as equal, while spaces inside string literals still
    ''' matter.
    ''' </summary>
    Public Shared Function CompFormula(ByVal formulaString1 As String, ByVal formulaString2 As String) As Boolean

        Return _RemoveSpace(formulaString1) = _RemoveSpace(formulaString2)

    End Function

    Private Shared Function _RemoveSpace(ByVal str As String) As String

        Dim result As New StringBuilder(str)

        Dim inQuotes As Boolean = False

        ' Walks right to left so that removing a character never shifts the indices still to be
        ' visited. Each double quote flips inQuotes, so a doubled quote inside a literal flips it
        ' twice and leaves the state unchanged. Example: =IF(A1 = "a b", 1) becomes =IF(A1="a
        ' b",1).
        For i = result.Length - 1 To 0 Step -1

            If result(i) = """" Then
                inQuotes = Not inQuotes
            Else

                If Not inQuotes Then
                    If result(i) = " " Then
                        result.Remove(i, 1)
                    End If
                End If

            End If

        Next

        Return result.ToString

    End Function

    Public Shared Function CompRange(ByRef xlRange1 As xl.Range, ByRef xlRange2 As xl.Range,
                                     Optional ByVal xlCompFlag As CompRangeStatuses = CompRangeStatuses.All) As Boolean

        Dim myres As New clsResult

        ' This True is recorded before any check, so myres always holds at least one result, even
        ' when xlCompFlag has no bits set.
        myres.AddResult(True)

        'nothingだったらどうするか
        If IsNothing(xlRange1) And IsNothing(xlRange2) Then
            myres.AddResult(True)
        ElseIf IsNothing(xlRange1) Or IsNothing(xlRange2) Then
            myres.AddResult(False)
            'DBNullだったらどうするか（罫線とかは本当にそうするだろうけど、それ以外とかはどうなんですかねぇ）
        ElseIf IsDBNull(xlRange1) And IsDBNull(xlRange2) Then
            myres.AddResult(True)
        ElseIf IsDBNull(xlRange1) Or IsDBNull(xlRange2) Then
            myres.AddResult(False)
        Else

            '各パスはとびとびにしているので.

            'numberformat
            If (xlCompFlag And CompRangeStatuses.NumberFormat) <> 0 Then
                ' Each enabled flag adds one or more results, and a group whose bit is clear is
                ' skipped entirely. With CompRangeStatuses.Font alone, only the fonts' color, name
                ' and size are checked.
                myres.AddResult(CompStringProperty(xlRange1.NumberFormat, xlRange2.NumberFormat))
            End If

            'alignment
            If (xlCompFlag And CompRangeStatuses.Alignment) <> 0 Then
                ' Alignment constants are compared as integers through CompIntegerProperty, which
                ' also settles the case of mixed values across the range.
                myres.AddResult(CompIntegerProperty(xlRange1.HorizontalAlignment, xlRange2.HorizontalAlignment))
                myres.AddResult(CompIntegerProperty(xlRange1.VerticalAlignment, xlRange2.VerticalAlignment))
            End If

            'font
            If (xlCompFlag And CompRangeStatuses.Font) <> 0 Then
                myres.AddResult(CompFont(xlRange1.Font, xlRange2.Font))
            End If

            'border
            If (xlCompFlag And CompRangeStatuses.Border) <> 0 Then
                ' CompBorders checks the collection-wide style and color, then each of eight
                ' individual edges, diagonals and inside lines.
                myres.AddResult(CompBorders(xlRange1.Borders, xlRange2.Borders))
            End If

            'interior
            If (xlCompFlag And CompRangeStatuses.Interior) <> 0 Then
                ' Interior color is compared as a Double, and pattern and pattern color as
                ' integers. Each of the three records its own result.
                myres.AddResult(CompDoubleProperty(xlRange1.Interior.Color, xlRange2.Interior.Color))
                myres.AddResult(CompIntegerProperty(xlRange1.Interior.Pattern, xlRange2.Interior.Pattern))
                myres.AddResult(CompIntegerProperty(xlRange1.Interior.PatternColor, xlRange2.Interior.PatternColor))
            End If

            'locked
            If (xlCompFlag And CompRangeStatuses.Lock) <> 0 Then
                myres.AddResult(CompBooleanProperty(xlRange1.Locked, xlRange2.Locked))
            End If

        End If

        ' The answer is whatever clsResult.IsRight makes of all the results recorded above.
        Return myres.IsRight

    End Function

    ''' <summary>
    ''' Boolean型の比較
    ''' </summary>
    ''' <param name="object1"></param>
    ''' <param name="object2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CompBooleanProperty(ByVal object1 As Object, ByVal object2 As Object) As Boolean

        ' Excel returns DBNull for a property whose value differs across the cells of a range. So
        ' two mixed ranges count as equal here, and a mixed range and a uniform one count as
        ' different; Nothing is handled the same way.
        Dim myres As New clsResult

        'nothingだったら
        If IsNothing(object1) And IsNothing(object2) Then
            myres.AddResult(True)
        ElseIf IsNothing(object1) Or IsNothing(object2) Then
            myres.AddResult(False)
            'DBNullだったら
        ElseIf IsDBNull(object1) And IsDBNull(object2) Then
            myres.AddResult(True)
        ElseIf IsDBNull(object1) Or IsDBNull(object2) Then
            myres.AddResult(False)
        Else

            ' CBool accepts Boolean values and numbers. A string that does not spell a Boolean
            ' throws, and the exception leaves the method.
            myres.AddResult(CBool(object1) = CBool(object2))

        End If

        Return myres.IsRight

    End Function


    ''' <summary>
    ''' 整数型の比較
    ''' </summary>
    ''' <param name="object1"></param>
    ''' <param name="object2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CompIntegerProperty(ByVal object1 As Object, ByVal object2 As Object) As Boolean

        Dim myres As New clsResult

        'nothingだったら
        If IsNothing(object1) And IsNothing(object2) Then
            myres.AddResult(True)
        ElseIf IsNothing(object1) Or IsNothing(object2) Then
            myres.AddResult(False)
            'DBNullだったら
        ElseIf IsDBNull(object1) And IsDBNull(object2) Then
            myres.AddResult(True)
        ElseIf IsDBNull(object1) Or IsDBNull(object2) Then
            myres.AddResult(False)
        Else

            ' CInt rounds halves to the nearest even integer, so 2.5 and 2 both become 2 and
            ' compare equal. Values beyond the Integer range throw.
            myres.AddResult(CInt(object1) = CInt(object2))

        End If

        Return myres.IsRight

    End Function

    ''' <summary>
    '''  浮動小数点型の比較
    ''' </summary>
    ''' <param name="object1"></param>
    ''' <param name="object2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CompDoubleProperty(ByVal object1 As Object, ByVal object2 As Object) As Boolean

        Dim myres As New clsResult

        'nothingだったら
        If IsNothing(object1) And IsNothing(object2) Then
            myres.AddResult(True)
        ElseIf IsNothing(object1) Or IsNothing(object2) Then
            myres.AddResult(False)
            'DBNullだったら
        ElseIf IsDBNull(object1) And IsDBNull(object2) Then
            myres.AddResult(True)
        ElseIf IsDBNull(object1) Or IsDBNull(object2) Then
            myres.AddResult(False)
        Else

            ' Equality is exact, with no tolerance, so 11 and 11.0000001 differ.
            myres.AddResult(CDbl(object1) = CDbl(object2))

        End If

        Return myres.IsRight

    End Function

    ''' <summary>
    ''' 文字列型の比較
    ''' </summary>
    ''' <param name="object1"></param>
    ''' <param name="object2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CompStringProperty(ByVal object1 As Object, ByVal object2 As Object) As Boolean

        Dim myres As New clsResult

        'nothingだったら
        If IsNothing(object1) And IsNothing(object2) Then
            myres.AddResult(True)
        ElseIf IsNothing(object1) Or IsNothing(object2) Then
            myres.AddResult(False)
            'DBNullだったら
        ElseIf IsDBNull(object1) And IsDBNull(object2) Then
            myres.AddResult(True)
        ElseIf IsDBNull(object1) Or IsDBNull(object2) Then
            myres.AddResult(False)
        Else

            ' Both sides go through CStr and Option Compare Text, so "General" matches "general"
            ' and a numeric 1 matches the text "1".
            myres.AddResult(CStr(object1) = CStr(object2))

        End If

        Return myres.IsRight

    End Function

    ''' <summary>
    ''' フォント比較
    ''' </summary>
    ''' <param name="object1"></param>
    ''' <param name="object2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CompFont(ByVal object1 As xl.Font, ByVal object2 As xl.Font) As Boolean

        Dim myres As New clsResult

        'nothingだったら
        If IsNothing(object1) And IsNothing(object2) Then
            myres.AddResult(True)
        ElseIf IsNothing(object1) Or IsNothing(object2) Then
            myres.AddResult(False)
            'DBNullだったら
        ElseIf IsDBNull(object1) And IsDBNull(object2) Then
            myres.AddResult(True)
        ElseIf IsDBNull(object1) Or IsDBNull(object2) Then
            myres.AddResult(False)
        Else

            ' Only color, name and size feed the result. Each goes through the matching scalar
            ' comparer, so a size that varies across the range arrives as DBNull and is settled
            ' there.
            myres.AddResult(CompDoubleProperty(object1.Color, object2.Color))
            myres.AddResult(CompStringProperty(object1.Name, object2.Name))
            myres.AddResult(CompDoubleProperty(object1.Size, object2.Size))

        End If

        Return myres.IsRight

    End Function

    ''' <summary>
    ''' 罫線比較
    ''' </summary>
    ''' <param name="object1"></param>
    ''' <param name="object2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CompBorders(ByVal object1 As xl.Borders, ByVal object2 As xl.Borders) As Boolean

        Dim myres As New clsResult

        'nothingだったら
        If IsNothing(object1) And IsNothing(object2) Then
            myres.AddResult(True)
        ElseIf IsNothing(object1) Or IsNothing(object2) Then
            myres.AddResult(False)
            'DBNullだったら
        ElseIf IsDBNull(object1) And IsDBNull(object2) Then
            myres.AddResult(True)
        ElseIf IsDBNull(object1) Or IsDBNull(object2) Then
            myres.AddResult(False)
        Else

            ' The collection-wide LineStyle and Color come back as DBNull when the edges differ
            ' from each other, and that matches another DBNull. The eight Item lookups then
            ' compare every edge, both diagonals and both inside lines one by one.
            myres.AddResult(CompIntegerProperty(object1.LineStyle, object2.LineStyle))
            myres.AddResult(CompDoubleProperty(object1.Color, object2.Color))

            myres.AddResult(CompBorder(object1.Item(xl.XlBordersIndex.xlEdgeTop),
                                       object2.Item(xl.XlBordersIndex.xlEdgeTop)))
            myres.AddResult(CompBorder(object1.Item(xl.XlBordersIndex.xlDiagonalDown),
                                       object2.Item(xl.XlBordersIndex.xlDiagonalDown)))
            myres.AddResult(CompBorder(object1.Item(xl.XlBordersIndex.xlDiagonalUp),
                                       object2.Item(xl.XlBordersIndex.xlDiagonalUp)))
            myres.AddResult(CompBorder(object1.Item(xl.XlBordersIndex.xlEdgeBottom),
                                       object2.Item(xl.XlBordersIndex.xlEdgeBottom)))
            myres.AddResult(CompBorder(object1.Item(xl.XlBordersIndex.xlEdgeLeft),
                                       object2.Item(xl.XlBordersIndex.xlEdgeLeft)))
            myres.AddResult(CompBorder(object1.Item(xl.XlBordersIndex.xlEdgeRight),
                                       object2.Item(xl.XlBordersIndex.xlEdgeRight)))
            myres.AddResult(CompBorder(object1.Item(xl.XlBordersIndex.xlInsideHorizontal),
                                       object2.Item(xl.XlBordersIndex.xlInsideHorizontal)))
            myres.AddResult(CompBorder(object1.Item(xl.XlBordersIndex.xlInsideVertical),
                                       object2.Item(xl.XlBordersIndex.xlInsideVertical)))

        End If

        Return myres.IsRight

    End Function


    ''' <summary>
    ''' 罫線比較
    ''' </summary>
    ''' <param name="object1"></param>
    ''' <param name="object2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CompBorder(ByVal object1 As xl.Border, ByVal object2 As xl.Border) As Boolean

        Dim myres As New clsResult

        'nothingだったら
        If IsNothing(object1) And IsNothing(object2) Then
            myres.AddResult(True)
        ElseIf IsNothing(object1) Or IsNothing(object2) Then
            myres.AddResult(False)
            'DBNullだったら
        ElseIf IsDBNull(object1) And IsDBNull(object2) Then
            myres.AddResult(True)
        ElseIf IsDBNull(object1) Or IsDBNull(object2) Then
            myres.AddResult(False)
        Else

            ' Only style and color are compared, so two lines that differ only in weight are
            ' equal.
            myres.AddResult(CompIntegerProperty(object1.LineStyle, object2.LineStyle))
            myres.AddResult(CompDoubleProperty(object1.Color, object2.Color))

        End If

        Return myres.IsRight
    End Function

    ''' <summary>
    ''' 入力規則比較
    ''' </summary>
    ''' <param name="object1"></param>
    ''' <param name="object2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CompValidation(ByVal object1 As xl.Validation, ByVal object2 As xl.Validation) As Boolean

        Dim myres As New clsResult
        Dim isHasType1 As Boolean = False
        Dim isHasType2 As Boolean = False

        ' Reading Type throws when the range carries no validation rule, so this probe records
        ' whether a rule exists. A Nothing argument also throws here and is caught, and the
        ' Nothing branches below then decide.
        Try
            Dim val1 = object1.Type
            isHasType1 = True
        Catch ex As Exception
            isHasType1 = False
        End Try

        Try
            Dim val2 = object2.Type
            isHasType2 = True
        Catch ex As Exception
            isHasType2 = False
        End Try


        'nothingだったら
        If IsNothing(object1) And IsNothing(object2) Then
            myres.AddResult(True)
        ElseIf IsNothing(object1) Or IsNothing(object2) Then
            myres.AddResult(False)
            'DBNullだったら
        ElseIf IsDBNull(object1) And IsDBNull(object2) Then
            myres.AddResult(True)
        ElseIf IsDBNull(object1) Or IsDBNull(object2) Then
            myres.AddResult(False)
        ElseIf Not (isHasType1 Or isHasType2) Then
            ' Reached when neither side has a rule, which counts as a match. When only one side
            ' has a rule, the next branch records False.
            myres.AddResult(True)
        ElseIf Not (isHasType1 And isHasType2) Then
            'オブジェクトはあるけれどもタイプがない時
            myres.AddResult(False)
        Else

            ' Fifteen properties are compared pairwise. Text properties go through CStr, so under
            ' Option Compare Text, messages that differ only in case are equal.
            myres.AddResult(object1.AlertStyle = object2.AlertStyle)
            myres.AddResult(CStr(object1.ErrorMessage) = CStr(object2.ErrorMessage))
            myres.AddResult(CStr(object1.ErrorTitle) = CStr(object2.ErrorTitle))
            myres.AddResult(CStr(object1.Formula1) = CStr(object2.Formula1))
            myres.AddResult(CStr(object1.Formula2) = CStr(object2.Formula2))
            myres.AddResult(object1.IgnoreBlank = object2.IgnoreBlank)
            myres.AddResult(object1.IMEMode = object2.IMEMode)
            myres.AddResult(object1.InCellDropdown = object2.InCellDropdown)
            myres.AddResult(CStr(object1.InputMessage) = CStr(object2.InputMessage))
            myres.AddResult(CStr(object1.InputTitle) = CStr(object2.InputTitle))
            myres.AddResult(object1.Operator = object2.Operator)
            myres.AddResult(object1.ShowError = object2.ShowError)
            myres.AddResult(object1.ShowInput = object2.ShowInput)
            myres.AddResult(object1.Type = object2.Type)
            myres.AddResult(object1.Value = object2.Value)

        End If

        Return myres.IsRight

    End Function

    ''' <summary>
    ''' セルのコメント比較
    ''' </summary>
    ''' <param name="object1"></param>
    ''' <param name="object2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CompComment(ByVal object1 As String, ByVal object2 As String) As Boolean

        Dim result As Boolean

        '最初の「:」で分割．なければグラデーション名は無し
        Dim index As Integer = object1.IndexOf(":")
        ' Only object1 is split. For object1 "Name: hello" and object2 "hello ", the text after
        ' the first colon is trimmed to "hello" and handed to CompStr with the trimmed object2.
        ' Without a colon, the whole trimmed object1 is used. A Nothing object1 throws at IndexOf.
        If index < 0 Then
            result = CompStr(object1.Trim, object2.Trim)
        Else
            result = CompStr(object1.Substring(index + 1).Trim, object2.Trim)
        End If

        Return result

    End Function


    ''' <summary>
    ''' エクセルファイルをxmlに変換してdesktop/意見書/テンプレート　に保管する
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Function WriteExcelXML(ByRef app As xl.Application) As String

        Dim result As String = ""

        'エクセル問題の保存
        Try

            ' Alerts are turned off for the save and the previous setting is put back afterwards,
            ' so no dialog blocks the automation call.
            Dim tmpAlertsFlag As Boolean = app.DisplayAlerts
            app.DisplayAlerts = False
            app.ActiveWorkbook.Save() '上書き保存（毎回上書き保存するので指定ファイル名（filename）は無視）
            app.DisplayAlerts = tmpAlertsFlag

            '配置するフォルダ
            Dim studentWorkFolderPath As String = IO.Path.Combine(clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
            ' The workbook must be on the desktop under the study documents and study folders. The
            ' copy below builds its source path from that folder and the workbook name, not from
            ' the workbook's own full path.
            Dim desktopStudentWorkFolderPath As String =
                            IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), studentWorkFolderPath)

            ' The extraction folder sits next to the workbook and is named after it with a "__"
            ' prefix, such as "__Task1.xlsx". Its path is the return value and the input that
            ' GetSheetXmlPath and DeleteExcelXML expect.
            Dim temFolderPath As String = IO.Path.Combine(desktopStudentWorkFolderPath, "__" & app.ActiveWorkbook.Name)
            Dim tempFilePath As String = IO.Path.Combine(temFolderPath, "temp.zip")

            ' CreateDirectory does nothing when the folder already exists. The copy overwrites an
            ' older temp.zip and extraction overwrites older parts silently, so repeated calls
            ' refresh the same folder.
            My.Computer.FileSystem.CreateDirectory(temFolderPath)
            ''エクセルファイルをzipファイルにコピー

            My.Computer.FileSystem.CopyFile(IO.Path.Combine(desktopStudentWorkFolderPath, app.ActiveWorkbook.Name),
                                            tempFilePath, True)

            ' The workbook package is a zip archive whose entry names are decoded as Shift_JIS.
            ' temp.zip stays in the folder alongside the extracted parts.
            Using zipFile As ZipFile = ZipFile.Read(tempFilePath, New ReadOptions With {.Encoding = System.Text.Encoding.GetEncoding("shift_jis")})
                zipFile.ExtractExistingFile = ExtractExistingFileAction.OverwriteSilently
                zipFile.ExtractAll(temFolderPath)
            End Using

            result = temFolderPath

        Catch ex As Exception
            ' Any failure in saving, copying or extracting yields an empty string rather than an
            ' exception.
            result = ""
        End Try

        Return result

    End Function

    ''' <summary>
    ''' 中身のマクロも書き込まれているエクセルファイルを消す.
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Function DeleteExcelXML(ByVal filePath As String) As Boolean

        Try
            ' An empty path, as returned by a failed WriteExcelXML, or a missing folder does
            ' nothing and still reports True. clsMosBase.DeleteInnerFiles runs before the
            ' recursive delete. Any exception, including one from a Nothing path, returns False.
            If filePath.Length > 0 AndAlso Directory.Exists(filePath) Then
                clsMosBase.DeleteInnerFiles(filePath)
                Directory.Delete(filePath, True)
            End If
        Catch ex As Exception
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' 削除・プロパティがなければ.Nothingを返す
    ''' </summary>
    ''' <param name="oDocProps"></param>
    ''' <param name="propertyName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetDocumentPropertyValue(ByVal oDocProps As Object, ByVal propertyName As String) As String
        Dim strValue As String = Nothing
        Try
            ' Late binding through InvokeMember reads Item(propertyName) and then its Value,
            ' without referencing the collection's COM type. An unknown name throws, which the
            ' Catch turns into Nothing. A property with no value also gives Nothing; otherwise its
            ' ToString text is returned.
            Dim oProperty As Object = oDocProps.GetType().InvokeMember("Item", Reflection.BindingFlags.GetProperty, Nothing,
                                                                       oDocProps, New Object() {propertyName})
            Dim oValue As Object = oProperty.GetType().InvokeMember("Value", Reflection.BindingFlags.GetProperty, Nothing,
                                                                        oProperty, New Object() {})
            If oValue Is Nothing Then
                Return strValue
            End If
            strValue = oValue.ToString()
        Catch ex As Exception
            strValue = Nothing
        End Try

        Return strValue
    End Function

    ''' <summary>
    ''' 関数名と関数をいれてあげて.引数リストを返す.ダメなら.Nothingを返す
    ''' </summary>
    ''' <param name="formulaName"></param>
    ''' <param name="formulaString"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function getArgList(ByVal formulaName As String, ByVal formulaString As String) As String()
        Dim result As String() = Nothing

        Dim key As String = "=" & formulaName & "("

        ' Both tests use the first occurrence: the formula must start with "=", the name and "(",
        ' and its first ")" must be the last character. For "=SUM(A1,B1)" and "SUM", the text
        ' between is "A1,B1", giving {"A1","B1"}. A nested "=SUM(MAX(A1),B1)" returns Nothing,
        ' because its first ")" is not last. "=SUM()" gives one empty string. IndexOf is
        ' case-sensitive, so "=sum(" does not match "SUM".
        If formulaString.IndexOf(key) = 0 And formulaString.IndexOf(")") = formulaString.Length - 1 Then
            'format ok.
            result = formulaString.Substring(key.Length, formulaString.Length - key.Length - ")".Length).Split(","c)
        End If

        Return result

    End Function

    Public Shared Function isSameList(ByVal str1 As String(), ByVal str2 As String()) As Boolean
        ' Compares the arrays as multisets of trimmed strings: order is ignored, but each entry of
        ' str2 must consume a distinct equal entry of str1. {"A1","B1"} against {" B1","A1"} is
        ' True. {"A1","A1"} against {"A1"} leaves one entry over and is False.
        Dim myres As New clsResult

        'str1の要素のリストを作る
        Dim mList As List(Of String) = New List(Of String)
        For Each val As String In str1
            mList.Add(val.Trim)
        Next

        For Each val As String In str2
            val = val.Trim

            ' List.Contains and Remove use ordinary string equality. Unlike the = comparisons in
            ' this file, this match is case-sensitive, so "a1" does not consume "A1".
            If mList.Contains(val) Then
                mList.Remove(val)
            Else
                ' The first unmatched entry records False and ends the scan; the count check below
                ' still runs.
                myres.AddResult(False)
                Exit For
            End If

        Next

        myres.AddResult(mList.Count = 0)

        Return myres.IsRight

    End Function

    ''' <summary>
    ''' 与えられた名前と同じ名前のシート位置を返す
    ''' </summary>
    ''' <param name="findName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function findSheetNumber(ByVal findName As String) As Integer

        Dim result As Integer = -1

        ' Returns -1 when no workbook is active or no worksheet matches. Otherwise it returns the
        ' 1-based position in Sheets, which counts chart sheets too.
        If _Excel.App.ActiveWorkbook Is Nothing Then
            Return result
        End If

        For i = 1 To _Excel.App.ActiveWorkbook.Sheets.Count

            Try

                ' A chart sheet does not cast to a worksheet. The resulting exception is swallowed
                ' like the unreadable Type case, so only worksheets can match.
                Dim mySheet As xl._Worksheet = CType(_Excel.App.ActiveWorkbook.Sheets(i), xl._Worksheet)

                If mySheet.Type = xl.XlSheetType.xlWorksheet Then
                    ' Both names are converted to full width before comparing, and Option Compare
                    ' Text ignores case, so "Sheet1", "sheet1" and the full-width form all match.
                    ' The first match wins.
                    If StrConv(mySheet.Name, VbStrConv.Wide) = StrConv(findName, VbStrConv.Wide) Then
                        result = i
                        Exit For
                    End If
                End If

                '何故かtypeプロパティをとれない場合がある.スルー
            Catch ex As Exception

            End Try

        Next

        Return result

    End Function

    ''' <summary>
    ''' グラフのインデックスを返す (rev78 -238)
    ''' </summary>
    ''' <param name="findName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function findChartSheetNumber(ByVal findName As String) As Integer

        Dim result As Integer = -1

        ' An active workbook is required here. TypeName of a chart sheet is "Chart", and AndAlso
        ' keeps the cast to _Chart from running on other sheets. Names match as in
        ' findSheetNumber, and the result is the 1-based position among all sheets, or -1.
        For i = 1 To _Excel.App.ActiveWorkbook.Sheets.Count

            If TypeName(_Excel.App.ActiveWorkbook.Sheets(i)) = "Chart" AndAlso StrConv(
                        CType(_Excel.App.ActiveWorkbook.Sheets(i), xl._Chart).Name, VbStrConv.Wide) =
                        StrConv(findName, VbStrConv.Wide) Then
                result = i
                Exit For
            End If

        Next

        Return result

    End Function

    ''' <summary>
    ''' 展開済みのエクセルxmlフォルダから、指定シート名のシートxmlのパスを返す.なければ空文字
    ''' </summary>
    ''' <param name="excelXmlPath"></param>
    ''' <param name="sheetName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetSheetXmlPath(ByVal excelXmlPath As String, ByVal sheetName As String) As String

        Dim result As String = ""

        Try

            ' Works on a folder produced by WriteExcelXML. workbook.xml maps the sheet name to a
            ' relationship id, and xl/_rels/workbook.xml.rels maps that id to the part's Target.
            Dim xmlDoc As New XmlDocument
            Dim nameTable As XmlNameTable = xmlDoc.NameTable
            Dim nsManager As New XmlNamespaceManager(nameTable)
            clsXml.AddNamespace(nsManager)
            nsManager.AddNamespace("xl", "http://schemas.openxmlformats.org/spreadsheetml/2006/main")

            xmlDoc.LoadXml(My.Computer.FileSystem.ReadAllText(IO.Path.Combine(excelXmlPath, "xl", "workbook.xml")))

            ' sheetName is placed inside a single-quoted XPath literal, so a name containing an
            ' apostrophe makes the query invalid, the Catch runs and the result is empty. The
            ' match here is exact, unlike findSheetNumber.
            Dim sheetNode As XmlNode = xmlDoc.SelectSingleNode("/xl:workbook/xl:sheets/xl:sheet[@name='" & sheetName & "']",
                                                               nsManager)

            If Not IsNothing(sheetNode) Then

                ' The attribute is looked up by its qualified name as written in the file, so it
                ' is found only when the relationships namespace uses the r prefix.
                Dim idAttr As XmlAttribute = sheetNode.Attributes("r:id")
                Dim relNode As XmlNode = Nothing

                If Not IsNothing(idAttr) Then

                    ' The same XmlDocument is reloaded with the relationships file; idAttr still
                    ' holds the id read from the old content.
                    xmlDoc.LoadXml(My.Computer.FileSystem.ReadAllText(IO.Path.Combine(excelXmlPath, "xl", "_rels", "workbook.xml.rels")))

                    ' Selecting "/" yields the document node, whose children include the
                    ' Relationships element. Its Relationship children are matched on Id, and the
                    ' Exit For checks at each level stop all three loops at the first match.
                    For Each rootNode As XmlNode In xmlDoc.SelectNodes("/", nsManager)

                        For Each childNode As XmlNode In rootNode.ChildNodes

                            If childNode.Name = "Relationships" Then
                                For Each node As XmlNode In childNode.ChildNodes
                                    If node.Name = "Relationship" AndAlso node.Attributes("Id").Value = idAttr.Value Then
                                        relNode = node
                                        Exit For
                                    End If
                                Next
                            End If

                            If Not IsNothing(relNode) Then
                                Exit For
                            End If

                        Next

                        If Not IsNothing(relNode) Then
                            Exit For
                        End If

                    Next

                End If

                If Not IsNothing(relNode) Then
                    ' Target is returned as stored with its percent escapes decoded, e.g.
                    ' "worksheets/sheet1.xml", relative to the xl folder. A Relationship without
                    ' an Id or Target attribute throws and gives an empty result.
                    result = Uri.UnescapeDataString(relNode.Attributes("Target").Value)
                End If

            End If

        Catch ex As Exception
            result = ""
        End Try

        Return result

    End Function

    Public Overrides Sub SetMark(ByVal isTimeOut As Boolean)
        MyBase.SetMark(isTimeOut)
    End Sub

    Public Overrides Sub Save()
        ' Up to ten attempts. Any exception waits 100 ms and retries both the workbook save and
        ' the base save. The first attempt that completes leaves the loop, and after ten failures
        ' the method returns without reporting.
        For i1 As Integer = 0 To 9
            Try
                'ESCキー送信
                Call SendEsc()
                ' Esc goes first because Excel rejects automation calls while a cell is being
                ' edited.
                _Excel.App.ActiveWorkbook.Save()
                MyBase.Save()
            Catch ex As Exception
                System.Threading.Thread.Sleep(100)
                Continue For
            End Try
            Exit For
        Next
    End Sub

    Public Sub SendEsc()
        Try
            ' A zero window handle means there is no window to send to. Any error, including a
            ' failing Hwnd read, is ignored so that Save's retry loop continues.
            If _Excel.App.Hwnd <> 0 Then
                NativeMethods.ECISKUtilSendEsc(_Excel.App.Hwnd)
            End If
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Protected, so derived tasks share the holder that BeforeOpen fills and AfterClose writes
    ''' back.
    ''' </summary>
    Protected _EscDeveloperTools As New clsCommon.EscapeRegValue


    ''' <summary>
    ''' Empty hook for derived tasks to override.
    ''' </summary>
    Public Overridable Sub AfterProjectNext(Optional ByVal delFlag As Boolean = False)
    End Sub

    ''' <summary>
    ''' Application settings read in AfterOpen and written back in BeforeClose.
    ''' </summary>
    Private _AutoComplete As Boolean
    Private _EscEvaluateToError As Boolean

    ''' <summary>
    ''' File holders for the user's chart and theme folders, keyed by file path. _EscapeFolder fills
    ''' them in BeforeOpen and _RestoreFolder empties them in AfterClose.
    ''' </summary>
    Private _EscapeThemeColors As New Dictionary(Of String, clsOfficeQuest.EscapeFile)
    Private _EscapeThemeTemplate As New Dictionary(Of String, clsOfficeQuest.EscapeFile)
    Private _EscapeThemeFonts As New Dictionary(Of String, clsOfficeQuest.EscapeFile)
    Private _EscapeCharts As New Dictionary(Of String, clsOfficeQuest.EscapeFile)

    ''' <summary>
    ''' Registry holders for the error-checking, macro-security and VBA-access values, filled in
    ''' BeforeOpen and used in AfterClose.
    ''' </summary>
    Private _EscapeErrorCheck As New clsCommon.EscapeRegValue
    Private _EscapeMacroSecurity As New clsCommon.EscapeRegValue
    Private _EscapeVbaAccess As New clsCommon.EscapeRegValue
    ''' <summary>
    ''' Snapshot of the user's custom page margin defaults: taken and cleared in BeforeOpen, put
    ''' back in AfterClose.
    ''' </summary>
    Private _CustomMargin As New CustomMargin

    Public Overrides Sub BeforeOpen(Optional isRestore As Boolean = False)

        MyBase.BeforeOpen(isRestore)

        ' Order matters: each holder takes the current value before SetRegValue replaces it,
        ' otherwise AfterClose would write back the exam's value. VBAWarnings and DeveloperTools
        ' are only recorded here, not changed.
        _EscDeveloperTools.Escape(clsMos.OfficeOptionsKey, "DeveloperTools", RegistryValueKind.DWord)

        _EscapeErrorCheck.Escape(clsMos.OfficeErrorCheckingKey, "NumberAsText", RegistryValueKind.DWord)
        _EscapeMacroSecurity.Escape(clsMos.OfficeSecurityKey, "VBAWarnings", RegistryValueKind.DWord)
        _EscapeVbaAccess.Escape(clsMos.OfficeSecurityKey, "AccessVBOM", RegistryValueKind.DWord)

        clsCommon.SetRegValue(clsMos.OfficeErrorCheckingKey, "NumberAsText", True, RegistryValueKind.DWord)
        clsCommon.SetRegValue(clsMos.OfficeSecurityKey, "AccessVBOM", True, RegistryValueKind.DWord)

        ' With isClear True, the user's custom margins are removed from the registry while the
        ' task runs.
        _CustomMargin.Escape(True)

        ' The user's chart and theme templates are moved aside, so the exam's galleries show none.
        _EscapeFolder(_EscapeCharts, clsMos.GetTemplatesChartsFolderPath())
        _EscapeFolder(_EscapeThemeTemplate, clsMos.GetTemplatesDocumentThemesFolderPath())
        _EscapeFolder(_EscapeThemeColors, clsMos.GetDocumentThemesThemeColorsPath())
        _EscapeFolder(_EscapeThemeFonts, clsMos.GetDocumentThemesThemeFontsPath())

        ' Runs last. The toolbar methods below keep the user's and the exam's values apart.
        SetOfficeQuickAccessToolbarStyle()

    End Sub

    Private Shared Sub _EscapeFolder(ByVal escapes As Dictionary(Of String, clsOfficeQuest.EscapeFile), ByVal folder As String)
        ' A missing folder is skipped. Files that already carry the aside extension are left
        ' alone, so a leftover from an earlier run is not moved a second time. The indexer
        ' assignment replaces an entry for the same path instead of throwing as Add would.
        If Not IO.Directory.Exists(folder) Then Exit Sub
        For Each path As String In IO.Directory.GetFiles(folder)
            If path.EndsWith(clsOfficeQuest.EscapeFile.AsideExtension) Then Continue For
            Dim escape As New clsOfficeQuest.EscapeFile
            escape.Escape(path)
            escapes(path) = escape
        Next
    End Sub

    Private Shared Sub _RestoreFolder(ByVal escapes As Dictionary(Of String, clsOfficeQuest.EscapeFile))
        ' Every holder is restored and the dictionary is then cleared, so a second call does
        ' nothing.
        For Each escape As clsOfficeQuest.EscapeFile In escapes.Values
            escape.Restore()
        Next
        escapes.Clear()
    End Sub

    Public Overrides Sub AfterLoad(Optional isRestore As Boolean = False)

        ' The base is called without isRestore, so it receives its own default.
        MyBase.AfterLoad()

    End Sub

    Public Overrides Sub AfterOpen(Optional isRestore As Boolean = False)

        ' As in AfterLoad, isRestore is not passed on. The current settings are stored before
        ' being overridden, and BeforeClose writes exactly these stored values back. AfterOpen
        ' must therefore run first, or False is restored for both.
        MyBase.AfterOpen()

        'オープン後に保存する内容
        _AutoComplete = _Excel.App.EnableAutoComplete
        _Excel.App.EnableAutoComplete = False

        _EscEvaluateToError = _Excel.App.ErrorCheckingOptions.EvaluateToError
        _Excel.App.ErrorCheckingOptions.EvaluateToError = True

    End Sub

    Public Overrides Sub BeforeClose()

        ' Restores the values captured in AfterOpen before the base close logic runs.
        _Excel.App.EnableAutoComplete = _AutoComplete
        _Excel.App.ErrorCheckingOptions.EvaluateToError = _EscEvaluateToError

        MyBase.BeforeClose()

    End Sub

    Public Overrides Sub AfterClose()

        ' Each registry holder is written back through SetRegValue when set; otherwise the value
        ' is deleted.
        If Not IsNothing(_EscapeErrorCheck) Then
            clsCommon.SetRegValue(clsMos.OfficeErrorCheckingKey, "NumberAsText", _EscapeErrorCheck, RegistryValueKind.DWord)
        Else
            clsCommon.DeleteRegValue(clsMos.OfficeErrorCheckingKey, "NumberAsText")
        End If

        If Not IsNothing(_EscapeMacroSecurity) Then
            clsCommon.SetRegValue(clsMos.OfficeSecurityKey, "VBAWarnings", _EscapeMacroSecurity, RegistryValueKind.DWord)
        Else
            clsCommon.DeleteRegValue(clsMos.OfficeSecurityKey, "VBAWarnings")
        End If


        If Not IsNothing(_EscapeVbaAccess) Then
            clsCommon.SetRegValue(clsMos.OfficeSecurityKey, "AccessVBOM", _EscapeVbaAccess, RegistryValueKind.DWord)
        Else
            clsCommon.DeleteRegValue(clsMos.OfficeSecurityKey, "AccessVBOM")
        End If

        If Not IsNothing(_EscDeveloperTools) Then
            clsCommon.SetRegValue(clsMos.OfficeOptionsKey, "DeveloperTools", _EscDeveloperTools, RegistryValueKind.DWord)
        Else
            clsCommon.DeleteRegValue(clsMos.OfficeOptionsKey, "DeveloperTools")
        End If

        ' Margins, then the four template folders, are restored from the snapshots BeforeOpen
        ' took.
        _CustomMargin.Restore()

        _RestoreFolder(_EscapeCharts)
        _RestoreFolder(_EscapeThemeTemplate)
        _RestoreFolder(_EscapeThemeColors)
        _RestoreFolder(_EscapeThemeFonts)

        ' The first task to close finds the user's toolbar style still saved: it keeps the exam's
        ' style in the study folder, puts the user's back and deletes the user's files.
        Dim historyFolder As String = IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")
        Dim userFile As String = IO.Path.Combine(historyFolder, "user_regiq3.txt")
        Dim userFile2 As String = IO.Path.Combine(historyFolder, "user_regiq3-2.txt")
        ' Order matters. The exam's current registry values are saved to the study folder first,
        ' then the user's values are loaded from the backup files, and only then are those files
        ' deleted. The next SetOfficeQuickAccessToolbarStyle therefore takes a fresh user backup
        ' and reloads the exam style from the study folder.
        If IO.File.Exists(userFile) Then
            EvacuateTempQuickAccessToolbarStyle(IO.Path.Combine(StudyCurrentFolderPath, "regiq3.txt"), IO.Path.Combine(StudyCurrentFolderPath, "regiq3-2.txt"))
            ReadUserQuickAccessToolbarStyle(userFile, userFile2)
            DeleteUserQuickAccessToolbarStyle(userFile, userFile2)
        End If

        ' The base close logic runs last, after every Excel-specific value is back.
        MyBase.AfterClose()

    End Sub

    ''' <summary>
    ''' Holds the six custom margin values under the Office options key as a name-to-value snapshot
    ''' for the whole task.
    ''' </summary>
    Public Class CustomMargin
        Private ReadOnly _TmpRegKeyList As String() =
            {
                "CustomTopMargin", "CustomBottomMargin", "CustomLeftMargin", "CustomRightMargin",
                "CustomHeaderMargin", "CustomFooterMargin"
            }

        Private _TmpRegValueList As New Dictionary(Of String, Long)

        Public Sub Clear()

            _TmpRegValueList.Clear()

        End Sub

        Public Sub Escape(Optional isClear As Boolean = True)

            ' A missing options key (Excel never started) holds no margins: the snapshot stays empty.
            Dim regKey As RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey(clsMos.OfficeOptionsKey, True)

            ' The snapshot is emptied before the key check, so a failed open leaves no stale
            ' values from an earlier Escape for Restore to write.
            _TmpRegValueList.Clear()
            If IsNothing(regKey) Then Exit Sub

            For Each key As String In _TmpRegKeyList

                Dim regValue As Object = regKey.GetValue(key)

                If Not IsNothing(regValue) Then
                    ' The stored value is converted to Long. With isClear, each captured value is
                    ' deleted right after being saved, while a value that was absent is neither
                    ' stored nor deleted.
                    _TmpRegValueList.Add(key, CType(regValue, Long))
                    'クリア指定があれば削除する
                    If isClear Then
                        regKey.DeleteValue(key)
                    End If
                End If

            Next

            regKey.Close()

        End Sub

        Public Sub Restore()

            Dim regKey As RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey(clsMos.OfficeOptionsKey, True)
            ' Without the options key, nothing is restored or deleted.
            If IsNothing(regKey) Then Exit Sub

            For Each key As String In _TmpRegKeyList

                Dim savedValue As Long

                ' Writes every saved value back as a DWord, and deletes any of the six that exist
                ' now but were absent at Escape, so margins set during the task disappear. The
                ' snapshot is not cleared, so a second Restore writes the same values again.
                If _TmpRegValueList.TryGetValue(key, savedValue) Then
                    'ちゃんと退避リストに存在してた → 保存していたもの復元
                    regKey.SetValue(key, savedValue, RegistryValueKind.DWord)
                Else
                    'あるべきキーが存在してなかった場合は削除
                    If Not IsNothing(regKey.GetValue(key)) Then
                        regKey.DeleteValue(key)
                    End If
                End If

            Next

            regKey.Close()

        End Sub

    End Class

    Protected Function GetBackupTime() As String
        ' Prefers fomExam.timeStr and falls back to the form's timeStr when it is Nothing.
        If fomExam.timeStr Is Nothing Then
            Return _Form.timeStr
        Else
            Return fomExam.timeStr
        End If
    End Function

    '''<summary>  (rev86-251)      'Excel2013のクイックアクセスツールバーの表示非表示の変更を設定・解除</summary>
    Public Sub SetOfficeQuickAccessToolbarStyle()
        '一時退避先
        Dim tmpExamFileDir = System.IO.Path.Combine(
                                            Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory),
                                            clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
        '履歴退避先（ユーザー設定を保存または復元先）
        Dim historyFolderPath = System.IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")

        Dim tmpExamFileName As String = "regiq3.txt"
        Dim tmpExamFileName2 As String = "regiq3-2.txt"
        Dim userFileName As String = "user_regiq3.txt"
        Dim userFileName2 As String = "user_regiq3-2.txt"
        Dim tmpExamFileFullName As String = ""
        Dim tmpExamFileFullName2 As String = ""
        Dim userFileFullName As String = ""
        Dim userFileFullName2 As String = ""

        'ユーザーの一時退避ファイルが既にあるかどうか
        Dim existUserSettingsTemp = False


        ' Both keys are fixed under the Office 16.0 hive of the current user's registry settings.
        Dim quickAccessToolbarStyleKey As String = "SOFTWARE\Microsoft\Office\16.0\Common\Toolbars\Excel"
        Dim quickAccessToolbarStyleKey2 As String = "SOFTWARE\Microsoft\Office\16.0\Common"

        '現在のレジストリキーの値取得
        Dim regValue As Object = clsCommon.GetRegValue(quickAccessToolbarStyleKey, "QuickAccessToolbarStyle")
        Dim regValue2 As Object = clsCommon.GetRegValue(quickAccessToolbarStyleKey2, "EnableComingSoon")

        ' While the exam runs, the user's backup lives in the history backup folder. Once ExamEnd
        ' is set it goes to the study folder instead, and the exam's own style files are in the
        ' study folder in both cases.
        If Not fomExam.ExamEnd Then
            tmpExamFileFullName = System.IO.Path.Combine(tmpExamFileDir, tmpExamFileName)
            userFileFullName = System.IO.Path.Combine(historyFolderPath, userFileName)
            tmpExamFileFullName2 = System.IO.Path.Combine(tmpExamFileDir, tmpExamFileName2)
            userFileFullName2 = System.IO.Path.Combine(historyFolderPath, userFileName2)
        Else
            tmpExamFileFullName = System.IO.Path.Combine(tmpExamFileDir, tmpExamFileName)
            userFileFullName = System.IO.Path.Combine(tmpExamFileDir, userFileName)
            tmpExamFileFullName2 = System.IO.Path.Combine(tmpExamFileDir, tmpExamFileName2)
            userFileFullName2 = System.IO.Path.Combine(tmpExamFileDir, userFileName2)
        End If

        'ユーザー設定の一時退避ファイルの存在確認
        If Not System.IO.File.Exists(userFileFullName) Then
            '無ければ作成する
            System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(userFileFullName))
            ' The backup is taken only while none exists. The first call records the user's real
            ' values, and later calls, which find exam values in the registry, leave it alone.
            EvacuateUserQuickAccessToolbarStyle(userFileFullName, userFileFullName2)
        Else
            '既にユーザー設定の一時退避ファイルが作成済みの場合はレジストリ読込時に表示・非表示をしているためまずい
            'レジストリへのキー作成には管理者権限が必要なため（設定してある場合はこの限りでない）
            'OfficeのExcelを起動して「Excelのオプション」からクイックアクセスツールバーをリボンの下にするかどうかを変更中
            existUserSettingsTemp = True
        End If

        ' A saved exam style from an earlier task takes precedence and is loaded into the registry
        ' as it is.
        If System.IO.File.Exists(tmpExamFileFullName) Then
            'ファイルが存在したとき
            '読込中
            ReadTempQuickAccessToolbarStyle(tmpExamFileFullName, tmpExamFileFullName2)
        Else
            '（新規作成時）一時退避ファイルが無い場合はユーザーの設定からレジストリへの書き込み不要
            '2重起動時にあらかじめ起動しているExcelを終了してしまうとレジストリが書き込まれてしまうため存在フラグが試験一時退避フォルダが無い場合は書き込まない
            '既にユーザー設定の一時退避ファイルが作成済みの場合修正せずに読込処理をif節で行っているため問題なし
            If Not existUserSettingsTemp Then
                '01 ⇒ 5（Excel2013はこれでなければ出力されない）
                ' The current value's hex digits are passed on as a decimal-looking number: 16 (0x10)
                ' gives 10, so 0x510 is written. A missing value gives 0. A hex digit a-f fails the
                ' CInt.
                Dim regValue1Hex As Integer = CInt(CLng(regValue).ToString("x"))
                ' Reached only on first setup, with no exam file and no earlier user backup: the
                ' feature values are written and a toolbar style derived from the user's current
                ' value is set.
                EnableComingSoonActive()
                SetOfficeQuickAccessToolbarHidden(regValue1Hex)     'レジストリを登録..通常ユーザーなので無理。予め設定しておいてもらう情報科作業
            End If
        End If

    End Sub
    Public Sub EnableComingSoonActive()
        ' Writes one DWord and three string overrides unconditionally. Of these four, only
        ' EnableComingSoon is captured in the backup files and written back in AfterClose.
        clsCommon.SetRegValue("SOFTWARE\Microsoft\Office\16.0\Common", "EnableComingSoon", 1, RegistryValueKind.DWord)
        clsCommon.SetRegValue("SOFTWARE\Microsoft\Office\16.0\Common\ExperimentConfigs\ExternalFeatureOverrides\excel",
                                                            "Microsoft.Office.UXPlatform.FluentSVRefresh", "true", RegistryValueKind.String)
        clsCommon.SetRegValue("SOFTWARE\Microsoft\Office\16.0\Common\ExperimentConfigs\ExternalFeatureOverrides\excel",
                                                            "Microsoft.Office.UXPlatform.FluentSVRibbonOptionsMenu", "true", RegistryValueKind.String)
        clsCommon.SetRegValue("SOFTWARE\Microsoft\Office\16.0\Common\ExperimentConfigs\ExternalFeatureOverrides\excel",
                                                            "Microsoft.Office.UXPlatform.RibbonTouchOptimization", "true", RegistryValueKind.String)
    End Sub
    Public Sub SetOfficeQuickAccessToolbarHidden(ByVal num As Integer)
        Dim quickAccessToolbarStyleKey As String = "SOFTWARE\Microsoft\Office\16.0\Common\Toolbars\Excel"
        Dim length As Integer
        ' The decimal digits of num are treated as hex digits, and the width is at least three.
        ' Reading num from the right, the third digit is replaced by 5 and missing positions are
        ' padded with 0: num 0 gives "500", and num 1234 gives "1534".
        If CStr(num).Length < 3 Then
            length = 3
        Else
            length = CStr(num).Length
        End If
        Dim hexStr As String = ""
        For i As Integer = 1 To length
            If i = 3 Then
                hexStr = "5" & hexStr
            ElseIf CStr(num).Length < i Then
                hexStr = "0" & hexStr
            Else
                hexStr = CStr(num).Substring(CStr(num).Length - i, 1) & hexStr
            End If
        Next
        ' ToInt32 reads hexStr as base 16. The result is handed on as decimal text, not as a
        ' number.
        Dim dec As String = System.Convert.ToString(System.Convert.ToInt32(hexStr, 16), 10)
        ' For num 0 the text is "1280". clsCommon.SetRegValue receives it as a string together
        ' with the DWord kind.
        clsCommon.SetRegValue(quickAccessToolbarStyleKey, "QuickAccessToolbarStyle", dec, RegistryValueKind.DWord)
    End Sub

    '試験動作確認終了時に作成された一時処理ファイルをユーザー設定に書き込む必要があるかどうかファイル確認 レジストリは復元済みとなる（削除前に使用）
    Public Sub EvacuateTempQuickAccessToolbarStyle(ByVal tmpExamFileFullNameReg As String, ByVal tmpExamFileFullNameReg2 As String)
        'ファイル書き込み
        Dim quickAccessToolbarStyleKey As String = "SOFTWARE\Microsoft\Office\16.0\Common\Toolbars\Excel"
        Dim quickAccessToolbarStyleKey2 As String = "SOFTWARE\Microsoft\Office\16.0\Common"
        ' Overwrites the study-folder files with the current registry values, which belong to the
        ' exam when AfterClose calls this. Each value is written as decimal text; a missing value
        ' becomes 0, because Nothing converts to Long as 0.
        Dim tmp As New System.IO.StreamWriter(tmpExamFileFullNameReg, False, System.Text.Encoding.GetEncoding("shift_jis"))
        Dim regValue1 As Object = clsCommon.GetRegValue(quickAccessToolbarStyleKey, "QuickAccessToolbarStyle")
        tmp.Write(CType(regValue1, Long))
        tmp.Close()
        Dim tmp2 As New System.IO.StreamWriter(tmpExamFileFullNameReg2, False, System.Text.Encoding.GetEncoding("shift_jis"))
        Dim regValue2 As Object = clsCommon.GetRegValue(quickAccessToolbarStyleKey2, "EnableComingSoon")
        tmp2.Write(CType(regValue2, Long))
        tmp2.Close()
    End Sub

    'ユーザー設定をファイル出力
    Public Sub EvacuateUserQuickAccessToolbarStyle(ByVal userFileFullNameReg As String, ByVal userFileFullNameReg2 As String)
        Dim quickAccessToolbarStyleKey As String = "SOFTWARE\Microsoft\Office\16.0\Common\Toolbars\Excel"
        Dim quickAccessToolbarStyleKey2 As String = "SOFTWARE\Microsoft\Office\16.0\Common"
        ' The values read are the user's when no backup exists yet, which is the only case in
        ' which SetOfficeQuickAccessToolbarStyle calls this.
        Dim regValue As Object = clsCommon.GetRegValue(quickAccessToolbarStyleKey, "QuickAccessToolbarStyle")
        Dim regValue2 As Object = clsCommon.GetRegValue(quickAccessToolbarStyleKey2, "EnableComingSoon")

        ' Both files are written (overwritten), and a missing registry value leaves its file empty,
        ' so the backup exists after the first call and is not taken again from the exam's values.
        Dim tmpUser As New System.IO.StreamWriter(userFileFullNameReg, False, System.Text.Encoding.GetEncoding("shift_jis"))
        If Not IsNothing(regValue) Then tmpUser.Write(CType(regValue, Long))
        tmpUser.Close()

        Dim tmpUser2 As New System.IO.StreamWriter(userFileFullNameReg2, False, System.Text.Encoding.GetEncoding("shift_jis"))
        If Not IsNothing(regValue2) Then tmpUser2.Write(CType(regValue2, Long))
        tmpUser2.Close()

    End Sub

    Private Sub ReadTempQuickAccessToolbarStyle(ByVal tmpExamFileFullNameReg As String, ByVal tmpExamFileFullNameReg2 As String)
        'ファイル読み込み

        Dim quickAccessToolbarStyleKey As String = "SOFTWARE\Microsoft\Office\16.0\Common\Toolbars\Excel"
        Dim quickAccessToolbarStyleKey2 As String = "SOFTWARE\Microsoft\Office\16.0\Common"
        ' Loads both exam files written by EvacuateTempQuickAccessToolbarStyle and passes their
        ' text to clsCommon.SetRegValue with the DWord kind. Both files must exist: a missing
        ' second file throws after the first value has been set.
        Dim tmp As New System.IO.StreamReader(tmpExamFileFullNameReg, System.Text.Encoding.GetEncoding("shift_jis"))
        Dim regValue As String = tmp.ReadToEnd()
        tmp.Close()
        clsCommon.SetRegValue(quickAccessToolbarStyleKey, "QuickAccessToolbarStyle", regValue, RegistryValueKind.DWord)
        Dim tmp2 As New System.IO.StreamReader(tmpExamFileFullNameReg2, System.Text.Encoding.GetEncoding("shift_jis"))
        Dim regValue2 As String = tmp2.ReadToEnd()
        tmp2.Close()
        clsCommon.SetRegValue(quickAccessToolbarStyleKey2, "EnableComingSoon", regValue2, RegistryValueKind.DWord)
    End Sub
    Public Sub ReadUserQuickAccessToolbarStyle(ByVal userFileFullNameReg As String, ByVal userFileFullNameReg2 As String)
        'ファイル読み込み

        Dim quickAccessToolbarStyleKey As String = "SOFTWARE\Microsoft\Office\16.0\Common\Toolbars\Excel"
        Dim quickAccessToolbarStyleKey2 As String = "SOFTWARE\Microsoft\Office\16.0\Common"
        Dim tmp As New System.IO.StreamReader(userFileFullNameReg, System.Text.Encoding.GetEncoding("shift_jis"))
        Dim regValue As String = tmp.ReadToEnd()
        tmp.Close()
        ' Same ordering as the exam files. Both user files must exist, or the call throws after
        ' the first value is set. An empty file stands for a value that was absent: it is deleted.
        _SetOrDeleteRegValue(quickAccessToolbarStyleKey, "QuickAccessToolbarStyle", regValue)
        Dim tmp2 As New System.IO.StreamReader(userFileFullNameReg2, System.Text.Encoding.GetEncoding("shift_jis"))
        Dim regValue2 As String = tmp2.ReadToEnd()
        tmp2.Close()
        _SetOrDeleteRegValue(quickAccessToolbarStyleKey2, "EnableComingSoon", regValue2)
    End Sub
    Private Shared Sub _SetOrDeleteRegValue(ByVal key As String, ByVal name As String, ByVal value As String)
        ' An empty file is the marker EvacuateUserQuickAccessToolbarStyle leaves for an absent
        ' value, so the value is deleted instead of written. A Nothing value also compares equal
        ' to "".
        If value = "" Then
            clsCommon.DeleteRegValue(key, name)
        Else
            clsCommon.SetRegValue(key, name, value, RegistryValueKind.DWord)
        End If
    End Sub
    ''' <summary>
    ''' Removes the exam's style files. Each is checked separately, so a missing first file does not
    ''' stop the second.
    ''' </summary>
    Public Sub DeleteTempQuickAccessToolbarStyle(ByVal tmpExamFileFullNameReg As String, ByVal tmpExamFileFullNameReg2 As String)
        '一時処理ファイル削除
        If System.IO.File.Exists(tmpExamFileFullNameReg) Then
            System.IO.File.Delete(tmpExamFileFullNameReg)
        End If
        If System.IO.File.Exists(tmpExamFileFullNameReg2) Then
            System.IO.File.Delete(tmpExamFileFullNameReg2)
        End If

    End Sub
    ''' <summary>
    ''' Removes the user backup so that the next SetOfficeQuickAccessToolbarStyle takes a fresh one.
    ''' AfterClose calls this only after the values have been loaded back.
    ''' </summary>
    Public Sub DeleteUserQuickAccessToolbarStyle(ByVal filenameReg As String, ByVal filenameReg2 As String)
        'ユーザー退避ファイル削除
        If System.IO.File.Exists(filenameReg) Then
            System.IO.File.Delete(filenameReg)
        End If
        If System.IO.File.Exists(filenameReg2) Then
            System.IO.File.Delete(filenameReg2)
        End If
    End Sub

End Class
