' Stores the state of an exam and its question containers in one XML file, backup.xml under the
' history folder, and rebuilds them from it. The constructor obtains xmlDoc from clsXml.LoadXml
' for that path, and every read and write method then works on that in-memory document, returning
' a fallback value when it is Nothing. WriteBackupXml replaces everything under the root with an
' exam node and a questContainer element carrying the review mode, container index and random
' flag, and each Read method takes one of these back by name. ReadBackupContainerListXml hands its
' clsExam to every container, so a restore needs the exam first, such as the one ReadBackupXml
' returns.
Option Compare Text
'************************************************************************************************
' クラス名         ： clsBackup
'
' クラス概要       ： バックアップ処理クラス
'
' 備考             ： なし
'************************************************************************************************
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Management
Imports System.Security.Cryptography
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Xml

Public Class clsBackup

    '* バックアップファイルパス
    Private Shared _FilePath As String = IO.Path.Combine(clsMosBase.GetHistoryFolderPath, "backup.xml")

    '* XMLドキュメント
    Private xmlDoc As XmlDocument = Nothing

    '*  ロガー
    Private logger As log4net.ILog = log4net.LogManager.GetLogger("LC06")

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    Public Sub New()
        xmlDoc = clsXml.LoadXml(_FilePath, True)
    End Sub

    ''' <summary>
    ''' バックアップファイルの存在をチェックする
    ''' </summary>
    ''' <returns>バックアップファイルの存在する場合True</returns>
    ''' <remarks></remarks>
    Public Shared Function IsExist() As Boolean
        ' _FilePath is fixed once, when the shared fields initialize, from
        ' clsMosBase.GetHistoryFolderPath, so all instances and both shared methods use the same
        ' file.
        Return IO.File.Exists(_FilePath)
    End Function

    ''' <summary>
    ''' バックアップファイルの削除をする
    ''' </summary>
    ''' <returns>成功の場合True</returns>
    ''' <remarks></remarks>
    Public Shared Function DeleteBackupXml() As Boolean
        ' File.Delete raises no error when the file is already absent, provided its folder exists,
        ' so a repeated call also returns True; other I/O failures leave as exceptions rather than
        ' as False.
        IO.File.Delete(_FilePath)
        Return True
    End Function

    ''' <summary>
    ''' バックアップファイルを読み込む
    ''' </summary>
    ''' <returns>読み込んだ試験情報（失敗の場合、Nothingを返す）</returns>
    ''' <remarks></remarks>
    Public Function ReadBackupXml() As clsExam
        Dim exam As clsExam = Nothing
        If IsNothing(xmlDoc) Then Return Nothing

        Try
            ' 問題データテキストファイルからＸＭＬファイルを読み込む
            Dim questRoots As New List(Of XmlNode)
            ' The loop is 1-based like the exam numbers, so questRoots(0) holds the root of exam
            ' 1's question file and questRoots(n - 1) that of exam n.
            For idx As Short = 1 To clsMosBase.ExamQty
                Dim doc As XmlDocument = clsXml.LoadXml(clsMosBase.GetExamTextFilePath(idx), False)
                questRoots.Add(clsXml.GetRootNode(doc))
            Next
            Dim rootNode As XmlNode = clsXml.GetRootNode(xmlDoc)
            ' Only the first child named exam is used, and Exit For stops there; Option Compare
            ' Text makes the name test ignore case. With no such child, exam stays Nothing, the
            ' step below is skipped and Nothing is returned.
            For Each objNode As XmlNode In rootNode
                If objNode.Name = "exam" Then
                    exam = New clsExam
                    ' If either setter reports failure, the partly built exam is dropped and
                    ' Nothing is returned.
                    If exam.SetResultQuestList(objNode) = False Then Return Nothing
                    If exam.SetQuestXml(questRoots, objNode) = False Then Return Nothing
                    Exit For
                End If
            Next
            ' ランダム以外の試験問題を復元する
            If Not IsNothing(exam) AndAlso Not exam.ExamNo = clsMosBase.ExamRandomNo Then
                ' For a fixed exam the list index is ExamNo - 1, so exam 3 reads questRoots(2),
                ' the root of its own question file; the random exam number skips this step.
                If exam.SetExamXml(questRoots(exam.ExamNo - 1)) = False Then Return Nothing
            End If

        Catch ex As Exception
            ' Any exception thrown while loading the question files or rebuilding the exam is
            ' logged in full and turned into Nothing.
            logger.Error(ex.ToString)
            Return Nothing
        End Try

        Return exam
    End Function

    ''' <summary>
    ''' バックアップファイルを読み込む
    ''' </summary>
    ''' <returns>読み込んだ問題データコンテナーリスト（失敗の場合、Nothingを返す）</returns>
    ''' <remarks></remarks>
    Public Function ReadBackupContainerListXml(ByRef exam As clsExam) As List(Of clsExamQuestContainer)
        Dim questContainerList As New List(Of clsExamQuestContainer)
        ' A missing document gives Nothing, while a questContainer element without container
        ' children gives an empty list, so the two cases stay distinct.
        If IsNothing(xmlDoc) Then Return Nothing

        Try
            Dim rootNode As XmlNode = clsXml.GetRootNode(xmlDoc)

            Dim objQuestContainerNode As XmlNode = rootNode.Item("questContainer")
            ' Containers come back in document order, which is the list order they were saved in;
            ' the idx attribute written on save is not consulted here.
            For Each objNode As XmlNode In objQuestContainerNode
                If objNode.Name = "container" Then
                    Dim questContainer As New clsExamQuestContainer
                    ' One container failing makes the whole result Nothing rather than a shorter
                    ' list.
                    If questContainer.SetQuestXml(exam, objNode) = False Then Return Nothing
                    questContainerList.Add(questContainer)
                End If
            Next

        Catch ex As XmlException
            logger.Error(ex.ToString)
            Return Nothing
        End Try

        Return questContainerList
    End Function

    ''' <summary>
    ''' バックアップファイルを読み込む
    ''' </summary>
    ''' <returns>レビューモード（失敗の場合、fomExam.ReviewModes.Noneを返す）</returns>
    ''' <remarks></remarks>
    Public Function ReadBackupReviewModeXml() As fomExam.ReviewModes
        If IsNothing(xmlDoc) Then Return fomExam.ReviewModes.None

        Try
            Dim rootNode As XmlNode = clsXml.GetRootNode(xmlDoc)
            ' WriteBackupXml stores the enum as its number, so a mode with value 2 is saved as "2"
            ' and CInt turns it back into 2 before the cast.
            Return CType(CInt(rootNode.Item("questContainer").Attributes.ItemOf("reviewMode").Value), fomExam.ReviewModes)
        Catch ex As XmlException
            logger.Error(ex.ToString)
        End Try
        Return fomExam.ReviewModes.None
    End Function

    ''' <summary>
    ''' バックアップファイルを読み込む
    ''' </summary>
    ''' <returns>ランダムフラグ（失敗の場合、Falseを返す）</returns>
    ''' <remarks></remarks>
    Public Function ReadBackupRandomModeXml() As Boolean
        If IsNothing(xmlDoc) Then Return False

        Try
            Dim rootNode As XmlNode = clsXml.GetRootNode(xmlDoc)
            ' The save wrote CStr of a Boolean, "True" or "False", and CBool parses that text
            ' back.
            Return CBool(rootNode.Item("questContainer").Attributes.ItemOf("randomMode").Value)
        Catch ex As XmlException
            logger.Error(ex.ToString)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' バックアップファイルを読み込む
    ''' </summary>
    ''' <returns>問題データコンテナ番号（失敗の場合、0を返す）</returns>
    ''' <remarks></remarks>
    Public Function ReadBackupQuestContainerIndexXml() As Integer
        If IsNothing(xmlDoc) Then Return 0

        Try
            Dim rootNode As XmlNode = clsXml.GetRootNode(xmlDoc)
            Return CInt(rootNode.Item("questContainer").Attributes.ItemOf("questContainerIndex").Value)
        Catch ex As XmlException
            logger.Error(ex.ToString)
        End Try
        Return 0
    End Function


    ''' <summary>
    ''' バックアップファイルを書き込む
    ''' </summary>
    ''' <param name="exam">試験クラス</param>
    ''' <param name="questContainerList">問題データンコンテナリスト</param>
    ''' <param name="reviewMode">レビューモード</param>
    ''' <param name="questContainerIndex">問題データコンテナ番号</param>
    ''' <returns>書き込み成功の場合、Trueを返す。</returns>
    ''' <remarks></remarks>
    Public Function WriteBackupXml(exam As clsExam, questContainerList As List(Of clsExamQuestContainer), reviewMode As fomExam.ReviewModes, questContainerIndex As Integer) As Boolean
        Dim sts As Boolean = True
        If IsNothing(xmlDoc) Then Return False

        Try
            Dim rootNode As XmlNode = clsXml.GetRootNode(xmlDoc)
            If IsNothing(rootNode) Then
                rootNode = xmlDoc.CreateElement("root")
                xmlDoc.AppendChild(rootNode)
            End If
            ' RemoveAll clears every child and attribute of the root, so each save replaces the
            ' whole previous backup instead of adding to it.
            rootNode.RemoveAll()
            ' 試験の結果ノードを生成する
            Dim examNode As XmlElement = exam.GetResultXml(xmlDoc, True)
            rootNode.AppendChild(examNode)
            ' 問題データコンテナーのノードを生成する
            Dim questContainerNode As XmlElement = xmlDoc.CreateElement("questContainer")
            questContainerNode.SetAttribute("reviewMode", CStr(reviewMode))
            questContainerNode.SetAttribute("questContainerIndex", CStr(questContainerIndex))
            questContainerNode.SetAttribute("randomMode", CStr(exam.IsRandom))
            For i As Integer = 0 To questContainerList.Count - 1
                Dim node As XmlElement = questContainerList.Item(i).GetResultXml(xmlDoc)
                node.SetAttribute("idx", CStr(i + 1))
                questContainerNode.AppendChild(node)
            Next
            rootNode.AppendChild(questContainerNode)
            ' Save overwrites the file at _FilePath with the whole in-memory document, and xmlDoc
            ' keeps this new state for the next write.
            xmlDoc.Save(_FilePath)
        Catch ex As XmlException
            ' Only XmlException gives False; other failures, such as I/O errors from Save,
            ' propagate to the caller.
            logger.Error(ex.ToString)
            sts = False
        End Try

        Return sts
    End Function

End Class
