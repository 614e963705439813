''' <summary>
''' Runs a background thread that counts down a value set by Start, one step per pass of a loop that
''' sleeps about 1 ms. Once the count reaches zero after a Start, the optional AutoResetEvent is
''' signalled once. The counter and flag are shared with callers under _lock.
''' </summary>
Public Class Timeout

    ' スレッドオブジェクト
    Private thread As System.Threading.Thread = Nothing
    ' 監視中の要素
    Private _timeout As UInt32 = 0
    ' 同期オブジェクト
    Private _autoEvent As System.Threading.AutoResetEvent
    ' タイムアウトフラグ
    Private _otFlg As Boolean = False
    ' カウンタとフラグの排他用
    Private ReadOnly _lock As New Object()

    Private Sub _StartThread()

        ' Aborts any earlier thread before the field is replaced.
        Kill()
        'Threadオブジェクトを作成する
        thread = New System.Threading.Thread( _
            New System.Threading.ThreadStart(AddressOf _timeCatch))
        'スレッドのプロパティを設定する
        thread.IsBackground = True
        '処理を実行する
        thread.Start()

    End Sub

    '
    ' コンストラクタ群
    '
    Public Sub New()

        _StartThread()
        ' Assigning the event after the thread starts is harmless, because _otFlg stays False
        ' until Start.
        _autoEvent = Nothing

    End Sub

    Public Sub New(ByRef auto_event As System.Threading.AutoResetEvent)

        _StartThread()
        _autoEvent = auto_event

    End Sub

    Public Sub Kill()

        If thread Is Nothing = False Then   'スレッドが終了していなければ

            thread.Abort()

        End If

    End Sub

    Public Property AutoEvent() As System.Threading.AutoResetEvent

        Get

            Return _autoEvent

        End Get
        Set(ByVal value As System.Threading.AutoResetEvent)

            _autoEvent = value

        End Set

    End Property

    Public ReadOnly Property IsTimeout() As Boolean

        Get

            ' This is also True before any Start, since _timeout begins at 0.
            Return _timeout = 0

        End Get

    End Property

    '
    ' タイムアウト監視開始
    '
    Public Sub Start(ByVal msec As UInt32)

        SyncLock _lock
            ' Calling Start again restarts the count. Start(0) signals on the next pass.
            _timeout = msec
            _otFlg = True
        End SyncLock

    End Sub

    'スレッドの待機タスク
    Private Sub _timeCatch()

        Do
            SyncLock _lock
            'タイムアウト値が生成されていれば
            If _timeout > 0 Then

                ' With Start(50), fifty passes decrement the count, and the fifty-first pass sets
                ' the event.
                _timeout -= 1  'タイムアウト値を減らしていく

            Else

                Dim otFlg As Boolean = _otFlg
                If otFlg Then

                    ' Clearing the flag makes the event fire only once per Start.
                    _otFlg = False
                    If _autoEvent Is Nothing = False Then

                        _autoEvent.Set() 'タイムアウトを知らせる

                    End If
                End If
            End If
            End SyncLock
            System.Threading.Thread.Sleep(1)

        Loop

    End Sub

End Class
