' Drives a request/reply serial protocol with a control unit. Each operation resets the reply
' collector msgRx and takes a command object from msgSender as the current serialCmd. It then
' loads answerTimeout with a tick count and polls msgRx.is_ok every 4 ms until it reads 0 or the
' count runs out. A 100 ms timer counts the timeouts down and, when the port raises no receive
' events, reads pending bytes itself; both receive paths feed OnBytesReceived, which collects the
' byte count the current command expects. Connection methods choose a port and bit rate and set
' appConnected or bootConnected, while large reads and writes go in 256-byte blocks that share one
' error budget.
Imports max_Crc
Imports System.Threading

''' <summary>
''' One instance owns one serial port, and serialCmd, msgRx and answerTimeout are single shared
''' fields, so only one command can be waited on at a time; calls from several threads must not
''' overlap.
''' </summary>
Public Class LC02_exchanger

    '#######################################################
    ' oggetto che gestisce l'invio/ricezione dei messaggi 
    '#######################################################
    Private settings As New UserSettings(az.avt(13056))
    ''' <summary>
    ''' Built in the constructor around the same serialPort; every operation asks it for the command
    ''' object that becomes serialCmd.
    ''' </summary>
    Private msgSender As LC02_message_sender = Nothing
    ''' <summary>
    ''' The command currently awaiting a reply; OnBytesReceived only collects bytes while its
    ''' bytes_to_read is above zero, and each operation replaces it.
    ''' </summary>
    Private serialCmd As New LC02_serial_command                'serial com paramenters to send
    ''' <summary>
    ''' Shared reply state: the waiting loops poll its is_ok (0 is treated as success), and its
    ''' local_buffer holds the payload decoded by the Get_Local_Buffer accessors.
    ''' </summary>
    Private msgRx As New LC02_message_received              'variables to monitor the answer of dwnloaded cmds
    ''' <summary>
    ''' Receives status text and answers cancellation queries; long operations consult it between
    ''' blocks, retries or port attempts.
    ''' </summary>
    Private m_worker As WorkerHelper
    Private serialPort As CommonLibVB.SerialPortEx
    ''' <summary>
    ''' Ticks every 100 ms on a thread-pool thread, so an answerTimeout of 22 means roughly 2.2 s of
    ''' waiting.
    ''' </summary>
    Private monitorTimer As New System.Timers.Timer
    ''' <summary>
    ''' Counted in 100 ms timer ticks, not milliseconds; the calling thread loads it and the timer
    ''' thread decrements it.
    ''' </summary>
    Private answerTimeout As Integer = 0                              'numero di ripetizioni/timeout dell'ultimo msg inviato
    ''' <summary>
    ''' Tick budget for repeated boot attempts on a named port in _boot_connect; 21 ticks is about
    ''' 2.1 s.
    ''' </summary>
    Private bootTimeout As Integer = 0                              'numero di ripetizioni invio nel BootMode
    Private Const BPS_9600 As Integer = 9600
    Private Const BPS_19200 As Integer = 19200
    Private Const BPS_115200 As Integer = 115200
    ''' <summary>
    ''' Limits used by Read_Multi_SysVar when grouping variables into one request: at most 63
    ''' variables and 254 data bytes per block.
    ''' </summary>
    Public Const NMAX_VAR_READ_MULTISYSVAR As UShort = 63
    Public Const NMAX_BYTE_DATI_RX_MULTISYSVAR As UShort = 254
    ''' <summary>
    ''' Millisecond values, though DELAY_50 also serves as a 50-tick answerTimeout in TryBootConnect
    ''' and DELAY_20 feeds the Read_Parameter timeout formula.
    ''' </summary>
    Private Const DELAY_10 As Integer = 10
    Private Const DELAY_20 As Integer = 20
    Private Const DELAY_50 As Integer = 50
    Private Const DELAY_100 As Integer = 100
    Private Const DELAY_200 As Integer = 200
    Private Const DELAY_300 As Integer = 300
    Private Const DELAY_500 As Integer = 500
    Private Const DELAY_1000 As Integer = 1000

    ''' <summary>
    ''' 8 × 1024 = 8192 bytes; Get_Calibration_8k reads this many, and Get_Calibration returns an
    ''' array of this size on success.
    ''' </summary>
    Public Const FLASH_8k As Integer = 8 * 1024       'cal.bin 8k

    ' Event Declaration 
    Public Event Read_MultiSysVar_Error As Read_MultiSysVar_ErrorEventHandler
    Public Event WriteParameter_Error As WriteParameter_ErrorEventHandler

    Private m_tracer As IEPR_Tracer
    ''' <summary>
    ''' Updated by every Get_Version call that does not throw, even with an empty result;
    ''' CurrentVersion exposes it only while the port is open and appConnected is set.
    ''' </summary>
    Private lastVersion As String = ""
    ''' <summary>
    ''' Connect clears bootConnected and Boot_Connect clears appConnected, so at most one of the two
    ''' flags is set through those calls; CloseComPort clears both.
    ''' </summary>
    Private appConnected As Boolean = False
    Private bootConnected As Boolean = False
    ''' <summary>
    ''' Attempts per block in ReadMultiSysVarBlock, set to 5 in the constructor.
    ''' </summary>
    Private maxRetries As Integer
    ''' <summary>
    ''' Becomes True on the first ByteReceived event and nothing here sets it back, so from then on
    ''' PollPort leaves reading to the port's own events.
    ''' </summary>
    Private serialEvents As Boolean = False

    ''' <summary>
    ''' Left-pads b with c up to d characters, e.g. FillLeft("7", "0"c, 3) gives "007"; when b is
    ''' already d characters or longer the loop runs zero times and b comes back unchanged.
    ''' </summary>
    Private Function FillLeft(b As String, c As Char, d As Integer) As String
        Dim e = ""
        For I = 1 To d - b.Length
            e += c
        Next
        e += b
        Return e
    End Function

    Public ReadOnly Property NoAnswerReceived As Boolean
        Get
            ' True only when is_ok is exactly 1; 0 and negative values both give False.
            Return msgRx.is_ok = 1
        End Get
    End Property

    Private Sub StartMonitor()
    End Sub
    ''' <summary>
    ''' Unlike OpenComPort, this lets exceptions from Open propagate so the connect and test methods
    ''' can turn a failed open into a reported error.
    ''' </summary>
    Private Sub OpenPort()
        Me.serialPort.Open()
    End Sub

    '**************
    ' CONSTUCTOR
    '**************
    Public Sub New(Optional tracer As IEPR_Tracer = Nothing)
        ' Five attempts per block for ReadMultiSysVarBlock.
        maxRetries = 5
        m_tracer = tracer
        ' Two receive events are hooked: ByteCollectionReceived delivers the data, while
        ' ByteReceived only sets serialEvents so the timer stops polling.
        serialPort = New CommonLibVB.SerialPortEx(True)
        AddHandler Me.serialPort.ByteCollectionReceived, AddressOf OnBytesReceived
        AddHandler Me.serialPort.ByteReceived, Sub(x) serialEvents = True
        Me.msgSender = New LC02_message_sender(Me.serialPort, Nothing)
        Me.m_worker = New WorkerHelper
        monitorTimer.AutoReset = True
        monitorTimer.Interval = 100
        ' The timer runs for the object's whole life, with the port open or closed; PollPort skips
        ' a closed port, but the timeouts keep counting down.
        monitorTimer.Start()
        AddHandler monitorTimer.Elapsed, AddressOf MonitorTimer_Elapsed
    End Sub


    '**************
    ' worker
    '**************
    Public Property Worker As WorkerHelper
        Get
            Return Me.m_worker
        End Get
        Set(value As WorkerHelper)
            ' Keep this non-null: ReportOk, ReportError, ReportCancelled and the status calls use
            ' m_worker without a check, and only IsCancelled tolerates Nothing.
            Me.m_worker = value
        End Set
    End Property

    '*********************************************************
    ' Specific property
    '*********************************************************
    Public Sub ChangeBps_9600()
        Me.ChangeBps(BPS_9600)
    End Sub
    Public Sub ChangeBps_19200()
        Me.ChangeBps(BPS_19200)
    End Sub
    Public Sub ChangeBps_115200()
        Me.ChangeBps(BPS_115200)
    End Sub
    Public Sub ChangeBps(bps As Integer)
        ' Changes only the local port's rate and sends nothing to the unit; Set_BitRate is the
        ' call that sends a bit-rate command, so the order of the two decides which side switches
        ' first.
        Me.serialPort.BaudRate = bps
    End Sub
    'ritorna il com port selezionato
    Public Function ComPort() As String
        ' Returns the configured name whether or not the port is open.
        Return Me.serialPort.PortName
    End Function

    Public ReadOnly Property ReturnCode() As Integer
        Get
            Return msgRx.ReturnCode
        End Get
    End Property
    ''' <summary>
    ''' Returns 0 if Ack OK.
    ''' Returns 1 if Nack.
    ''' Returns 2 Ack received but ReqEco error.
    ''' Returns 254 if not an answer for us.
    ''' Returns 255 no answer.
    ''' </summary>
    Public ReadOnly Property AckValue As LC02_message_received.AckValues
        Get
            Return Me.msgRx.AckValue
        End Get
    End Property

    '*******************************************************
    ' apertura della com port
    '********************************************************
    Public Sub OpenComPort()
        ' Open failures are swallowed, so callers learn the outcome only from IsOpen or the
        ' connection properties.
        If (serialPort.IsOpen = False) Then
            Try
                Me.serialPort.Open()
            Catch ex As Exception
            End Try
        End If
    End Sub
    Public Sub CloseComPort()
        If serialPort.IsOpen() Then
            Try
                serialPort.Close()
            Catch ex As Exception

            End Try
        End If
        ' The flags are cleared even when Close throws, so IsAppConnected and IsBootConnected read
        ' False after any close attempt.
        appConnected = False
        bootConnected = False
    End Sub

    ''' <summary>
    ''' Called on each timer tick. CompareExchange stores a-1 only if the field still holds a, so
    ''' when a waiting method reloads the timeout between the read and the write, the new value wins
    ''' instead of being overwritten. A field at 0 stays at 0.
    ''' </summary>
    Private Sub DecrementTimeouts()
        'timeout attesa risposta
        Dim a As Integer = answerTimeout
        If (a > 0) Then Interlocked.CompareExchange(answerTimeout, a - 1, a)
        'timeout attesa risposta nel bootmode
        Dim b As Integer = bootTimeout
        If (b > 0) Then Interlocked.CompareExchange(bootTimeout, b - 1, b)
    End Sub

    '#################################################
    ' Checks whether the received answer is according with the command sent
    '#################################################
    Private Function CheckAnswer(ByRef b() As Byte) As Boolean
        ' Accepts a reply only if positions 0, 1, 4 and 5 hold 4, 1, 0 and 4, and the byte sum of
        ' positions 0 through 6 equals position 3; the array needs at least seven elements.
        Dim c = If(b(0) = &H4 And b(1) = &H1 And b(4) = &H0 And b(5) = &H4, True, False)
        If (c = True) Then 'struttura corretta
            Dim d = b(3)
            Dim h As Byte = 0
            'somma dei byte
            For I = 0 To 6
                h += b(I)
            Next
            If h = d Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    '##################################################################################################
    ' metodi get/set buffer e variabili da stringa con offset compreso tra 0 e byte len inizializzato 
    '##################################################################################################
    Public ReadOnly Property BytesReceived() As Integer
        Get
            ' Number of bytes collected so far for the current reply.
            Return msgRx.RxMsgLength
        End Get
    End Property
    ''' <summary>
    ''' Runs on the port's event thread or, through PollPort, on the timer thread. Bytes that arrive
    ''' while serialCmd expects none (bytes_to_read 0 or less) are dropped rather than buffered for
    ''' a later command.
    ''' </summary>
    Private Sub OnBytesReceived(b As List(Of Byte))
        If serialCmd.bytes_to_read > 0 Then
            'leggo buffer lungo quanto il comando inviato
            For Each ho In b
                msgRx.add_byte(ho)
            Next
            ' The check happens only when the running length equals bytes_to_read at the end of a
            ' chunk; a chunk that carries the length past it does not trigger the check.
            If msgRx.RxMsgLength() = serialCmd.bytes_to_read Then
                If Me.m_tracer IsNot Nothing Then
                    ' The tracer is optional and receives the raw reply bytes with their length.
                    m_tracer.AddMessage(az.avt(8911), msgRx.rx_buffer, msgRx.RxMsgLength)
                End If
                ' msgRx evaluates the collected reply against the command that asked for it, and
                ' then the command itself is reset.
                msgRx.check(serialCmd)
                serialCmd.reset()
            End If
        End If
    End Sub

    '#####################################################################################################################################
    ' Access to local buffer of CL02_message_received Class (used for read/write operation)
    '#####################################################################################################################################
    Public Function Get_Local_Buffer() As Byte()
        ' Payload of the last completed reply, as msgRx holds it; the next command that clears or
        ' fills the buffer changes what it contains.
        Return Me.msgRx.local_buffer
    End Function
    Public Function Get_Local_Buffer_Len() As Integer
        Return Me.msgRx.local_buffer_len
    End Function
    Public Sub Copy_Local_Buffer(ByRef b() As Byte, dest_index As Integer, length As Integer)
        ' Copies length bytes from the start of the payload into b at dest_index; Array.Copy
        ' throws if either range is too short.
        Array.Copy(msgRx.local_buffer, 0, b, dest_index, length)
    End Sub


    Public Function Get_Local_Buffer_Byte(pos As UShort) As SByte
        Dim b As Short = Me.Get_Local_Buffer_UByte(pos)
        ' Reinterprets the unsigned byte as two's complement: 200 becomes 200 - 256 = -56, while
        ' 127 stays 127.
        If (b > 127) Then b -= 256
        Return b
    End Function

    Public Function Get_Local_Buffer_Word(pos As UShort) As Short
        Dim b As Integer = Me.Get_Local_Buffer_UWord(pos)
        ' Two's complement of the little-endian word: 65535 becomes -1 and 32768 becomes -32768.
        If (b > 32767) Then b -= 65536
        Return b
    End Function

    Public Function Get_Local_Buffer_Long(pos As UShort) As Int32
        ' Int64 holds the full unsigned value before the shift, so 4294967295 becomes -1 and
        ' 2147483648 becomes -2147483648.
        Dim b As Int64 = Me.Get_Local_Buffer_ULong(pos)
        If (b > 2147483647) Then b -= 4294967296L
        Return b
    End Function

    Public Function Get_Local_Buffer_UByte(pos As UShort) As Byte
        Return Me.msgRx.local_buffer(pos)
    End Function

    Public Function Get_Local_Buffer_UWord(pos As UShort) As UShort
        Dim b() As Byte = Me.msgRx.local_buffer
        ' Little-endian: with b(pos) = &H34 and b(pos + 1) = &H12 the result is &H1234 = 4660. 2 ^
        ' n is a Double, so the sum is formed in floating point and converted back, which is exact
        ' in this range.
        Return (b(pos) * 2 ^ 0 + b(pos + 1) * 2 ^ 8)
    End Function

    Public Function Get_Local_Buffer_ULong(pos As UShort) As UInt32
        Dim b() As Byte = Me.msgRx.local_buffer
        ' Little-endian over four bytes: &H78, &H56, &H34, &H12 gives &H12345678 = 305419896; pos
        ' + 3 must be inside the buffer.
        Return (b(pos) * 2 ^ 0 + b(pos + 1) * 2 ^ 8 + b(pos + 2) * 2 ^ 16 + b(pos + 3) * 2 ^ 24)
    End Function
    ''' <summary>
    ''' Get an unsigned 16 bit value. The least significant byte are sent first
    ''' </summary>
    ''' <param name="b"></param>
    ''' <param name="pos"></param>
    ''' <returns></returns>
    Public Shared Function Get_UWord(ByRef b() As Byte, pos As UShort) As UShort
        ' Same arithmetic as Get_Local_Buffer_UWord, applied to any array passed in.
        Return (b(pos) * 2 ^ 0 + b(pos + 1) * 2 ^ 8)
    End Function

    ''' <summary>
    ''' Get an unsigned 32 bit value. The least significant byte are sent first
    ''' </summary>
    ''' <param name="b"></param>
    ''' <param name="pos"></param>
    ''' <returns></returns>
    Public Shared Function Get_ULong(ByRef b() As Byte, pos As UShort) As UInt32
        ' Same arithmetic as Get_Local_Buffer_ULong, applied to any array passed in.
        Return (b(pos) * 2 ^ 0 + b(pos + 1) * 2 ^ 8 + b(pos + 2) * 2 ^ 16 + b(pos + 3) * 2 ^ 24)
    End Function
    'Legge una variabile con segno di var_size byte
    Public Function Get_Local_Buffer_Var(pos As UShort, var_size As UShort, var_signed As Boolean) As String
        ' The numeric result is converted to String by the return type. Sizes other than 1, 2 or 4
        ' fall through to the final Return 0, which the caller receives as "0".
        If var_signed = True Then
            Select Case var_size
                Case 1 : Return Me.Get_Local_Buffer_Byte(pos)
                Case 2 : Return Me.Get_Local_Buffer_Word(pos)
                Case 4 : Return Me.Get_Local_Buffer_Long(pos)
            End Select
        Else
            Select Case var_size
                Case 1 : Return Me.Get_Local_Buffer_UByte(pos)
                Case 2 : Return Me.Get_Local_Buffer_UWord(pos)
                Case 4 : Return Me.Get_Local_Buffer_ULong(pos)
            End Select
        End If
        Return 0
    End Function
    Public ReadOnly Property CurrentVersion() As String
        Get
            ' Empty unless the port is open and the app connection succeeded, even if lastVersion
            ' still holds an older value.
            If Me.serialPort.IsOpen Then
                If appConnected Then
                    Return lastVersion
                Else 'scheda non connessa 
                    Return ""
                End If
            Else 'porta com chiusa
                Return ""
            End If
        End Get
    End Property

    'ritorna true se è connessa una scheda app
    Public ReadOnly Property IsAppConnected() As Boolean
        Get
            ' Checks IsOpen live, so a port closed elsewhere reads as disconnected even if
            ' appConnected is still set.
            If (Me.serialPort.IsOpen() = True) Then
                Return appConnected
            Else 'porta com chiusa
                Return False
            End If
        End Get
    End Property

    'ritorna true se è connessa una scheda boot
    Public ReadOnly Property IsBootConnected() As Boolean
        Get
            ' Same live IsOpen check as IsAppConnected, applied to the boot flag.
            If (Me.serialPort.IsOpen() = True) Then
                Return bootConnected
            Else 'porta com chiusa
                Return False
            End If
        End Get
    End Property

    Public Function Connect(Optional user_com_port As String = "") As Boolean
        Try
            ' Any exception during the search counts as failure; bootConnected is cleared either
            ' way.
            Me.appConnected = ConnectApp(user_com_port)
        Catch ex As Exception
            Me.appConnected = False
        End Try
        bootConnected = False
        Return Me.appConnected
    End Function
    Private Function ConnectApp(b As String) As Boolean
        ' Choice of port: an already open port is tried as it is; otherwise the named port;
        ' otherwise the port saved by the last successful connect, then every name from
        ' SerialPortNameSelector in order. The saved port can be tried twice if it is also in the
        ' list. Cancellation is checked after each failed port.
        If Me.serialPort.IsOpen Then
            Return TryConnectApp()
        ElseIf b <> "" Then
            Return TryConnectApp(b)
        Else
            m_worker.ReportStatus(az.avt(8787))
            Dim c As String = ""
            c = Me.settings.Load_LastValidCom()
            'cerca di connetterti all'ultima valida altrimenti cerca tutte le porte
            c = c.Trim
            If (c <> "") Then
                If TryConnectApp(c) Then
                    Return True
                ElseIf IsCancelled() Then
                    Return ReportCancelled()
                End If
            End If
            Dim ms As List(Of System.String) = New CommonLibVB.SerialPortNameSelector().PortNames
            For Each port_name In ms
                If (TryConnectApp(port_name) = True) Then
                    Return True
                ElseIf IsCancelled() Then
                    Return ReportCancelled()
                End If
            Next
            ' Reached only after every listed port failed without a cancellation.
            Return ReportError(az.avt(13111))
        End If
    End Function


    ' apre la com port , manda il comando di connect , legge la versione e salva su xml 
    Private Function TryConnectApp(Optional b As String = "") As Boolean
        If (b <> "") Then
            ' The name is only replaced when one is given; with an empty argument the port keeps
            ' its current name.
            Me.serialPort.PortName = b
        End If
        Try
            Me.OpenPort()
        Catch ex As Exception
            Return ReportError(az.avt(8599) & b & az.avt(8593))
        End Try
        m_worker.ReportStatus(az.avt(8581) & Me.serialPort.PortName())
        ' App connections use 9600 bps, while TryBootConnect uses 19200 or 115200, so switching
        ' modes also changes the rate.
        Me.serialPort.BaudRate = BPS_9600
        Try
            Me.msgRx.reset()
            Me.serialCmd = msgSender.connect
            ' About 2.4 s for the connect reply to arrive.
            Me.answerTimeout = 24
            While (answerTimeout > 0)
                If (Me.msgRx.is_ok = 0) Then
                    ' A connect reply alone is not enough: Get_Version sends its own request,
                    ' resets msgRx and reloads answerTimeout to 22. If it returns empty,
                    ' answerTimeout has normally run down to 0 by then, so the outer loop ends and
                    ' the port is closed.
                    If (Me.Get_Version() <> "") Then
                        'scrive il dato in com.xml solo se è una scheda app
                        Me.settings.Save_LastValidCom(Me.serialPort.PortName())
                        Return ReportOk(az.avt(8678))
                    End If
                End If
                Thread.Sleep(4)
            End While
            ' Closing on failure frees the port for the next candidate and clears both connection
            ' flags.
            CloseComPort()
            Return ReportError(az.avt(8609))
        Catch ex As Exception
            CloseComPort()
            Return ReportError(az.avt(8651))
        End Try
    End Function

    'manda il msg di disconnect
    Public Function Disconnect() As Boolean
        ' Up to 6 attempts of 14 ticks, about 8.4 s in the worst case; the port stays open and
        ' appConnected is left as it was.
        For I = 1 To 6
            msgRx.reset()
            serialCmd = msgSender.disconnect
            Me.answerTimeout = 14
            While (answerTimeout > 0)
                If (Me.msgRx.is_ok = 0) Then Return True
                Thread.Sleep(4)
            End While
        Next
        'attesa risposta non avvenuta
        Return False
    End Function
    Public Function Force_Param_Save() As Boolean
        ' Up to 6 attempts of 22 ticks each, about 13.2 s before giving up.
        For I = 1 To 6
            msgRx.reset()
            serialCmd = msgSender.force_param_save()
            Me.answerTimeout = 22
            Do While (answerTimeout > 0)
                If (Me.msgRx.is_ok = 0) Then Return True
                Thread.Sleep(4)
            Loop
        Next
        'attesa risposta non avvenuta
        Return False
    End Function
    Public Function Force_Petrol() As Boolean
        For I = 1 To 6
            msgRx.reset()
            serialCmd = msgSender.force_petrol
            Me.answerTimeout = 22
            While (answerTimeout > 0)
                If (Me.msgRx.is_ok = 0) Then
                    ' Waits 21 ms more after the acknowledgement, so the next command starts at
                    ' least that long after it.
                    Thread.Sleep(21)
                    Return True
                End If
                Thread.Sleep(4)
            End While
        Next
        'attesa risposta non avvenuta
        Return False
    End Function

    Public Function Send_Custom_Msg(b As List(Of Byte), bytes_to_read As Int16, Optional timeout_ms As Integer = 500) As Boolean
        Me.msgRx.clear_local_buffer()
        Me.msgRx.reset()
        serialCmd = msgSender.send_custom_msg(b, bytes_to_read)
        ' timeout_ms / 100 is a Double rounded to Integer with banker's rounding: 500 gives 5
        ' ticks, 150 and 250 both give 2, and 50 or less gives 0, in which case the loop is
        ' skipped and False returns at once.
        Me.answerTimeout = timeout_ms / 100
        While (Me.answerTimeout > 0)
            If (Me.msgRx.is_ok = 0) Then Return True
            Thread.Sleep(4)
        End While
        'attesa risposta non avvenuta
        Return False
    End Function

    Public Function Set_BitRate(bps As String) As Boolean
        Me.msgRx.reset()
        ' Tells the unit only; the local port keeps its rate until ChangeBps is called.
        serialCmd = msgSender.setbitrate(bps)
        Me.answerTimeout = 22
        While (Me.answerTimeout > 0)
            If (msgRx.is_ok = 0) Then
                Return True
            End If
            Thread.Sleep(4)
        End While
        Return False
    End Function
    Public Function Set_BitRate_9600() As Boolean
        Return Me.Set_BitRate(az.avt(11496))
    End Function
    Public Function Send_Reset() As Boolean
        Me.msgRx.reset()
        ' Waits about 2.2 s for the unit to acknowledge the reset request.
        serialCmd = msgSender.reset
        Me.answerTimeout = 22
        While (Me.answerTimeout > 0)
            If (msgRx.is_ok = 0) Then
                Return True
            End If
            Thread.Sleep(4)
        End While
        Return False
    End Function

    Public Function Test_Inj(t As Byte) As Boolean
        Me.msgRx.reset()
        ' Same 22-tick acknowledgement wait as the other single-request commands; t is passed
        ' through unchanged.
        serialCmd = msgSender.test_inj(t)
        Me.answerTimeout = 22
        While (Me.answerTimeout > 0)
            If (msgRx.is_ok = 0) Then
                Return True
            End If
            Thread.Sleep(4)
        End While
        Return False
    End Function

    Public Function Read_Trac_Data() As Byte()
        ' Returns the first SERIAL_NUMBER_LENGTH payload bytes, or Nothing if no good reply came
        ' within 14 ticks.
        If ReadTracData() Then
            Dim b() As Byte = Nothing
            Dim c(max_Prog.SERIAL_NUMBER_LENGTH - 1) As Byte
            For I = 0 To max_Prog.SERIAL_NUMBER_LENGTH - 1
                c(I) = Me.Get_Local_Buffer_UByte(I)
            Next I
            b = c
            Return b
        End If
        Return Nothing
    End Function

    Private Function ReadTracData() As Boolean
        ' The buffer is cleared before the request so no bytes from an earlier reply can pass for
        ' trace data.
        Me.msgRx.clear_local_buffer()
        Me.msgRx.reset()
        serialCmd = msgSender.read_trac_data
        Me.answerTimeout = 14
        While (Me.answerTimeout > 0)
            If (msgRx.is_ok = 0) Then Return True
            Thread.Sleep(4)
        End While
        Return False
    End Function

    '*******************************************************
    ' nome e versione del soft eventualmente in memoria
    ' ritorna stringa vuota al posto di null se non trova il soft 
    ' e salva il risultato in lastVersion
    '********************************************************
    Public Function Get_Version() As String
        Try
            ' Any exception yields "" and leaves lastVersion as it was.
            Me.lastVersion = ReadVersion()
            Return Me.lastVersion
        Catch ex As Exception
            Return ""
        End Try
    End Function
    Private Function ReadVersion() As String
        Me.msgRx.reset()
        serialCmd = msgSender.version
        Me.answerTimeout = 22
        While (Me.answerTimeout > 0)
            If (msgRx.is_ok = 0) Then
                ' The version text is taken from the reply only once is_ok reads 0; a timeout
                ' gives "".
                Return msgRx.eval_version()
            End If
            Thread.Sleep(4)
        End While
        'attesa risposta non avvenuta
        Return ""
    End Function

    Public Function Set_Calibration_Name(offset As Int16, len As Byte, nome As String) As Boolean
        Try
            ' A name longer than len makes Calibration_Name_To_Bytes throw, which turns into False
            ' here.
            Dim p() As Byte = Calibration_Name_To_Bytes(nome, len)
            Return Me.Write_Parameter(offset, len, p)
        Catch ex As Exception
            Return False
        End Try
    End Function

    'messo trim sulla stringa ritornata
    Public Function Get_Calibration_Name(offset As Int16, len As Byte) As String
        Try
            ' Zero bytes are skipped wherever they appear, and Trim removes the space padding
            ' added by Calibration_Name_To_Bytes, so bytes 65, 66, 0, 32 give "AB".
            If (Read_Parameter(offset, len) = True) Then
                Dim ris As String = ""
                Dim b As Integer
                For I As Integer = 0 To len - 1
                    ' The string returned by Get_Local_Buffer_Var is converted back to Integer
                    ' here.
                    b = Get_Local_Buffer_Var(I, 1, False)
                    If (b <> 0) Then
                        ris &= Chr(b)
                    End If
                Next I
                Return ris.Trim
            Else
                Return ""
            End If
        Catch ex As Exception
            Return ""
        End Try
    End Function
    'legge 8k per trasferirli al main processor 
    Public Function Get_Calibration_8k() As Byte()
        m_worker.ReportStatus(az.avt(13145))
        ' Allows 56 failed blocks instead of 6 across the 32 blocks of 256 bytes that 8192 bytes
        ' need.
        If Me.Read_Parameter(0, FLASH_8k, 56) = True Then
            Dim b(FLASH_8k - 1) As Byte

            For I = 0 To FLASH_8k - 1
                Dim App As Byte = Me.Get_Local_Buffer_UByte(I)
                b(I) = App
            Next
            ReportOk(az.avt(13180))
            Return b
        Else
            ReportError(az.avt(13172))
            Return Nothing
        End If
    End Function
    'legge len byte della calibrazione per trasferirli al main processor 
    Public Function Get_Calibration(len As Integer) As Byte()
        m_worker.ReportStatus(az.avt(13145))
        If Me.Read_Parameter(0, len, 56) = True Then
            ' On success the array is always 8192 long: positions from len onward are zero, and
            ' when len exceeds 8192 only the first 8192 payload bytes are taken.
            Dim b(FLASH_8k - 1) As Byte

            For I = 0 To FLASH_8k - 1
                If I < len Then
                    Dim App As Byte = Me.Get_Local_Buffer_UByte(I)
                    b(I) = App
                Else
                    b(I) = 0
                End If
            Next
            ReportOk(az.avt(13180))
            Return b
        Else
            ReportError(az.avt(13172))
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' legge num_byte system variables a blocchi da 256 byte
    ''' </summary>
    ''' <param name="offset">offset iniziale</param>
    ''' <param name="num_byte">numero di byte da leggere</param>
    ''' <returns>true se ok</returns>
    Public Function Read_SysVar(offset As Integer, num_byte As Integer) As Boolean
        ' Blocks: 600 bytes gives 600 \ 256 + 1 = 3 blocks with 88 in the last; 512 gives 3, then
        ' a remainder of 0 drops it to 2. A count of 0 gives no blocks, so the loop is skipped and
        ' the method returns True.
        If (num_byte <= 65536) Then
            With Me.msgRx
                Dim num_block As UShort = num_byte \ 256 + 1
                Dim resto As Integer = num_byte Mod 256
                'se resto = 0 non faccio il ciclo 
                If (resto = 0) Then num_block -= 1
                Dim I_block As UShort = 0
                ' Failure budget shared by all blocks, not per block: a failed block is re-sent
                ' because I_block does not advance, and the sixth failure overall ends the read.
                Dim N_MAX_BYTE As Byte = 6
                .clear_local_buffer()
                While (I_block < num_block And N_MAX_BYTE > 0)
                    ' offset + I_block * 256 must stay within 0..65535, otherwise the conversion
                    ' to UShort throws OverflowException.
                    Dim pos As UShort = offset + I_block * 256
                    Dim nnb As Byte
                    ' Only the last block carries the remainder (88 in the 600-byte example);
                    ' earlier blocks, and the last block of an exact multiple of 256, send 0.
                    If (I_block = num_block - 1) Then nnb = num_byte Mod 256 Else nnb = 0
                    .reset()
                    serialCmd = msgSender.read_sysvar(I_block, pos, nnb, num_byte)
                    Me.answerTimeout = 14
                    Dim go As Boolean = False
                    ' After success the loop still sleeps once more before checking go again.
                    While (Me.answerTimeout > 0 And go = False)
                        If (msgRx.is_ok = 0) Then
                            go = True
                        End If
                        Thread.Sleep(4)
                    End While
                    If (go = True) Then
                        I_block += 1
                        ' Cancellation is checked only after a block succeeds, returning False
                        ' through ReportCancelled.
                        If (IsCancelled()) Then Return ReportCancelled()
                    Else
                        ReportError(az.avt(13162) & CStr(I_block))
                        'riduco il numero di tentativi rimanenti 
                        N_MAX_BYTE -= 1
                    End If
                End While
                ' True unless all six failures were used; a cancellation has already returned
                ' False.
                Return N_MAX_BYTE > 0
            End With
        Else
            Return False
        End If
    End Function
    Public Function Read_SysAss(offset As Integer, num_byte As Integer) As Boolean
        ' One request with no block splitting and no retry, waiting 14 ticks.
        With Me.msgRx
            .clear_local_buffer()
            .reset()
            serialCmd = msgSender.read_sysass(offset, num_byte)
            Me.answerTimeout = 14
            While (Me.answerTimeout > 0)
                If (msgRx.is_ok = 0) Then Return True
                Thread.Sleep(4)
            End While
            Return False
        End With
    End Function
    ' Legge un blocco di variabili; ad ogni errore solleva Read_MultiSysVar_Error
    Private Function ReadMultiSysVarBlock(b As UShort, ByRef c As List(Of cVar4)) As Boolean
        'TENTATIVI DI LETTURA Block
        Dim d As Byte = maxRetries
        ' Up to maxRetries attempts (5). A negative is_ok ends an attempt early instead of waiting
        ' out the 22 ticks.
        While (d > 0)
            With Me.msgRx
                'invio richiesta di lettura e aspetto 
                .clear_local_buffer()
                .reset()
                serialCmd = msgSender.read_multisysvar(b, c)
                Me.answerTimeout = 22
                While (answerTimeout > 0)
                    If (msgRx.is_ok = 0) Then
                        Return True
                    ElseIf (msgRx.is_ok < 0) Then
                        Exit While
                    End If
                    Thread.Sleep(4)
                End While
                'incremento il numero di errore e lo visualizzo
                ReportError(az.avt(12938) & CStr(b))
                'activate event 
                Dim dat_inv As New EventParam_Read_MultiSysVar_Error
                dat_inv.BytesReceived = msgRx.RxMsgLength
                dat_inv.ErrorCode = msgRx.is_ok
                ' A timeout shows as answerTimeout at 0; an early exit on a negative is_ok leaves
                ' ticks remaining and IsTimeout False.
                dat_inv.IsTimeout = answerTimeout = 0
                ' Counts attempts from 1: with maxRetries 5 the first failure reports 1 and the
                ' fifth reports 5.
                dat_inv.ErrorCounter = maxRetries - d + 1
                RaiseEvent Read_MultiSysVar_Error(Me, dat_inv)
                d -= 1
                If (IsCancelled()) Then Return ReportCancelled()
            End With
        End While
        Return False
    End Function
    ' Legge la lista di variabili dividendola in blocchi
    Public Function Read_Multi_SysVar(lista As List(Of cVar4)) As Boolean
        ' Groups the list in order and reads each group with ReadMultiSysVarBlock, stopping at the
        ' first block that fails; the final group is read after the loop, so an empty list still
        ' sends one request with block 0 and no variables.
        Dim block As UShort, block_size As UShort
        Dim list_I As List(Of cVar4)
        Dim I As Integer
        Dim status_ok As Boolean
        block = 0
        block_size = 0
        list_I = New List(Of cVar4)
        I = 0
        'cerco un blocco da leggere
        While (I < lista.Count)
            ' A variable goes into a new block when adding it would pass 254 bytes or 63
            ' variables. With 4-byte variables, the 64th sees 252 + 4 = 256 and a count of 64, so
            ' the first block holds 63. A single variable larger than 254 bytes makes an empty
            ' block be sent first.
            If ((block_size + lista(I).Size > LC02_exchanger.NMAX_BYTE_DATI_RX_MULTISYSVAR) Or list_I.Count + 1 > LC02_exchanger.NMAX_VAR_READ_MULTISYSVAR) Then
                'leggo il block 
                status_ok = Me.ReadMultiSysVarBlock(block, list_I)
                'se la lettura di un blocco ha successo
                If (status_ok = True) Then
                    block += 1
                    block_size = 0
                    list_I.Clear()
                Else
                    Return False
                End If
            End If
            ' After a flush the current variable starts the new block, so none is skipped.
            block_size += lista(I).Size
            list_I.Add(lista(I))
            I += 1
        End While
        'leggo i dati rimanenti
        Return Me.ReadMultiSysVarBlock(block, list_I)
    End Function
    'Legge un parametro di 1 byte
    Public Function Read_Parameter_U8(offset As Integer, ByRef b As Byte) As Boolean
        Try
            ' The byte goes through Get_Local_Buffer_Var's String result and back to Byte; any
            ' exception gives False.
            If (Me.Read_Parameter(offset, 1) = True) Then
                b = Me.Get_Local_Buffer_Var(0, 1, False)
                Return True
            End If
        Catch ex As Exception

        End Try
        Return False
    End Function
    ''' <summary>
    ''' legge num_byte parametri a blocchi da 256 byte
    ''' </summary>
    ''' <param name="offset">parametro iniziale</param>
    ''' <param name="num_byte">numero di byte da leggere</param>
    ''' <returns>true se ok</returns>
    Public Function Read_Parameter(offset As Integer, num_byte As Integer, Optional ByVal user_max_error As Byte = 0) As Boolean
        If (num_byte <= 65536) Then
            With Me.msgRx
                Dim num_block As UShort = num_byte \ 256 + 1
                Dim resto As Integer = num_byte Mod 256
                'se resto = 0 non faccio il ciclo 
                If (resto = 0) Then num_block -= 1
                Dim I_block As UShort = 0
                Dim N_MAX_BYTE As Byte = 6
                ' A non-zero user_max_error replaces the default budget of 6 failures shared by
                ' all blocks.
                If (user_max_error > 0) Then N_MAX_BYTE = user_max_error
                .clear_local_buffer()
                While (I_block < num_block And N_MAX_BYTE > 0)
                    Dim pos As UShort = offset + I_block * 256
                    Dim nnb As Byte
                    If (I_block = num_block - 1) Then nnb = num_byte Mod 256 Else nnb = 0
                    .reset()
                    serialCmd = msgSender.read_parameter(I_block, offset, nnb, num_byte)
                    ' In ticks: 20 × 10 / 9600 ≈ 0.02, so the sum rounds to 100 ticks, about 10 s,
                    ' at every supported baud rate.
                    Me.answerTimeout = DELAY_20 * 10 / serialPort.BaudRate + 100
                    Dim go As Boolean = False
                    While (Me.answerTimeout > 0 And go = False)
                        If (msgRx.is_ok = 0) Then
                            go = True
                        End If
                        Thread.Sleep(4)
                    End While
                    If (go = True) Then
                        I_block += 1
                        ' Cancellation is checked only after a successful block.
                        If (IsCancelled()) Then Return ReportCancelled()
                    Else
                        ReportError(az.avt(12964) & CStr(I_block))
                        'riduco il numero di tentativi rimanenti 
                        N_MAX_BYTE -= 1
                    End If
                End While
                Return N_MAX_BYTE > 0
            End With
        Else
            Return False
        End If
    End Function

    ' Scrive num_byte parametri a partire da offset a blocchi da 256 byte
    Public Function Write_Parameter(offset As Integer, num_byte As Integer, dati() As Byte) As Boolean
        ' Same block split as Read_SysVar (600 bytes → 3 blocks, last carrying 88), with a shared
        ' budget of six failed blocks; dati is handed whole to the command builder for each block.
        If (num_byte <= 65536) Then
            With Me.msgRx
                Dim num_block As UShort = num_byte \ 256 + 1
                Dim resto As Integer = num_byte Mod 256
                'se resto = 0 non faccio il ciclo 
                If (resto = 0) Then num_block -= 1
                Dim I_block As UShort = 0
                Dim N_MAX_BYTE As Byte = 6
                While (I_block < num_block And N_MAX_BYTE > 0)
                    Dim pos As UShort = offset + I_block * 256
                    Dim nnb As Byte
                    If (I_block = num_block - 1) Then nnb = num_byte Mod 256 Else nnb = 0
                    ' Cleared for every block so that an error echo read below comes from this
                    ' block's reply.
                    .clear_local_buffer()
                    .reset()
                    serialCmd = msgSender.write_parameter(I_block, offset, nnb, num_byte, dati)
                    Me.answerTimeout = 16
                    Dim go As Boolean = False
                    While (Me.answerTimeout > 0 And go = False)
                        If (msgRx.is_ok = 0) Then
                            go = True
                        ElseIf (msgRx.is_ok < 0) Then
                            Exit While
                        End If
                        Thread.Sleep(4)
                    End While
                    If (go = True) Then
                        I_block += 1
                        ' Progress is reported as the count of finished blocks out of num_block.
                        Me.m_worker.ReportStatus(az.avt(12997) & CStr(I_block) & az.avt(9665) & CStr(num_block))
                        If (IsCancelled()) Then Return ReportCancelled()
                    Else
                        Dim dat_inv As New EventParam_WriteParameter_Error
                        dat_inv.SentBlock = I_block
                        dat_inv.SentOffset = pos
                        ' A timeout fills the echo fields with -1. Otherwise they come from the
                        ' reply: with local_buffer(1) = 2 and local_buffer(4) = 16, EcoOffset is 2
                        ' × 256 + 16 = 528.
                        If (Me.answerTimeout = 0) Then
                            dat_inv.EcoBlock = -1
                            dat_inv.EcoOffset = -1
                            dat_inv.ErrorCode = -1
                            dat_inv.IsTimeout = True
                        Else
                            dat_inv.EcoBlock = Me.msgRx.local_buffer(0)
                            dat_inv.EcoOffset = Me.msgRx.local_buffer(1) * 256 + Me.msgRx.local_buffer(4)
                            dat_inv.ErrorCode = Me.msgRx.local_buffer(2)
                            dat_inv.IsTimeout = False
                        End If
                        RaiseEvent WriteParameter_Error(Me, dat_inv)
                        'riduco il numero di tentativi rimanenti 
                        N_MAX_BYTE -= 1
                    End If
                End While
                Return N_MAX_BYTE > 0
            End With
        Else
            Return False
        End If
    End Function
    Public Function Send_Reset_Diag_Command(offset As Int32, val_reset As Byte, val_normal As Byte) As Boolean
        ' Writes val_reset, waits about 1.4 s, then writes val_normal to the same offset; any
        ' failed write returns False at once, possibly leaving the reset value in place.
        Dim nB As Byte = 1
        Dim d() As Byte = New Byte(nB - 1) {}
        d(0) = val_reset
        If Me.Write_Parameter(offset, nB, d) = False Then
            Return False
        End If
        ' This wait only counts timer ticks and nothing is expected to arrive; it can be
        ' cancelled.
        Me.answerTimeout = 14
        While (Me.answerTimeout > 0)
            Thread.Sleep(4)
            If IsCancelled() = True Then
                Return ReportCancelled()
            End If
        End While
        d(0) = val_normal
        If Me.Write_Parameter(offset, nB, d) = False Then
            Return False
        End If
        Return True
    End Function

    'riempie con spazi fino a len byte
    Public Shared Function Calibration_Name_To_Bytes(nome As String, len As Byte) As Byte()
        ' ASCII bytes padded with spaces to len: "AB" with len 4 gives 65, 66, 32, 32. Characters
        ' outside ASCII become "?", and a name longer than len throws IndexOutOfRangeException.
        Dim senza_cd As Byte() = New System.Text.ASCIIEncoding().GetBytes(nome)
        Dim p(len - 1) As Byte
        For I = 0 To senza_cd.Length - 1
            p(I) = senza_cd(I)
        Next
        For I = senza_cd.Length To len - 1
            p(I) = Asc(" ")
        Next
        Return p
    End Function

    'Cancella il bank scelto
    Public Function Flash_Erase(bank As Byte) As Boolean
        ' Flash commands each clear the payload, send one request and wait about 1.4 to 1.6 s for
        ' the acknowledgement.
        msgRx.clear_local_buffer()
        msgRx.reset()
        serialCmd = msgSender.flash_erase(bank)
        Me.answerTimeout = 16
        While (Me.answerTimeout > 0)
            If (Me.msgRx.is_ok = 0) Then
                Return True
            End If
            Thread.Sleep(4)
        End While
        'attesa risposta non avvenuta
        Return False
    End Function
    Public Function Flash_SetAddr(address As UInt32) As Boolean
        msgRx.clear_local_buffer()
        msgRx.reset()
        serialCmd = msgSender.flash_setaddr(address)
        Me.answerTimeout = 14
        While (Me.answerTimeout > 0)
            If (Me.msgRx.is_ok = 0) Then
                Return True
            End If
            Thread.Sleep(4)
        End While
        'attesa risposta non avvenuta
        Return False
    End Function
    Public Function Flash_Read(num_byte As UInt16) As Boolean
        msgRx.clear_local_buffer()
        msgRx.reset()
        ' The request carries a count of 16-byte units: 256 bytes gives 16.
        serialCmd = msgSender.flash_read(num_byte / 16)
        Me.answerTimeout = 16
        While (Me.answerTimeout > 0)
            If (Me.msgRx.is_ok = 0) Then
                Return True
            End If
            Thread.Sleep(4)
        End While
        'attesa risposta non avvenuta
        Return False
    End Function
    Public Function Flash_Write(b() As Byte) As Boolean
        Me.msgRx.clear_local_buffer()
        Me.msgRx.reset()
        serialCmd = msgSender.flash_write(b)
        Me.answerTimeout = 16
        While (Me.answerTimeout > 0)
            If (Me.msgRx.is_ok = 0) Then
                Return True
            End If
            Thread.Sleep(4)
        End While
        'attesa risposta non avvenuta
        Return False
    End Function

    Public Function App_4B_Address_Read(address As UInt32, num_byte As Byte) As Boolean
        Me.msgRx.clear_local_buffer()
        Me.msgRx.reset()
        serialCmd = msgSender.address_read(address, num_byte)
        ' Same 100-tick result as Read_Parameter; the floor of 24 would only matter if that
        ' formula gave less.
        Me.answerTimeout = DELAY_20 * 10 / serialPort.BaudRate + 100
        If (Me.answerTimeout < 24) Then Me.answerTimeout = 24
        While (Me.answerTimeout > 0)
            If (Me.msgRx.is_ok = 0) Then
                Return True
            End If
            Thread.Sleep(4)
        End While
        'attesa risposta non avvenuta
        Return False
    End Function
    Public Function App_4B_Address_Write(address As UInt32, b() As Byte) As Boolean
        Me.msgRx.clear_local_buffer()
        Me.msgRx.reset()
        serialCmd = msgSender.address_write(address, b)
        Me.answerTimeout = 14
        While (Me.answerTimeout > 0)
            If (Me.msgRx.is_ok = 0) Then
                Return True
            End If
            Thread.Sleep(4)
        End While
        'attesa risposta non avvenuta
        Return False
    End Function
    'NELL'APPLICATIVO VIENE PASSATO IL NUMERO DI BYTE DA LEGGERE
    Public Function App_4B_Multi(m As IMultiAddr) As Boolean
        Me.msgRx.clear_local_buffer()
        Me.msgRx.reset()
        ' The request is built from the byte form of m.
        serialCmd = msgSender.address_read_multi(m.ToByteArray)
        Me.answerTimeout = DELAY_20 * 10 / serialPort.BaudRate + 100
        If (Me.answerTimeout < 24) Then Me.answerTimeout = 24
        While (Me.answerTimeout > 0)
            If (Me.msgRx.is_ok = 0) Then
                Return True
            End If
            Thread.Sleep(4)
        End While
        'attesa risposta non avvenuta
        Return False
    End Function

    Public Function Get_Diag_Data(num_diag As Byte) As Boolean
        msgRx.clear_local_buffer()
        msgRx.reset()
        ' Diagnostic reads share one pattern: clear the payload, send, wait 14 ticks, and leave
        ' the data in the local buffer for the accessors.
        serialCmd = msgSender.get_diag_data(num_diag)
        Me.answerTimeout = 14
        While (Me.answerTimeout > 0)
            If (Me.msgRx.is_ok = 0) Then
                Return True
            End If
            Thread.Sleep(4)
        End While
        'attesa risposta non avvenuta
        Return False
    End Function
    Public Function Get_Diag_DTC(max_diag_U32 As Byte) As Boolean
        msgRx.clear_local_buffer()
        msgRx.reset()
        serialCmd = msgSender.get_diag_dtc(max_diag_U32)
        Me.answerTimeout = 14
        While (Me.answerTimeout > 0)
            If (Me.msgRx.is_ok = 0) Then
                Return True
            End If
            Thread.Sleep(4)
        End While
        'attesa risposta non avvenuta
        Return False
    End Function
    Public Function Get_Diag_Freeze_Frame(freeze_frame_size As Integer, freeze_frame_num As Integer) As Boolean
        msgRx.clear_local_buffer()
        msgRx.reset()
        serialCmd = msgSender.get_diag_freeze_frame(freeze_frame_size, freeze_frame_num)
        Me.answerTimeout = 14
        While (Me.answerTimeout > 0)
            If (Me.msgRx.is_ok = 0) Then
                Return True
            End If
            Thread.Sleep(4)
        End While
        'attesa risposta non avvenuta
        Return False
    End Function

    Public Function Boot_Connect(devel_mode As Boolean, com_port As String) As Boolean
        Me.appConnected = False
        ' appConnected is cleared before the attempt so a failed boot connect leaves both flags
        ' False.
        Me.bootConnected = _boot_connect(devel_mode, com_port)
        Return Me.bootConnected
    End Function

    Public Function _boot_connect(devel_mode As Boolean, com_port As String) As Boolean
        ' Three paths: an open port gets one try; a named port is retried every 50 ms while
        ' bootTimeout lasts; otherwise the saved port, then every listed port, in repeated passes.
        If Me.serialPort.IsOpen Then
            Return TryBootConnect(devel_mode, com_port)
        ElseIf (com_port <> "") Then
            'Passato parametro come com port 
            bootTimeout = 21
            ' Each TryBootConnect call can itself wait up to 50 ticks, so the 21-tick budget
            ' really limits how many new attempts start, not the total time.
            While (bootTimeout > 0)
                If (TryBootConnect(devel_mode, com_port)) Then
                    Return True
                ElseIf IsCancelled() Then
                    Return ReportCancelled()
                Else
                    Thread.Sleep(DELAY_50)
                End If
            End While
        Else 'Non ho passato nessuna com port
            m_worker.ReportStatus(az.avt(8526))
            Dim c As String = ""
            c = Me.settings.Load_LastValidCom()
            'cerca di connetterti all'ultima valida altrimenti cerca tutte le porte

            c = c.Trim
            If (c <> "") Then
                If TryBootConnect(devel_mode, c) Then
                    Return True
                ElseIf IsCancelled() Then
                    Return ReportCancelled()
                End If
            End If
            Dim ms As List(Of String) = New CommonLibVB.SerialPortNameSelector().PortNames
            Dim I As Integer = 1
            While (True)
                For Each port_name In ms
                    If (TryBootConnect(devel_mode, port_name) = True) Then
                        Return True
                    ElseIf IsCancelled() Then
                        Return ReportCancelled()
                    End If
                Next
                Thread.Sleep(DELAY_50)
                I += 1
                If (I > 24) Then Exit While
            End While

        End If
        ' Also reached when the named-port retries use up bootTimeout.
        Return ReportError(az.avt(8565))
    End Function

    Private Function TryBootConnect(b As Boolean, c As String) As Boolean
        'se non passato la com port uso quella attuale 
        If (c <> "") Then
            ' An already open port is reused and keeps its name even if c differs.
            If (Not Me.serialPort.IsOpen) Then
                Me.serialPort.PortName = c
                Try
                    Me.OpenPort()
                Catch ex As Exception
                    Return ReportError(az.avt(8336) & c & az.avt(8593))
                End Try
            End If
        End If
        m_worker.ReportStatus(az.avt(8329) & Me.serialPort.PortName())
        ' The flag chooses 115200 bps when set and 19200 otherwise.
        If (b = True) Then
            Me.serialPort.BaudRate = BPS_115200
        Else
            Me.serialPort.BaudRate = BPS_19200
        End If
        Try
            Me.msgRx.reset()
            Me.serialCmd = msgSender.BOOT_connect
            ' DELAY_50 is used as a tick count here: 50 ticks, about 5 s.
            Me.answerTimeout = DELAY_50
            While (Me.answerTimeout > 0)
                If (Me.msgRx.is_ok = 0) Then
                    Return ReportOk(az.avt(8355))
                End If
                Thread.Sleep(4)
            End While
            ' Closing on failure lets the next attempt reopen the same or another port.
            CloseComPort()
            Return ReportError(az.avt(8402))
        Catch ex As Exception
            CloseComPort()
            Return ReportError(az.avt(8443))
        End Try
    End Function

    Public Function Boot_Disconnect() As Boolean
        Me.msgRx.reset()
        ' No reply is awaited: the port is closed right after the command is set.
        Me.serialCmd = msgSender.BOOT_disconnect
        Me.bootConnected = False
        CloseComPort()
        Return ReportOk(az.avt(13039))
    End Function

    Public Function Boot_Fast_Mode(fast_mode_on As Boolean) As Boolean
        Dim b As Byte = 0
        ' The command carries 1 when fast mode is requested, otherwise 0.
        If fast_mode_on Then b = 1
        Me.msgRx.reset()
        Me.serialCmd = msgSender.BOOT_fast_mode(b)
        'attende risposta per un tempo massimo
        Me.answerTimeout = 22
        While (Me.answerTimeout > 0)
            If (Me.msgRx.is_ok = 0) Then
                Return True
            End If
            Thread.Sleep(4)
        End While
        'attesa risposta non avvenuta o negativa
        Return False
    End Function

    Public Function Boot_Get_Boot_Rev() As String
        ' The boot query methods share a pattern: report status, send, wait 14 to 16 ticks, and on
        ' success report and decode the reply; on timeout they report an error and return an empty
        ' or default value.
        Me.m_worker.ReportStatus(az.avt(16056))
        Me.msgRx.reset()
        Me.serialCmd = msgSender.BOOT_get_boot_rev
        Me.answerTimeout = 14
        While (Me.answerTimeout > 0)
            If (Me.msgRx.is_ok = 0) Then
                ReportOk(az.avt(16093))
                Return Me.msgRx.eval_boot_rev
            End If
            Thread.Sleep(4)
        End While
        ReportError(az.avt(16075))
        Return ""
    End Function

    Public Function Boot_Get_Serial_Number() As Byte()
        Me.m_worker.ReportStatus(az.avt(16116))
        Me.msgRx.reset()
        Me.serialCmd = msgSender.BOOT_get_sn
        Me.answerTimeout = 16
        While (Me.answerTimeout > 0)
            If (Me.msgRx.is_ok = 0) Then
                ReportOk(az.avt(16093))
                Return Me.msgRx.eval_serial_number
            End If
            Thread.Sleep(4)
        End While
        ReportError(az.avt(16075))
        Return Nothing
    End Function

    Public Function Boot_Get_Ecu_Type() As String
        Me.m_worker.ReportStatus(az.avt(15891))
        Me.msgRx.reset()
        Me.serialCmd = msgSender.BOOT_get_ecu_type
        Me.answerTimeout = 14
        While (Me.answerTimeout > 0)
            If (Me.msgRx.is_ok = 0) Then
                ReportOk(az.avt(16093))
                Return Me.msgRx.eval_ecu_type
            End If
            Thread.Sleep(4)
        End While
        ReportError(az.avt(16075))
        Return Nothing
    End Function

    Public Function Boot_Get_Flashing_Date() As Byte()
        Me.m_worker.ReportStatus(az.avt(15928))
        Me.msgRx.reset()
        Me.serialCmd = msgSender.BOOT_get_flashing_date
        Me.answerTimeout = 14
        While (Me.answerTimeout > 0)
            If (Me.msgRx.is_ok = 0) Then
                ReportOk(az.avt(16093))
                ' Three bytes are taken from the reply.
                Return Me.msgRx.get_3_bytes()
            End If
            Thread.Sleep(4)
        End While
        ReportError(az.avt(16075))
        Return Nothing
    End Function

    Public Function Boot_Crc_16() As Byte()
        Me.m_worker.ReportStatus(az.avt(15960))
        Me.msgRx.reset()
        Me.serialCmd = msgSender.BOOT_crc_16
        Me.answerTimeout = 14
        While (Me.answerTimeout > 0)
            If (Me.msgRx.is_ok = 0) Then
                ReportOk(az.avt(16093))
                Return Me.msgRx.get_4_bytes()
            End If
            Thread.Sleep(4)
        End While
        ReportError(az.avt(16075))
        Return Nothing
    End Function

    Public Function Boot_Prog_State() As Byte
        Me.m_worker.ReportStatus(az.avt(15989))
        Me.msgRx.reset()
        Me.serialCmd = msgSender.BOOT_prog_state
        Me.answerTimeout = 14
        While (Me.answerTimeout > 0)
            If (Me.msgRx.is_ok = 0) Then
                ReportOk(az.avt(16093))
                ' Returns 0 when no reply arrives, so a caller cannot tell 0 from a reply from a
                ' timeout through this value.
                Return Me.msgRx.get_first_byte()
            End If
            Thread.Sleep(4)
        End While
        ReportError(az.avt(16075))
        Return 0
    End Function

    'codice 4 byte
    Public Function Boot_GM_Key_X2() As Byte()
        Me.m_worker.ReportStatus(az.avt(15761))
        Me.msgRx.reset()
        Me.serialCmd = msgSender.BOOT_gm_key_x2
        Me.answerTimeout = 14
        While (Me.answerTimeout > 0)
            If (Me.msgRx.is_ok = 0) Then
                ReportOk(az.avt(16093))
                Return Me.msgRx.get_4_bytes()
            End If
            Thread.Sleep(4)
        End While
        ReportError(az.avt(16075))
        Return Nothing
    End Function

    'seed 4 byte
    Public Function Boot_GM_Seed() As Byte()
        Me.m_worker.ReportStatus(az.avt(15797))
        Me.msgRx.reset()
        Me.serialCmd = msgSender.BOOT_gm_seed
        Me.answerTimeout = 14
        While (Me.answerTimeout > 0)
            If (Me.msgRx.is_ok = 0) Then
                ReportOk(az.avt(16093))
                Return Me.msgRx.get_4_bytes()
            End If
            Thread.Sleep(4)
        End While
        ReportError(az.avt(16075))
        Return Nothing
    End Function

    Public Function Boot_Get_Seed() As UInt32
        Me.msgRx.reset()
        Me.serialCmd = msgSender.BOOT_get_seed
        Me.answerTimeout = 14
        While (Me.answerTimeout > 0)
            If (Me.msgRx.is_ok = 0) Then
                ' 0 stands for both a zero seed and no reply.
                Return Me.msgRx.eval_U32()
            End If
            Thread.Sleep(4)
        End While
        Return 0
    End Function

    Public Function Boot_Unlock(unlock_code As UInt32) As Boolean
        Me.msgRx.reset()
        ' The code goes to the command through toByteL.
        Me.serialCmd = msgSender.BOOT_unlock(toByteL(unlock_code))
        Me.answerTimeout = 14
        While (Me.answerTimeout > 0)
            If (Me.msgRx.is_ok = 0) Then
                Return True
            End If
            Thread.Sleep(4)
        End While
        Return False
    End Function

    Public Function Boot_Save_App_Control_Params(p As LC02_app_control_param) As Boolean
        Me.msgRx.reset()
        Me.serialCmd = msgSender.BOOT_save_app_control_params(p.ToByteArray)
        Me.answerTimeout = 16
        While (Me.answerTimeout > 0)
            If (Me.msgRx.is_ok = 0) Then
                Return True
            End If
            Thread.Sleep(4)
        End While
        Return False
    End Function

    Public Function Boot_Save_App_Control_Params_XT(p As LC02_app_control_param_xt) As Boolean
        Me.msgRx.reset()
        Me.serialCmd = msgSender.BOOT_save_app_control_xt_params(p.ToByteArray)
        Me.answerTimeout = 21
        While (Me.answerTimeout > 0)
            If (Me.msgRx.is_ok = 0) Then
                Return True
            End If
            Thread.Sleep(4)
        End While
        Return False
    End Function

    Public Function Boot_Get_App_Control_Param(s As LC02_app_control_param_selector) As UInt32
        Me.msgRx.reset()
        Me.serialCmd = msgSender.BOOT_get_app_control_param(s)
        Me.answerTimeout = 16
        While (Me.answerTimeout > 0)
            If (Me.msgRx.is_ok = 0) Then
                Return Me.msgRx.eval_U32
            End If
            Thread.Sleep(4)
        End While
        Return 0
    End Function

    Public Function Boot_Read_Bank(nvm_num As Byte, nvm_offset As Integer) As Boolean
        Me.msgRx.clear_local_buffer()
        Me.msgRx.reset()
        Me.serialCmd = msgSender.BOOT_read_bank(nvm_num, nvm_offset)
        ' 81 ticks, about 8.1 s, the longest single wait in the class.
        Me.answerTimeout = 81
        While (Me.answerTimeout > 0)
            If (Me.msgRx.is_ok = 0) Then
                Return True
            End If
            Thread.Sleep(4)
        End While
        Return False
    End Function

    Public Function Boot_Crc32_Calc(block_num As Byte, bin_len As UInt32) As UInt32
        Me.msgRx.reset()
        ' bin_len goes to the command through toByteL; 0 is returned on timeout.
        Me.serialCmd = msgSender.BOOT_crc32_calc(block_num, toByteL(bin_len))
        Me.answerTimeout = 21
        While (Me.answerTimeout > 0)
            If (Me.msgRx.is_ok = 0) Then
                Return Me.msgRx.eval_U32
            End If
            Thread.Sleep(4)
        End While
        Return 0
    End Function

    Public Function Boot_Get_Crc32_Calc_Time() As UInt32
        Me.msgRx.reset()
        Me.serialCmd = msgSender.BOOT_get_crc32_calc_time
        Me.answerTimeout = 21
        While (Me.answerTimeout > 0)
            If (Me.msgRx.is_ok = 0) Then
                Return Me.msgRx.eval_U32
            End If
            Thread.Sleep(4)
        End While
        Return 0
    End Function

    Public Function Boot_Get_App_Status() As LC02_app_status
        Me.m_worker.ReportStatus(az.avt(15835))
        Me.msgRx.reset()
        Me.serialCmd = msgSender.BOOT_get_app_status
        Me.answerTimeout = 14
        While (Me.answerTimeout > 0)
            If (Me.msgRx.is_ok = 0) Then
                ReportOk(az.avt(16093))
                Return Me.msgRx.eval_app_status_from_boot
            End If
            Thread.Sleep(4)
        End While
        ReportError(az.avt(16075))
        ' 255 is returned on timeout.
        Return CType(CByte(255), LC02_app_status)
    End Function

    Public Function Boot_Read_Test_Status() As LC02_test_status
        Me.msgRx.reset()
        Me.serialCmd = msgSender.BOOT_read_test_status
        Me.answerTimeout = 14
        While (Me.answerTimeout > 0)
            If (Me.msgRx.is_ok = 0) Then
                Return Me.msgRx.eval_test_status_from_boot
            End If
            Thread.Sleep(4)
        End While
        ' Same 255 timeout result as Boot_Get_App_Status.
        Return CType(CByte(255), LC02_test_status)
    End Function

    Public Function Boot_Write_Test_Status(s As LC02_test_status) As Boolean
        Me.m_worker.ReportStatus(az.avt(15870))
        Me.msgRx.reset()
        Me.serialCmd = msgSender.BOOT_write_test_status(s)
        Me.answerTimeout = 14
        While (Me.answerTimeout > 0)
            If (Me.msgRx.is_ok = 0) Then
                Return ReportOk(az.avt(15840))
            End If
            Thread.Sleep(4)
        End While
        Return ReportError(az.avt(15632))
    End Function

    Public Function Boot_Erase_Blocks(blocks As LC02_flash_blocks) As Boolean
        Me.msgRx.reset()
        ' Only the erase byte of blocks is sent.
        Me.serialCmd = msgSender.BOOT_erase_blocks(blocks.EraseByte)
        Me.answerTimeout = 21
        While (Me.answerTimeout > 0)
            If (Me.msgRx.is_ok = 0) Then
                Return True
            End If
            Thread.Sleep(4)
        End While
        Return False
    End Function

    Public Function Boot_Set_Address(bank_num As Byte, bank_offset As Integer) As Boolean
        Me.msgRx.reset()
        Me.serialCmd = msgSender.BOOT_set_address(bank_num, bank_offset)
        Me.answerTimeout = 14
        While (Me.answerTimeout > 0)
            If (Me.msgRx.is_ok = 0) Then
                Return True
            End If
            Thread.Sleep(4)
        End While
        Return False
    End Function

    Public Function Boot_Write_4byte(b As Byte()) As Boolean
        Me.msgRx.reset()
        Me.serialCmd = msgSender.BOOT_write_4byte(b)
        Me.answerTimeout = 14
        While (Me.answerTimeout > 0)
            If (Me.msgRx.is_ok = 0) Then
                Return True
            End If
            Thread.Sleep(4)
        End While
        Return False
    End Function

    Public Function Boot_Erase_Flash_App(size As Byte()) As Boolean
        Me.msgRx.reset()
        Me.serialCmd = msgSender.BOOT_erase_flash_app(size)
        Me.answerTimeout = 21
        While (Me.answerTimeout > 0)
            If (Me.msgRx.is_ok = 0) Then
                Return True
            End If
            Thread.Sleep(4)
        End While
        Return False
    End Function

    Public Function Boot_Erase_Flash_Cal() As Boolean
        Me.msgRx.reset()
        Me.serialCmd = msgSender.BOOT_erase_flash_cal
        Me.answerTimeout = 16
        While (Me.answerTimeout > 0)
            If (Me.msgRx.is_ok = 0) Then
                Return True
            End If
            Thread.Sleep(4)
        End While
        Return False
    End Function

    Public Function Boot_Esito_Erase() As Boolean
        Me.msgRx.reset()
        Me.serialCmd = msgSender.BOOT_esito_erase
        Me.answerTimeout = 16
        While (Me.answerTimeout > 0)
            If (Me.msgRx.is_ok = 0) Then
                Return True
            End If
            Thread.Sleep(4)
        End While
        Return False
    End Function

    Public Function Boot_Download_Frame(ByRef buf() As Byte, buf_offset As Integer, buf_len As Integer) As Boolean
        Me.msgRx.reset()
        ' Returns True without waiting, so the caller must wait for the reply before queuing
        ' another frame; msgRx is reset so a later poll starts from a clean state.
        Me.serialCmd = msgSender.BOOT_download_frame(buf, buf_offset, buf_len)
        Return True
    End Function

    Public Function Boot_Download_Frame_XT(ByRef buf() As Byte, buf_offset As Integer, buf_len As Integer) As Boolean
        Me.msgRx.reset()
        ' Same frame send, but this variant waits up to 16 ticks for an acknowledgement.
        Me.serialCmd = msgSender.BOOT_download_frame_xt(buf, buf_offset, buf_len)
        Me.answerTimeout = 16
        While (Me.answerTimeout > 0)
            If (Me.msgRx.is_ok = 0) Then
                Return True
            End If
            Thread.Sleep(4)
        End While
        Return False
    End Function
    'manda un comando senza attendere risposta 
    Public Function Boot_Stop_Download(crc As UInt16) As Boolean
        Me.msgRx.reset()
        ' msgRx is reset, so any reply is collected fresh if the caller polls afterwards.
        Me.serialCmd = msgSender.BOOT_stop_download(crc)
        Return True
    End Function
    'controlla che il crc trasferito per intero sia uguale a quello calcolato
    Public Function Boot_Write_Check() As Boolean
        Me.msgRx.reset()
        ' Waits about 1.6 s for the unit's result.
        Me.serialCmd = msgSender.BOOT_write_check
        Me.answerTimeout = 16
        While (Me.answerTimeout > 0)
            If (Me.msgRx.is_ok = 0) Then
                Return True
            End If
            Thread.Sleep(4)
        End While
        Return False
    End Function


    ''##########################################################################################################

    Public Function TEST_Com_Port_Open(name As String) As Boolean
        ' Test sessions open at 19200 bps; an open failure gives False without any status report.
        Me.serialPort.PortName() = name
        Try
            Me.OpenPort()
        Catch ex As Exception
            Return False
        End Try
        Me.serialPort.BaudRate = BPS_19200
        Return True
    End Function
    Public Sub TEST_Com_Port_Close()
        Try
            ' CloseComPort already swallows Close errors; this also clears both connection flags.
            CloseComPort()
        Catch ex As Exception
        End Try
    End Sub

    Public Function TEST_Wait_Hello() As String
        ' The test methods wait up to 16 or 22 ticks for is_ok to read 0 and return the reply
        ' text, or "" on timeout.
        Me.msgRx.reset()
        Me.serialCmd = msgSender.TEST_wait_hello
        Me.answerTimeout = 16
        While (Me.answerTimeout > 0)
            If (Me.msgRx.is_ok = 0) Then
                Return Me.msgRx.eval_test_msg
            End If
            Thread.Sleep(4)
        End While
        Return ""
    End Function

    Public Function TEST_Hello() As String
        Me.msgRx.reset()
        Me.serialCmd = msgSender.TEST_hello
        Me.answerTimeout = 22
        While (Me.answerTimeout > 0)
            If (Me.msgRx.is_ok = 0) Then
                Return Me.msgRx.eval_test_msg
            End If
            Thread.Sleep(4)
        End While
        Return ""
    End Function

    Public Function TEST_Send_Custom_Msg(cmd_id As Byte, data As List(Of Byte)) As String
        Me.msgRx.reset()
        Me.serialCmd = msgSender.TEST_send_custom_msg(cmd_id, data)
        Me.answerTimeout = 22
        ' Always waits the full 22 ticks, then runs the reply check itself on whatever bytes
        ' arrived and resets the command, so the result reflects the collected bytes even when no
        ' complete reply came.
        While (Me.answerTimeout > 0)
            Thread.Sleep(4)
        End While
        Me.msgRx.check(serialCmd)
        Me.serialCmd.reset()
        Return Me.msgRx.eval_test_msg
    End Function

    Public Function TEST_Watchdog_Off() As String
        Me.msgRx.reset()
        Me.serialCmd = msgSender.TEST_watchdog_off
        Me.answerTimeout = 22
        While (Me.answerTimeout > 0)
            If (Me.msgRx.is_ok = 0) Then
                Return Me.msgRx.eval_test_msg
            End If
            Thread.Sleep(4)
        End While
        Return ""
    End Function

    Public Sub TEST_Delete_Me()
        Me.m_worker.ReportStatus(az.avt(12827))
        Me.msgRx.reset()
        Me.serialCmd = msgSender.TEST_delete_me
        Me.answerTimeout = 16
        ' Waits the full 16 ticks without looking at any reply.
        While (Me.answerTimeout > 0)
            Thread.Sleep(4)
        End While
    End Sub
    Public Function TEST_Read_Test_Status() As String
        Me.msgRx.reset()
        Me.serialCmd = msgSender.TEST_read_test_status
        Me.answerTimeout = 22
        While (Me.answerTimeout > 0)
            If (Me.msgRx.is_ok = 0) Then
                Return Me.msgRx.eval_test_msg
            End If
            Thread.Sleep(4)
        End While

        Return ""
    End Function

    Public Function TEST_Write_Test_Status(s As LC02_test_status) As String
        Me.msgRx.reset()
        Me.serialCmd = msgSender.TEST_write_test_status(s)
        Me.answerTimeout = 22
        While (Me.answerTimeout > 0)
            If (Me.msgRx.is_ok = 0) Then
                Return Me.msgRx.eval_test_msg
            End If
            Thread.Sleep(4)
        End While

        Return ""
    End Function

    Public Function TEST_Write_Trac_Data(s As LC02_serial_number) As String
        Me.m_worker.ReportStatus(az.avt(12810))
        Me.msgRx.reset()
        Me.serialCmd = msgSender.TEST_write_trac(s.ToEcuByte)
        Me.answerTimeout = 22
        While (Me.answerTimeout > 0)
            If (Me.msgRx.is_ok = 0) Then
                Return Me.msgRx.eval_test_msg
            End If
            Thread.Sleep(4)
        End While
        Return ""
    End Function

    Public Function TEST_Setup_Vref_Pwm(ch_num As Integer, set_point_mv As Integer) As String
        Me.msgRx.reset()
        Me.serialCmd = msgSender.TEST_setup_vref_pwm(ch_num, set_point_mv)
        Me.answerTimeout = 22
        While (Me.answerTimeout > 0)
            If (Me.msgRx.is_ok = 0) Then
                Return Me.msgRx.eval_test_msg
            End If
            Thread.Sleep(4)
        End While
        Return ""
    End Function

    Public Function TEST_Setup_Ginj_Current(ch_num As Integer, ginj_current As Integer) As String
        Me.msgRx.reset()
        Me.serialCmd = msgSender.TEST_setup_ginj_current(ch_num, ginj_current)
        Me.answerTimeout = 22
        While (Me.answerTimeout > 0)
            If (Me.msgRx.is_ok = 0) Then
                Return Me.msgRx.eval_test_msg
            End If
            Thread.Sleep(4)
        End While
        Return ""
    End Function

    Public Function TEST__eol_ginj_test_start(rpm As Integer, t As Byte) As String
        Me.msgRx.reset()
        Me.serialCmd = msgSender.TEST__eol_ginj_test_start(rpm, t)
        Me.answerTimeout = 22
        While (Me.answerTimeout > 0)
            If (Me.msgRx.is_ok = 0) Then
                Return Me.msgRx.eval_test_msg
            End If
            Thread.Sleep(4)
        End While
        Return ""
    End Function

    Public Function TEST__eol_ginj_test_stop() As String
        Me.msgRx.reset()
        Me.serialCmd = msgSender.TEST__eol_ginj_test_stop()
        Me.answerTimeout = 22
        While (Me.answerTimeout > 0)
            If (Me.msgRx.is_ok = 0) Then
                Return Me.msgRx.eval_test_msg
            End If
            Thread.Sleep(4)
        End While
        Return ""
    End Function

    Public Function TEST_Write_Trac_Data_GM(s As LC02_serial_number_gm) As String
        Me.msgRx.reset()
        Me.serialCmd = msgSender.TEST_write_trac_gm(s.ToEcuByteGM)
        Me.answerTimeout = 22
        While (Me.answerTimeout > 0)
            If (Me.msgRx.is_ok = 0) Then
                Return Me.msgRx.eval_test_msg
            End If
            Thread.Sleep(4)
        End While
        Return ""
    End Function

    Public Function TEST_Jump_In_Boot() As Boolean
        Me.msgRx.reset()
        Me.serialCmd = msgSender.TEST_jump_in_boot
        Me.answerTimeout = 22
        ' Waits the full 22 ticks and returns True whatever arrived.
        While (Me.answerTimeout > 0)
            Thread.Sleep(4)
        End While
        Return True
    End Function

    ''' <summary>
    ''' Reports the cancellation and returns False, so callers can write Return ReportCancelled().
    ''' </summary>
    Private Function ReportCancelled() As Boolean
        Me.m_worker.ReportStatus(az.avt(10226))
        Return False
    End Function

    ''' <summary>
    ''' Returns True so callers can report and return in one statement; an empty message is not
    ''' reported.
    ''' </summary>
    Private Function ReportOk(Optional b As String = "") As Boolean
        If (b <> "") Then Me.m_worker.ReportStatus(b)
        Return True
    End Function

    ''' <summary>
    ''' Returns False for the same one-statement pattern as ReportOk.
    ''' </summary>
    Private Function ReportError(Optional b As String = "") As Boolean
        If (b <> "") Then Me.m_worker.ReportStatus(b)
        Return False
    End Function

    Private Function IsCancelled() As Boolean
        ' Without a worker, nothing counts as cancelled.
        If Not (Me.m_worker Is Nothing) Then
            If Me.m_worker.IsCancelled Then
                Return True
            End If
        End If
        Return False
    End Function

    Private Sub MonitorTimer_Elapsed(a0 As Object, a1 As System.Timers.ElapsedEventArgs)
        ' Timeouts are counted down before the port is polled, both on the timer thread.
        DecrementTimeouts()
        PollPort()
    End Sub

    ''' <summary>
    ''' Where SerialPortEx never raises its receive events (Mono on Linux raises no DataReceived),
    ''' each monitor tick reads what the port holds.
    ''' </summary>
    Private Sub PollPort()
        ' Stops polling once the port has raised ByteReceived, and does nothing on a closed port.
        If serialEvents OrElse Not serialPort.IsOpen Then Exit Sub
        Dim n As Integer = serialPort.BytesToRead
        If n = 0 Then Exit Sub
        Dim b(n - 1) As Byte
        ' Read may return fewer bytes than requested, so only the first n are passed on.
        n = serialPort.Read(b, 0, n)
        OnBytesReceived(b.Take(n).ToList())
    End Sub

    ''' <summary>
    ''' Event handler signatures: the sender, then the error details.
    ''' </summary>
    Public Delegate Sub Read_MultiSysVar_ErrorEventHandler(p0 As Object, p1 As EventParam_Read_MultiSysVar_Error)
    Public Delegate Sub WriteParameter_ErrorEventHandler(p0 As Object, p1 As EventParam_WriteParameter_Error)
End Class
