Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Transport of one EVSABEX exchange: sends the frame the MessageBuilder holds over the serial
''' port, TCP socket or UDP client set last, collects the reply into the MessageChecker and checks
''' it when its length byte says it is complete. Serial bytes come from SerialPortEx's
''' ByteCollectionReceived; where that event never comes (Mono on Linux), WaitMessage reads what
''' the port holds.
''' </summary>
Public Class EVSABEX_Command

    Private ReadOnly _builder As EVSABEX_MessageBuilder
    Private ReadOnly _checker As EVSABEX_MessageChecker
    Private ReadOnly _tracer As IEPR_Tracer
    Private ReadOnly _lock As New Object
    Private _serial As CommonLibVB.SerialPortEx
    Private _serial_events As Boolean = False
    Private _socket As Socket
    Private _udp As UdpClient

    Private _rx_timeout As Boolean
    Private _rx_exec_error As Boolean
    Private _rx_message_error As Boolean
    Private _rx_error_code As Integer = -1

    Public Sub New(ByVal checksum_type As EVSABEX_ChecksumType, Optional ByVal tracer As IEPR_Tracer = Nothing)
        _builder = New EVSABEX_MessageBuilder(checksum_type)
        _checker = New EVSABEX_MessageChecker(checksum_type)
        _tracer = tracer
    End Sub

    Public ReadOnly Property MessageBuilder As EVSABEX_MessageBuilder
        Get
            Return _builder
        End Get
    End Property

    Public ReadOnly Property MessageChecker As EVSABEX_MessageChecker
        Get
            Return _checker
        End Get
    End Property

    Public Sub SetSerialPort(ByVal p As CommonLibVB.SerialPortEx)
        _serial = p : _socket = Nothing : _udp = Nothing
    End Sub

    Public Sub SetSocket(ByVal s As Socket)
        _socket = s : _serial = Nothing : _udp = Nothing
    End Sub

    Public Sub SetUdpClient(ByVal u As UdpClient)
        _udp = u : _serial = Nothing : _socket = Nothing
    End Sub

    Public Sub SendMessage()
        Dim frame() As Byte = _builder.Data.ToArray()
        SyncLock _lock
            _rx_timeout = False : _rx_exec_error = False : _rx_message_error = False : _rx_error_code = -1
            _checker.RxReset(_builder.BytesToRead)
        End SyncLock
        If _tracer IsNot Nothing Then _tracer.AddMessage("Tx", frame, frame.Length)
        If _serial IsNot Nothing Then
            If Not _serial_events AndAlso _serial.BytesToRead > 0 Then _serial.DiscardInBuffer()
            _serial.Write(frame, 0, frame.Length)
        ElseIf _socket IsNot Nothing Then
            While _socket.Available > 0
                Dim junk(_socket.Available - 1) As Byte
                _socket.Receive(junk)
            End While
            _socket.Send(frame)
        ElseIf _udp IsNot Nothing Then
            _udp.Send(frame, frame.Length)
        End If
    End Sub

    Public Sub SerialPort_ByteCollectionReceived(ByVal b As List(Of Byte))
        _serial_events = True
        Add(b)
    End Sub

    Private Sub Add(ByVal b As IEnumerable(Of Byte))
        SyncLock _lock
            For Each x In b
                _checker.RxAdd(x)
                ' The length byte gives the frame size: length, command, payload, two check bytes.
                If _checker.RxCount = 1 Then _checker.ChangeBytesToRx(CByte(Math.Min(255, x + EVSABEX_MessageChecker.LEN_OVERHEAD)))
            Next
        End SyncLock
    End Sub

    Private Sub Poll()
        Dim got() As Byte = Nothing
        If _serial IsNot Nothing AndAlso Not _serial_events AndAlso _serial.IsOpen AndAlso _serial.BytesToRead > 0 Then
            ReDim got(_serial.BytesToRead - 1)
            ReDim Preserve got(_serial.Read(got, 0, got.Length) - 1)
        ElseIf _socket IsNot Nothing AndAlso _socket.Available > 0 Then
            ReDim got(_socket.Available - 1)
            ReDim Preserve got(_socket.Receive(got) - 1)
        ElseIf _udp IsNot Nothing AndAlso _udp.Available > 0 Then
            Dim ep As IPEndPoint = Nothing
            got = _udp.Receive(ep)
        End If
        If got IsNot Nothing Then Add(got)
    End Sub

    ''' <summary>
    ''' True when a reply came within timeout_ms and passed the checker. Otherwise one of
    ''' RxMessageError, RxExecError, RxErrorCode (&gt;= 0) or RxTimeout tells why.
    ''' </summary>
    Public Function WaitMessage(ByVal timeout_ms As Integer) As Boolean
        Dim sw As Stopwatch = Stopwatch.StartNew()
        Do
            Poll()
            SyncLock _lock
                If _checker.RxCount > 0 AndAlso _checker.RxComplete Then Return Evaluate()
            End SyncLock
            If sw.ElapsedMilliseconds > timeout_ms Then
                _rx_timeout = True
                Return False
            End If
            Threading.Thread.Sleep(1)
        Loop
    End Function

    Private Function Evaluate() As Boolean
        If _builder.Mode = EVSABEX_Mode.EVSABEX_CMD_READ_EMPTY_CKS_DELAY_RES Then
            _checker.CheckBoot(_builder.CommandName)
        Else
            _checker.CheckApp(_builder.CommandName)
        End If
        Dim r As Integer = _checker.ReturnCode
        If r = max_RETVAL_SUCCESS Then Return True
        If r = max_RETVAL_COMMAND_NOT_RECOGNISED Then
            _rx_exec_error = True
        ElseIf r >= max_RETVAL_APP_ERROR_CODE_MIN Then
            _rx_error_code = r - max_RETVAL_APP_ERROR_CODE_MIN
        Else
            _rx_message_error = True
        End If
        Return False
    End Function

    Public ReadOnly Property RxBuffer As Byte()
        Get
            Return _checker.Rx
        End Get
    End Property

    Public ReadOnly Property RxBufferCount As Integer
        Get
            Return _checker.RxCount
        End Get
    End Property

    Public ReadOnly Property RxData As Byte()
        Get
            Return _checker.RxData
        End Get
    End Property

    Public ReadOnly Property RxTimeout As Boolean
        Get
            Return _rx_timeout
        End Get
    End Property

    Public ReadOnly Property RxExecError As Boolean
        Get
            Return _rx_exec_error
        End Get
    End Property

    Public ReadOnly Property RxMessageError As Boolean
        Get
            Return _rx_message_error
        End Get
    End Property

    ''' <summary>-1, or the code byte of the last error reply.</summary>
    Public ReadOnly Property RxErrorCode As Integer
        Get
            Return _rx_error_code
        End Get
    End Property

    ''' <summary>The boot version text: the reply's payload up to its first zero byte.</summary>
    Public Function EvalBootVersion() As String
        Dim s As String = ""
        For i As Integer = 0 To _checker.RxCount - EVSABEX_MessageChecker.LEN_OVERHEAD - 1
            If RxData(i) = 0 Then Exit For
            s &= Chr(RxData(i))
        Next
        Return s.Trim()
    End Function

    ''' <summary>The programming date: seconds since 1970 in four big-endian bytes.</summary>
    Public Function EvalProgDateString() As String
        Dim t As UInteger = ClassicByteOrderConverter.GetInteger(RxData, 0)
        Return New DateTime(1970, 1, 1).AddSeconds(t).ToString("yyyy-MM-dd HH:mm:ss")
    End Function

End Class
