''' <summary>
''' Supplies the question-and-answer pairs for an authentication prompt. getQuestion and getAnswer
''' each return 30 strings, and entries at the same index belong together. getAuthQuest zips the two
''' lists into two-element lists of the form [question, answer] and returns them in a new random
''' order on every call. getFixedAuthQuest returns one more pair in the same shape, which is never
''' shuffled.
''' </summary>
Public Class clsAuthQuestion
    Public Sub New()
    End Sub
    ''' <summary>
    '''  質問を返す
    ''' </summary>
    Private Function getQuestion() As List(Of String)
        ' The order matters: index i here pairs with index i of getAnswer, so adding, removing or
        ' moving a prompt needs the same change at the same position in the answer list.
        Return New List(Of String) From {
            "20ページのPointのタイトルの先頭3文字を入力してください。英字は半角で入力します。",
            "34ページのPointのタイトルの先頭1文字を入力してください。カタカナは全角で入力します。",
            "42ページのPointのタイトルの先頭1文字を入力してください。",
            "48ページのPointのタイトル（4文字）を入力してください。",
            "52ページの2つ目のPointのタイトルの先頭2文字を入力してください。",
            "67ページのPointのタイトルの先頭3文字を入力してください。英字は半角で入力します。",
            "78ページの解説のタイトル（2文字）を入力してください。カタカナは全角で入力します。",
            "94ページのPointのタイトルの先頭2文字を入力してください。",
            "96ページのPointのタイトルの先頭2文字を入力してください。",
            "104ページの解説のタイトルの先頭2文字を入力してください。カタカナは全角で入力します。",
            "110ページのPointのタイトルの先頭2文字を入力してください。",
            "112ページのPointのタイトルの先頭2文字を入力してください。",
            "114ページのPointのタイトルの先頭2文字を入力してください。",
            "123ページのPointのタイトルの先頭2文字を入力してください。",
            "151ページのPointのタイトルの先頭1文字を入力してください。カタカナは全角で入力します。",
            "155ページの2つ目のPointのタイトルの末尾2文字を入力してください。",
            "160ページのPointのタイトルの先頭4文字を入力してください。",
            "172ページのPointのタイトル（4文字）を入力してください。",
            "175ページのPointのタイトルの先頭1文字を入力してください。",
            "181ページのLesson4-6で入力する関数名（3文字）を入力してください。英字は半角で入力します。",
            "185ページのLesson4-9（1）で入力する関数名（6文字）を入力してください。英字は半角で入力します。",
            "188ページのLesson4-10で入力する関数名（2文字）を入力してください。英字は半角で入力します。",
            "190ページのLesson4-11で入力する関数名（4文字）を入力してください。英字は半角で入力します。",
            "198ページのLesson4-15（1）で入力する関数名（3文字）を入力してください。英字は半角で入力します。",
            "206ページのPointのタイトルの先頭4文字を入力してください。カタカナは全角で入力します。",
            "205ページのPoint「円グラフの構成要素」の❻の文字列（2文字）を入力してください。",
            "208ページのLesson5-3で作成するグラフの種類（3文字）を入力してください。",
            "209ページの解説のタイトル（7文字）を入力してください。カタカナは全角で入力します。",
            "210ページの参考のタイトル（6文字）を入力してください。カタカナは全角で入力します。",
            "219ページのPointのタイトルの先頭5文字を入力してください。カタカナは全角で入力します。"
                        }
    End Function

    ''' <summary>
    '''  答えを返す
    ''' </summary>
    Private Function getAnswer() As List(Of String)
        ' The strings are compared as stored and are not decoded anywhere in this class; their
        ' count and order must match getQuestion.
        Return New List(Of String) From {
            "cayB4IosSKP9aRjFG7errw==",
            "EfBjJxZCjRNqPusileUsfw==",
            "kxTAVi+4YhdPKadq+b9dCw==",
            "fxOEY2xFsG3KZWDC3ukCJw==",
            "Lp46z/fdfjawmhKbXIaJHA==",
            "cayB4IosSKP9aRjFG7errw==",
            "1Do4rFRZJK50FkCzU9OUvg==",
            "T8iSPFjR0TJ2v1X9N4wPeQ==",
            "pLRuPD11Pg4YgQ0MxtLmmw==",
            "QNf92C71jdoJ398Y3M30rg==",
            "DZOR8vXN1wGdhCW79GvdbQ==",
            "zaFKlxs3Lre4pqpM1b2Uiw==",
            "8q11kYq1DOved9M1J8eOkA==",
            "y+uUBQh+pCM7NiFpNd9enA==",
            "Hu7EwpXzGj06XlJw3Qflgw==",
            "AD4UAG0cEfGIGiXKRDoeow==",
            "2iGM1WmgvFZ3CLAbIMFajQ==",
            "gQ5cTZLJUftlUQhjlxrH/A==",
            "7WQYampyzfBVDATTzQpxvg==",
            "MTqotx2CpqY0Iaa2B9gTqw==",
            "G289KE2npZXQV9TojBU8zA==",
            "FtzjzWUmXixPnHE1itP8IQ==",
            "ygi3e54yRu641gyfP/JRfA==",
            "V9EvosArngQIQEqY1TsG4w==",
            "B0LdhiMKoyGFCD6WnmMkFA==",
            "0pJY2ucTGLzKSm0qLhY86A==",
            "wSAW6MPUwVCAV3JhSMTlHA==",
            "wyEWbQc82swD6bS6uxFUj/c/O7eXPw7MHn/UZOc4Gsc=",
            "crrShjAhX4usMjt9OhQ+YWnrgYGpUZvxbLhxfVvf8AQ=",
            "1TkDSxIvRECWkmkGhlmAEA=="
                        }
    End Function

    ''' <summary>
    '''  質問・答えを返す
    ''' </summary>
    Public Function getAuthQuest() As List(Of String)()
        ' Each inner list holds the question at index 0 and the answer at index 1, which is the
        ' shape callers read.
        Dim lstAuthQuest As New List(Of List(Of String))
        Dim lstQuestion As List(Of String) = getQuestion()
        Dim lstAnswer As List(Of String) = getAnswer()

        ' The bound is fixed at 30 pairs rather than taken from the list counts. A new pair added
        ' to both lists is left out until this bound changes, and shorter lists make
        ' lstQuestion(i) throw ArgumentOutOfRangeException.
        For i As Integer = 0 To 29
            lstAuthQuest.Add(New List(Of String)({
                lstQuestion(i),
                lstAnswer(i)
            }))
        Next
        ' Sorting by a fresh Guid for each element gives a random permutation. A caller that takes
        ' the first n entries gets n different pairs in a different order each time.
        Dim arr As List(Of String)() = lstAuthQuest.OrderBy(Function(n) Guid.NewGuid).ToArray()
        Return arr
    End Function

    ''' <summary>
    ''' Uses the same [question, answer] layout as an element of getAuthQuest, so callers can treat
    ''' it like one of the shuffled pairs.
    ''' </summary>
    Public Function getFixedAuthQuest() As List(Of String)
        Return New List(Of String)({
            "奥付（最後のページ）の左下に記載されている8桁のコードを、半角で入力してください。",
            "kRqdXevqUYtFn0kRIxa/7w=="
        })
    End Function
End Class
