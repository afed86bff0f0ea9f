' Q4Base prepares and tears down the environment for this task group, and Q4_01 and Q4_02 grade
' the charts and sparklines on the sheet that findSheetNumber finds. Before a project, the base
' creates a backup folder named by GetBackupTime and sets the NumberAsText error-checking option
' both in the running Excel and in the registry. It calls Escape on the InternetExplorerTypedURLs
' helper before opening and Restore after closing, so those two hooks work as a pair. Q4_02
' combines interop reads with XML taken from the workbook written out by WriteExcelXML, and
' deletes that folder in Finally.
Option Compare Text

Imports log4net
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop

Public Class Q4Base
    Inherits clsExcelQuest

    Private _fomStartMenu As fomStartMenu = fomStartMenu
    Dim _TmpInternetExplorerTypedUrls As New clsOfficeQuest.InternetExplorerTypedURLs

#Disable Warning IDE1006
    Public Sub New()
#Enable Warning IDE1006

    End Sub

    Public Overrides Sub BeforeProject(isTask As Boolean)
        ' The folder sits under the history path as settingBackup plus the GetBackupTime value,
        ' and it is created only when missing.
        Dim backupFolder As String = IO.Path.Combine(clsMosBase.GetHistoryFolderPath, "settingBackup", GetBackupTime)
        If Not IO.Directory.Exists(backupFolder) Then
            IO.Directory.CreateDirectory(backupFolder)
        End If

        ' 「数式エラーチェック」の数値の文字列チェックを無効にする 20品目
        _Excel.App.ErrorCheckingOptions.NumberAsText = True

        ' The same option is written as a DWord under OfficeErrorCheckingKey, so the value is
        ' stored in the registry as well as applied to the running Excel.
        clsCommon.SetRegValue(clsMos.OfficeErrorCheckingKey, "NumberAsText", True, Microsoft.Win32.RegistryValueKind.DWord)
    End Sub

    ''' <summary>
    ''' Errors from the base open step are swallowed, so the Escape call below still runs and
    ''' AfterClose has something to Restore.
    ''' </summary>
    Public Overrides Sub BeforeOpen(Optional isRestore As Boolean = False)
        Try
            MyBase.BeforeOpen(isRestore)
        Catch ex As Exception

        End Try

        _TmpInternetExplorerTypedUrls.Escape(True) '履歴の一時退避と削除

    End Sub


    ''' <summary>
    ''' Restore runs after the base close, so what BeforeOpen set aside comes back once the task
    ''' ends.
    ''' </summary>
    Public Overrides Sub AfterClose()
        MyBase.AfterClose()

        _TmpInternetExplorerTypedUrls.Restore()

    End Sub

End Class


Public Class Q4_01
    Inherits Q4Base
    Dim logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean

        Dim result As New clsResult
        Try
            logger.Info("QE01")

            Dim sheetNum = findSheetNumber("集計") 'シートインデックス取得
            If sheetNum > 0 Then
                Dim sheet As Excel._Worksheet = _Excel.App.ActiveWorkbook.Sheets(sheetNum)

                ' Every chart shape found must carry ChartStyle 342. Shapes that are not charts
                ' add nothing, and a sheet with no shapes at all records False.
                If sheet.Shapes.Count > 0 Then '図があるか判定

                    For shapeIndex = 1 To sheet.Shapes.Count
                        If sheet.Shapes.Item(shapeIndex).Type = MsoShapeType.msoChart Then '該当図の種類を判定
                            Dim oleObj As Excel.ChartObject = sheet.Shapes.Item(shapeIndex).OLEFormat.Object

                            Dim chart As Excel.Chart = oleObj.Chart

                            result.AddResult(CInt(chart.ChartStyle) = 342) '3D円グラフスタイルが適用されているか

                        End If

                    Next shapeIndex
                Else
                    result.AddResult(False)
                End If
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

