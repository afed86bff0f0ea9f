''' <summary>
''' Measures elapsed exam time in whole seconds with a Stopwatch plus a starting offset, _StartTime,
''' which the UseTime setter can preload. In count-up mode it shows elapsed time capped at 99:59:59
''' (_MaxViewTime). In count-down mode it shows what is left of _LimitTime (3000 s, 50 minutes) and
''' goes negative after that. Start zeroes the offset, so a saved time must be set through UseTime
''' after Start, or resumed with Restart, which keeps it. A second Stopwatch counts the seconds
''' since the last Pause.
''' </summary>
Public Class clsExamTimer
    Dim _LimitTime As Long = 3000               'リミット時間
    Dim _MaxViewTime As Long = 359999           '正規化済み表示可能時間
    Dim _IsCountUp As Boolean = True            '計測モード  True:カウントアップモード  False:カウントダウンモード
    Dim _StartTime As Long                      'スタートボタンが押された時間
    Public _Timer As New Stopwatch              '計測開始から経過時間
    Dim _StopTime As Long                       '停止してからの経過時間
    Dim _StopTimer As New Stopwatch             '停止箇所から再スタートするまでの秒数
    Public Sub New(Optional countUp As Boolean = True)
        _IsCountUp = countUp
    End Sub
    ''' <summary>
    '''  表示可能時間を超過しているか
    ''' </summary>
    Public ReadOnly Property IsOverMaxViewTime As Boolean
        Get
            ' Compares rounded whole seconds, so this becomes True from 360000 s onward.
            Return _MaxViewTime < _GetPassedSecond()
        End Get
    End Property

    ''' <summary>
    '''  制限時間を超過しているか
    ''' </summary>
    Public ReadOnly Property IsTimeOver As Boolean
        Get
            If _IsCountUp Then
                ' A count-up timer has no limit, so it never times out.
                Return False
            Else
                Return _LimitTime <= _GetPassedSecond()
            End If
        End Get
    End Property

    ''' <summary>
    '''  初期時間を過ぎてからの経過時間(秒)
    ''' </summary>
    Public Property UseTime As DateTime
        Get
            If Not IsOverMaxViewTime Then
                ' One DateTime tick is 100 ns, so seconds × 10^7 gives ticks. For example, 125 s
                ' becomes 0001-01-01 00:02:05, and callers read the duration from the time part.
                Return New DateTime(Convert.ToInt64(Math.Floor(_GetPassedSecond())) * 1000 * 1000 * 10)
            Else
                Return New DateTime(_MaxViewTime * 1000 * 1000 * 10)
            End If
        End Get
        Set(ByVal Value As DateTime)
            Try
                If Value.Day > 1 Then
                    ' Day starts at 1 on the base date, so Day − 1 counts whole days. A value of
                    ' 26 hours (Day 2, 02:00) gives 86400 + 7200 = 93600 s.
                    _StartTime = (Value.Day - 1) * 86400
                    _StartTime += CLng(Value.TimeOfDay.TotalSeconds)
                Else
                    _StartTime = Value.TimeOfDay.TotalSeconds
                End If
            Catch ex As OverflowException
                ' On overflow only the time of day is kept and whole days are dropped.
                _StartTime = Value.TimeOfDay.TotalSeconds
            End Try
        End Set
    End Property

    ''' <summary>
    '''  計測開始
    ''' </summary>
    Public Sub Start()
        ' Discards any offset set through UseTime, so this starts again from zero.
        _StartTime = 0
        _Timer.Reset()
        _Timer.Start()
    End Sub

    ''' <summary>
    '''  計測停止
    ''' </summary>
    Public Sub Pause()
        _Timer.Stop()
        _StopTime = 0
        ' Resetting here makes _GetStopTime count from this pause and not from earlier ones.
        _StopTimer.Reset()
        _StopTimer.Start()
    End Sub

    ''' <summary>
    '''  再計測開始
    ''' </summary>
    Public Sub Restart()
        _Timer.Start()
        ' _StopTimer is stopped but not reset, so _GetStopTime keeps returning the length of the
        ' last pause until the next Pause.
        _StopTimer.Stop()
    End Sub

    ''' <summary>
    '''  計測リセット
    ''' </summary>
    Public Sub Reset()
        _StartTime = 0
        ' Stopwatch.Reset also stops the watch, so after Reset both watches are stopped at zero
        ' until Start is called.
        _Timer.Reset()
        _StopTime = 0
        _StopTimer.Reset()
    End Sub

    ''' <summary>
    '''  現時点の経過時刻
    ''' </summary>
    ''' <returns>hh:mm:ss の時刻表示用文字列</returns>
    Public Function GetTimeString() As String
        Dim allSec As Long

        allSec = _GetPassedSecond()
        If Not _IsCountUp Then
            ' カウントダウン
            If _MaxViewTime < allSec Then
                ' Once the elapsed time is past the display cap, the shown value freezes at 3000 −
                ' 359999 = −356999 s, which is "-99:09:59".
                allSec = (_MaxViewTime - _LimitTime) * -1
            Else
                ' After the limit this is negative. For example, 3100 s elapsed gives −100, shown
                ' as "-00:01:40 ".
                allSec = _LimitTime - allSec
            End If

        Else
            If _MaxViewTime < allSec Then allSec = _MaxViewTime
        End If

        Dim hh, mm, ss, surplusSec As Long
        ' The parts are computed from the absolute value, and the sign is added only by the format
        ' chosen below.
        hh = Fix(Math.Abs(allSec) / 3600)
        surplusSec = CLng(Math.Abs(allSec) Mod 3600)
        mm = Fix(Math.Abs(surplusSec) / 60)
        ss = CLng(Math.Abs(surplusSec) Mod 60)

        ' Both formats are ten characters wide, so the label keeps its width when the minus sign
        ' appears.
        If allSec >= 0 Then
            GetTimeString = String.Format(" {0:00}:{1:00}:{2:00} ", hh, mm, ss)
        Else
            GetTimeString = String.Format("-{0:00}:{1:00}:{2:00} ", hh, mm, ss)
        End If
    End Function

    ''' <summary>
    ''' Ignores the mode and always returns elapsed time capped at 99:59:59, with no padding spaces.
    ''' For example, 3725 s gives "01:02:05".
    ''' </summary>
    Public Function GetResultTimeString() As String
        Dim allSec As Long

        allSec = _GetPassedSecond()
        If _MaxViewTime < allSec Then allSec = _MaxViewTime

        Dim hh, mm, ss, surplusSec As Long
        hh = Fix(allSec / 3600)
        surplusSec = CLng(allSec Mod 3600)
        mm = Fix(surplusSec / 60)
        ss = CLng(surplusSec Mod 60)

        GetResultTimeString = String.Format("{0:00}:{1:00}:{2:00}", hh, mm, ss)

    End Function
    Private Function _GetPassedSecond() As Long
        ' In VB the / operator divides as Double, and CLng rounds to the nearest value with ties
        ' to even: 1500 ms becomes 2 s and 2500 ms becomes 2 s.
        _GetPassedSecond = CLng(_Timer.ElapsedMilliseconds / 1000 + _StartTime)
    End Function

    ''' <summary>
    '''  計測停止してからの経過秒数を返す
    ''' </summary>
    Public Function _GetStopTime() As Long
        ' _StopTime is set only to 0 in this class, so this is simply the rounded seconds on
        ' _StopTimer.
        _GetStopTime = CLng(_StopTimer.ElapsedMilliseconds / 1000 + _StopTime)
    End Function
End Class
