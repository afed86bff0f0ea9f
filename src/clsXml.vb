''' <summary>
''' XMLファイルの読み込みと名前空間の登録
''' </summary>
Public Class clsXml

    ''' <summary>
    ''' XMLファイルを読み込む
    ''' </summary>
    ''' <param name="path">ファイルパス</param>
    ''' <param name="flag">Trueの場合、ファイルが無ければ空のドキュメントを返す</param>
    ''' <returns>読み込んだドキュメント（失敗の場合、Nothingを返す）</returns>
    Public Shared Function LoadXml(ByVal path As String, ByVal flag As Boolean) As XmlDocument
        Dim doc As New XmlDocument
        Try
            ' With flag set and no file, the empty document has no root, so GetRootNode also gives
            ' Nothing. A parse error returns Nothing whatever the flag.
            If flag AndAlso Not IO.File.Exists(path) Then Return doc
            doc.Load(path)
        Catch ex As Exception
            Return Nothing
        End Try
        Return doc
    End Function

    ''' <summary>
    ''' ルートノードを取得する（空またはNothingのドキュメントはNothing）
    ''' </summary>
    Public Shared Function GetRootNode(ByVal doc As XmlDocument) As XmlNode
        If IsNothing(doc) Then Return Nothing
        Return doc.DocumentElement
    End Function

    ''' <summary>
    ''' clsMos.XmlNamespaceList の接頭辞とURIを登録する
    ''' </summary>
    Public Shared Sub AddNamespace(ByVal nsMgr As XmlNamespaceManager)
        For Each ns As String() In clsMos.XmlNamespaceList
            ' Each entry holds a prefix at index 0 and its URI at index 1.
            nsMgr.AddNamespace(ns(0), ns(1))
        Next
    End Sub

End Class
