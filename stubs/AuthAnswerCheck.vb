' Stand-in for the textbook answer check. The real check, and the key that reads the hidden answers of
' clsAuthQuestion, are not part of this program's files; the answers stay hidden, so this stand-in
' refuses every answer.
Namespace MOS365
    Public NotInheritable Class clsAuthAnswerCheck
        Public Shared Function IsRight(ByVal hiddenAnswer As String, ByVal answer As String) As Boolean
            Return False
        End Function
    End Class
End Namespace