Public Class Q4_02
    Inherits Q4Base
    Dim logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean

        Dim result As New clsResult
        Dim xml As String = ""

        Try
            logger.Info("QE01")

            Dim sheetNum = findSheetNumber("集計") 'シートインデックス取得

            If sheetNum > 0 Then
                Dim book As Excel.Workbook = _Excel.App.ActiveWorkbook  'ブック
                Dim sheet As Excel._Worksheet = book.Sheets(sheetNum)
                ' SparklineGroups(1) is the first sparkline group touching P4:P9; if there is
                ' none, the call fails and the Catch records False.
                Dim sparkline = sheet.Range("P4:P9").SparklineGroups(1) 'スパークライン取得

                Dim xmlNameSpaceManager As System.Xml.XmlNamespaceManager
                Dim xmlDoc As New System.Xml.XmlDocument
                Dim xmlNTable As System.Xml.XmlNameTable = xmlDoc.NameTable
                xmlNameSpaceManager = New System.Xml.XmlNamespaceManager(xmlNTable) '名前テーブルを
                clsXml.AddNamespace(xmlNameSpaceManager)

                ' WriteExcelXML returns a folder that holds the workbook's XML parts. An empty
                ' path returns False at once, and Finally still runs DeleteExcelXML.
                xml = WriteExcelXML(_Excel.App)
                If xml.Length <= 0 Then Return False

                If Not IsNothing(sparkline) Then
                    '2.データ範囲（$P$4:$P$9）
                    result.AddResult(sparkline.Location.Address = "$P$4:$P$9")
                    '3.データソース範囲（C4:N9）
                    result.AddResult(sparkline.SourceData = "C4:N9")
                    '4.折れ線グラフ
                    result.AddResult(sparkline.Type = Excel.XlSparkType.xlSparkLine)

                    ' The part sheetN.xml of 集計's position is read.
                    xmlDoc.LoadXml(My.Computer.FileSystem.ReadAllText(IO.Path.Combine(xml, "xl", "worksheets", "sheet" & sheetNum & ".xml")))
                    ' The part read above is chosen by sheet index, so sheetNum 2 reads
                    ' xl/worksheets/sheet2.xml. GetElementsByTagName matches the literal prefixed
                    ' names, so the elements must carry the x14 prefix.
                    Dim Root As System.Xml.XmlElement = xmlDoc.DocumentElement
                    ' For each color element, the checks compare only the value of the first
                    ' attribute on the first matching element, so the attribute order in the XML
                    ' decides what is tested.
                    Dim elist1 As System.Xml.XmlNodeList = Root.GetElementsByTagName("x14:colorSeries")
                    Dim elist2 As System.Xml.XmlNodeList = Root.GetElementsByTagName("x14:colorNegative")
                    Dim elist3 As System.Xml.XmlNodeList = Root.GetElementsByTagName("x14:colorAxis")
                    Dim elist4 As System.Xml.XmlNodeList = Root.GetElementsByTagName("x14:colorMarkers")
                    Dim elist5 As System.Xml.XmlNodeList = Root.GetElementsByTagName("x14:sparklineGroup")

                    '5.スパークラインの色：青、アクセント1
                    result.AddResult(elist1.Item(0).Attributes(0).ChildNodes(0).InnerText = "5")
                    '6.負の値のスパークラインの色：薄い緑、アクセント2
                    result.AddResult(elist2.Item(0).Attributes(0).ChildNodes(0).InnerText = "6")
                    '7.横軸の色：黒、テキスト1
                    result.AddResult(elist3.Item(0).Attributes(0).ChildNodes(0).InnerText = "FF000000")
                    '8.マーカーの色：青、アクセント1
                    result.AddResult(elist4.Item(0).Attributes(0).ChildNodes(0).InnerText = "5")
                    '9.マーカー：高い値、低い値, 負の値
                    result.AddResult(elist5.Item(0).Attributes(1).Name = "markers")
                    ' The second attribute of the first sparklineGroup must be markers set to 1,
                    ' and exactly three attributes in total are accepted.
                    result.AddResult(elist5.Item(0).Attributes(1).ChildNodes(0).InnerText = "1")
                    '10.分析ウィンドウ以外の設定が適用されていないか
                    result.AddResult(elist5.Item(0).Attributes.Count = 3)
                Else
                    result.AddResult(False) 'シートが存在しない
                End If
            Else
                result.AddResult(False) 'シートが存在しない
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        Finally

            DeleteExcelXML(xml) 'ZIP形式で作成した場合展開したフォルダを削除する
        End Try
        logger.Info("QE02")
        Return result.IsRight
    End Function
End Class
