' Collects the constants and helpers that adapt the exam program to Excel: display names, folder
' names, registry key paths, XML namespace prefixes and random question selection patterns, all as
' shared read-only fields on a subclass of clsMosBase. Its few methods either start a separate
' Excel instance through COM to read or change one command bar's visibility and then quit it, or
' build paths to the current user's Office template folders.
Option Strict On
Option Explicit On
Imports System.Drawing

''' <summary>
''' ReadOnly fixes only which object each field refers to; the contents of the arrays, lists and
''' dictionaries behind OfficeProductName, StandardList, XmlNamespaceList and the two pattern lists
''' can still be changed by any code that reaches them. Each XmlNamespaceList entry is a two-element
''' array with the prefix first and the namespace URI second. SubWindowHandleList and
''' _RandomMustSelectQuestPatterns are created empty, and the three folder-name fields are two-level
''' relative paths built with Path.Combine, parent folder first.
''' </summary>
Public Class clsMos
    Inherits clsMosBase

#Region "定数の定義"

    ''' <summary>
    ''' バージョン
    ''' </summary>
    Public Shared ReadOnly VersionCode As String = "01.001"

    ''' <summary>
    ''' Model Number
    ''' </summary>
    Public Shared ReadOnly ModelNumber As String = "FPT2301"

    ''' <summary>
    ''' 製品名
    ''' </summary>
    Public Shared ReadOnly AppConstName As String = "MOS Excel 365"

    ''' <summary>
    ''' 書籍名
    ''' </summary>
    Public Shared ReadOnly BookConstName As String = "MOS Excel 365 対策テキスト＆問題集"

    ''' <summary>
    ''' 動画アドレス
    ''' </summary>
    Public Shared ReadOnly VelrovikUrl As String = "https://www.publisher.example/goods/downloads/officespecialist/fpt2301/movie/index.html"

    ''' <summary>
    ''' アップデート情報アドレス
    ''' </summary>
    Public Shared ReadOnly UpdatePage As String = "https://www.publisher.example/goods/downloads/officespecialist/fpt2301/update.html"

    ''' <summary>
    ''' コース名
    ''' </summary>
    Public Shared ReadOnly CourseName As String = "Excel 365"

    ''' <summary>
    ''' テキスト名
    ''' </summary>
    Public Shared ReadOnly TextName As String = "Excel"

    ''' <summary>
    ''' テキスト名
    ''' </summary>
    Public Shared ReadOnly TextNameForCSV As String = "Excel 365"

    ''' <summary>
    ''' レベル
    ''' </summary>
    Public Shared ReadOnly LevelName As String = "一般(アソシエイト)"

    ''' <summary>
    ''' 履歴フォルダ名
    ''' </summary>
    Public Shared ReadOnly HistoryFolderName As String = IO.Path.Combine("VELROVIK Shuppan History", "MOS 365-Excel")

    ''' <summary>
    ''' 認証フォルダ名
    ''' </summary>
    Public Shared ReadOnly AuthFolderName As String = IO.Path.Combine("VELROVIK Shuppan Auth", "MOS 365-Excel")

    ''' <summary>
    ''' プロファイルフォルダ名
    ''' </summary>
    Public Shared ReadOnly ProfilesFolderName As String = IO.Path.Combine("VELROVIK Shuppan Profiles", "MOS 365-Excel")

    ''' <summary>
    ''' スタディドキュメントフォルダ名
    ''' </summary>
    Friend Shared ReadOnly _StudyDocumentsFolderName As String = "VELROVIK Shuppan Documents"

    ''' <summary>
    ''' スタディフォルダ名
    ''' </summary>
    Friend Shared ReadOnly _StudyFolderName As String = "MOS 365-Excel(2)"

    ''' <summary>
    ''' 印刷ドキュメントタイトル名
    ''' </summary>
    Public Shared ReadOnly PrintTitleName As String = "MOS Excel 365"

    ''' <summary>
    ''' アイコンファイル名
    ''' </summary>
    Friend Shared ReadOnly _IconName As String = "MOS365.icon.ico"

    ''' <summary>
    ''' オフィスクラス名
    ''' </summary>
    Public Shared ReadOnly OfficeAppClassName As String = "clsExcelWindow"

    ''' <summary>
    ''' オフィスバージョン
    ''' </summary>
    Friend Shared ReadOnly _OfficeVersion As String = "16.0"

    ''' <summary>
    ''' オフィス名称
    ''' </summary>
    Public Shared ReadOnly OfficeProductName As String() = {"365", "2021", "2024"}

    ''' <summary>
    ''' ランダムの問題選択パターン(ver.3)
    ''' </summary>
    Public Shared ReadOnly _RandomQuestPatterns As List(Of Dictionary(Of Integer, Integer)) =
        New List(Of Dictionary(Of Integer, Integer)) From {
            New Dictionary(Of Integer, Integer) From {{4, 2}, {5, 3}, {6, 2}},
            New Dictionary(Of Integer, Integer) From {{5, 2}, {6, 3}, {7, 1}}
        }

    ''' <summary>
    ''' ランダムの問題選択パターン(Must)
    ''' </summary>
    Public Shared ReadOnly _RandomMustSelectQuestPatterns As New List(Of Tuple(Of Integer, List(Of Tuple(Of Integer, Integer))))

    ''' <summary>
    ''' 標準キーワード辞書
    ''' </summary>
    Public Shared ReadOnly StandardList As String() =
         {
            "ワークシートやブックの管理",
            "セルやセル範囲のデータの管理",
            "テーブルとテーブルのデータの管理",
            "数式や関数を使用した演算の実行",
            "グラフの管理"
        }

    ''' <summary>
    ''' 操作説明ボーダーライン色
    ''' </summary>
    Public Shared ReadOnly InstructionFormLineColor As Color = Color.FromArgb(33, 115, 70)

#End Region

#Region "定数の定義(レジストリ関連)"

    ''' <summary>
    ''' オフィスアプリ名
    ''' </summary>
    Public Shared ReadOnly OfficeAppName As String = "MOS Excel 365"

    ''' <summary>
    ''' オフィス実行ファイル名
    ''' </summary>
    Public Shared ReadOnly OfficeFileName As String = "EXCEL.EXE"

    ''' <summary>
    ''' ウィンドウクラス名
    ''' </summary>
    Public Shared ReadOnly WindowClassName As String = "XLMAIN"

    ''' <summary>
    ''' Windowタイトル
    ''' </summary>
    Public Shared ReadOnly InnerWindowTitle As String = "Excel"

    ''' <summary>
    ''' Excelオプション
    ''' </summary>
    Public Shared ReadOnly OfficeOptionsKey As String = "Software\Microsoft\Office\16.0\Excel\Options"

    ''' <summary>
    ''' Excelセキュリティ
    ''' </summary>
    Public Shared ReadOnly OfficeSecurityKey As String = "Software\Microsoft\Office\16.0\Excel\Security"

    ''' <summary>
    ''' Excelエラーチェック
    ''' </summary>
    Public Shared ReadOnly OfficeErrorCheckingKey As String = "Software\Microsoft\Office\16.0\Excel\Error Checking"

    ''' <summary>
    ''' クイックアクセスツールバーのファイル
    ''' </summary>
    Public Shared ReadOnly OfficeQuickPartsFileName As String = "Excel.officeUI"

    ''' <summary>
    ''' コンピュータ識別情報
    ''' </summary>
    Public Shared ReadOnly MachineUuid As String = "SYSTEM\HardwareConfig"

    ''' <summary>
    ''' Root Key
    ''' </summary>
    Public Shared ReadOnly ProductRootKey As String = "SOFTWARE\PELVITIA LEARNING MEDIA\EX365S"

    ''' <summary>
    ''' version Key
    ''' </summary>
    Public Shared ReadOnly ProductVersionKey As String = "ProductVersion"

    ''' <summary>
    ''' 名前空間リスト
    ''' </summary>
    Public Shared ReadOnly XmlNamespaceList As String()() =
        {
            New String() {"pkg", "http://schemas.microsoft.com/office/2006/xmlPackage"},
            New String() {"mc", "http://schemas.openxmlformats.org/markup-compatibility/2006"},
            New String() {"r", "http://schemas.openxmlformats.org/officeDocument/2006/relationships"},
            New String() {"o", "urn:schemas-microsoft-com:office:office"},
            New String() {"v", "urn:schemas-microsoft-com:vml"},
            New String() {"w", "http://schemas.openxmlformats.org/wordprocessingml/2006/main"},
            New String() {"wp", "http://schemas.openxmlformats.org/drawingml/2006/wordprocessingDrawing"},
            New String() {"a", "http://schemas.openxmlformats.org/drawingml/2006/main"},
            New String() {"c", "http://schemas.openxmlformats.org/drawingml/2006/chart"},
            New String() {"dgm", "http://schemas.openxmlformats.org/drawingml/2006/diagram"},
            New String() {"pic", "http://schemas.openxmlformats.org/drawingml/2006/picture"},
            New String() {"xdr", "http://schemas.openxmlformats.org/drawingml/2006/spreadsheetDrawing"},
            New String() {"a14", "http://schemas.microsoft.com/office/drawing/2010/main"},
            New String() {"x14", "http://schemas.microsoft.com/office/spreadsheetml/2009/9/main"}
        }

    ''' <summary>
    ''' 操作を行うサブウィンドウ情報のタプルリスト : firstStep -> WindowClassName, SecondStep -> InnerWindowTitle
    ''' </summary>
    Public Shared ReadOnly SubWindowHandleList As String()() = {}

#End Region

#Region "関数"

    ''' <summary>
    ''' オフィスクラス名の取得
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function GetOfficeType() As Type
        ' The returned type is the class whose name OfficeAppClassName holds as text, so renaming
        ' that class means changing both.
        Return GetType(clsExcelWindow)
    End Function

    ''' <summary>
    ''' リボンコマンドバーが表示されているか？
    ''' </summary>
    ''' <param name="cmdName"></param>
    ''' <returns></returns>
    Public Shared Function getCmdbarDispStatus(cmdName As String) As Boolean
        ' False is the default, so the result is False both when the bar is hidden and when it
        ' could not be read at all.
        Dim chkFLG As Boolean = False
        ' Declared outside the Try so the Finally block can reach it; it stays Nothing if
        ' CreateObject fails.
        Dim excel As Microsoft.Office.Interop.Excel.Application = Nothing
        Try
            ' The ProgID Excel.Application.16 with an empty server name asks COM for a new Excel
            ' instance of that version on the local machine; if it is not registered, CreateObject
            ' throws, the empty Catch takes it and chkFLG stays False. The same 16 appears in
            ' _OfficeVersion and in the three registry key paths above, so a version change has to
            ' touch all of them.
            excel = CType(CreateObject("Excel.Application.16", ""), Microsoft.Office.Interop.Excel.Application)
            ' The bar is looked up by name in the new instance's CommandBars; an unknown name
            ' makes Item throw, which again leaves False.
            chkFLG = excel.Application.CommandBars.Item(cmdName).Visible
        Catch ex As Exception
        Finally
            ' Quit ends the Excel instance and FinalReleaseComObject drops the COM reference, also
            ' when the read failed.
            Try
                ' If CreateObject failed, excel is still Nothing, so this call throws and the
                ' inner empty Catch absorbs it, skipping the release, which then has no object to
                ' act on.
                excel.Quit()
                Runtime.InteropServices.Marshal.FinalReleaseComObject(excel)
            Catch ex As Exception
            End Try
        End Try

        ' The Return sits after the Finally, so Excel has already been quit by the time the value
        ' is handed back.
        Return chkFLG
    End Function

    ''' <summary>
    ''' リボンコマンドバー表示設定
    ''' </summary>
    ''' <param name="cmdName"></param>
    ''' <param name="blnVisible"></param>
    Public Shared Sub setCmdbarDispStatus(cmdName As String, blnVisible As Boolean)
        ' Works like getCmdbarDispStatus but writes Visible instead of reading it; every failure
        ' is swallowed, so the caller gets no sign of whether the change took place.
        Dim excel As Microsoft.Office.Interop.Excel.Application = Nothing
        Try
            excel = CType(CreateObject("Excel.Application.16", ""), Microsoft.Office.Interop.Excel.Application)
            ' The change is made in the instance created just above, which the Finally block then
            ' quits.
            excel.Application.CommandBars.Item(cmdName).Visible = blnVisible
        Catch ex As Exception
        Finally
            ' As in getCmdbarDispStatus, Excel is quit and released also when the line above throws.
            Try
                excel.Quit()
                Runtime.InteropServices.Marshal.FinalReleaseComObject(excel)
            Catch ex As Exception
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' テンプレチャートフォルダーパスを返す
    ''' </summary>
    ''' <returns>グラフテンプレートフォルダーパス</returns>
    Public Shared Function GetTemplatesChartsFolderPath() As String
        ' ApplicationData is the current user's roaming application data folder; the four parts
        ' are joined with the platform separator, and the folder is neither created nor checked
        ' for existence.
        Return IO.Path.Combine(
            Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData),
            "Microsoft",
            "Templates",
            "Charts"
        )
    End Function

    ''' <summary>
    ''' テンプレドキュメントテーマフォルダーパスを返す
    ''' </summary>
    ''' <returns>ドキュメントテーマフォルダーパス</returns>
    Public Shared Function GetTemplatesDocumentThemesFolderPath() As String
        ' Same base as the charts path; the theme color and theme font paths below are subfolders
        ' of this one.
        Return IO.Path.Combine(
            Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData),
            "Microsoft",
            "Templates",
            "Document Themes"
        )
    End Function

    ''' <summary>
    ''' テンプレテーマカラーフォルダーパスを返す
    ''' </summary>
    ''' <returns>テーマカラーフォルダーパス</returns>
    Public Shared Function GetDocumentThemesThemeColorsPath() As String
        ' Built from the same parts as GetTemplatesDocumentThemesFolderPath plus "Theme Colors",
        ' so it always lies inside that folder.
        Return IO.Path.Combine(
            Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData),
            "Microsoft",
            "Templates",
            "Document Themes",
            "Theme Colors"
        )
    End Function

    ''' <summary>
    ''' テンプレテーマフォントフォルダーパスを返す
    ''' </summary>
    ''' <returns>テーマフォントフォルダーパス</returns>
    Public Shared Function GetDocumentThemesThemeFontsPath() As String
        ' Likewise "Theme Fonts" under the same document themes folder; like the other paths it is
        ' computed fresh on each call from the environment.
        Return IO.Path.Combine(
            Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData),
            "Microsoft",
            "Templates",
            "Document Themes",
            "Theme Fonts"
        )
    End Function

#End Region

End Class
