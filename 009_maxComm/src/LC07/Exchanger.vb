' Drives an LC07 device over one serial port: it opens and configures the port, sends application,
' bootloader and test-jig commands, and waits for each reply. Almost every command method follows
' the same pattern. It resets the receiver, takes a SerialCommand from the MessageSender, loads
' the shared timeoutEcheggio counter, then polls every 50 ms until the receiver's is_ok becomes 0
' or a 10 ms timer has counted the counter down to zero. Incoming bytes arrive through
' serialByteCollectionReceived, which fills the MessageReceiver and checks the reply once the
' expected length is reached. Reply data is then read back through the GetRxDataBuffer helpers,
' and status text and cancellation go through the WorkerHelper.
Imports CommonLibVB
Imports System.IO.Ports
Imports System.Text

Namespace LC07
''' <summary>
''' One port, one sender, one receiver, one mSerialCmd and one countdown counter are shared by all
''' commands. Commands must therefore run one at a time: each one replaces mSerialCmd, resets the
''' receiver and reloads timeoutEcheggio, so a second command started meanwhile would take over the
''' first one's reply and countdown. Every wait loop treats an is_ok of 0 as success.
''' </summary>
Public Class Exchanger

#Region "VARIABILI"
    'oggetti seriale
    Private mUserSettings As New UserSettings(max_Comm.Logica.UserSettings_LC07_App_Filename)

    'impostazioni seriale
    Private mMsgTx As MessageSender = Nothing, mSerialCmd As New SerialCommand()

    'oggetto gestione RX
    Private mMsgRX As New MessageReceiver()   'receiver di messaggi

    ''' <summary>
    ''' Receives all status text. Only CheckIfNeedtoQuitOrAbort tests it for Nothing; every other
    ''' use calls ReportStatus on it directly.
    ''' </summary>
    Private mSerialWorkHelper As WorkerHelper   'per riporto status delle operazioni
    ''' <summary>
    ''' Opened by ComPort_Apply_Settings. Its speed is set after opening: 9600 for the application
    ''' connection and 19200 for boot and test-jig use.
    ''' </summary>
    Private mSerial As SerialPortEx     'oggetto per gestione invio/ricezione byte

    'tracer messaggi
    Private mIEPR_Tracer As IEPR_Tracer

    'status comm
    Private _timerCom As New Timers.Timer
    ''' <summary>
    ''' Countdown of the running command's reply wait, in ticks of the 10 ms timer: 22 means about
    ''' 220 ms nominal, 14 about 140 ms. Every command method reloads it, and Timeout_manage lowers
    ''' it.
    ''' </summary>
    Private timeoutEcheggio As Integer = 0
    ''' <summary>
    ''' Separate countdown, used only by _boot_connect to bound its retries on a named port.
    ''' </summary>
    Private timeoutRicezione As Integer = 0
    ''' <summary>
    ''' 9600 is forced by _connect_pc_only, and 19200 by _boot_connect_pc_only and
    ''' TEST_Com_Port_Open. 115200 is reachable only through ChangeBps_115200.
    ''' </summary>
    Private Const DEFAULT_BIT_RATE_LC07_9600 As Integer = 9600     'iniziale
    Private Const DEFAULT_BIT_RATE_LC07_19200 As Integer = 19200     'iniziale
    Private Const DEFAULT_BIT_RATE_LC07_115200 As Integer = 115200     'iniziale

    ''' <summary>
    ''' Per-block limits that Read_Multi_SysVar enforces when it groups variables: at most 63
    ''' variables and 254 data bytes in one MULTISYSVAR request.
    ''' </summary>
    Public Const NMAX_VAR_READ_MULTISYSVAR As UInt16 = 63
    Public Const NMAX_BYTE_DATI_RX_MULTISYSVAR As UInt16 = 254
    ''' <summary>
    ''' Interval of the countdown timer, which sets the 10 ms unit of timeoutEcheggio and
    ''' timeoutRicezione.
    ''' </summary>
    Private Const TIMEOUT_SCAN_COM_PORT_MS = 10

    Private Const TIMEOUT_UNIT_20_mS As Integer = 20    '10
    ''' <summary>
    ''' The 50 ms unit is the sleep of every polling loop. The 500 ms unit is the port read and
    ''' write timeout, and the 200 ms unit is the pause between boot-connect attempts.
    ''' </summary>
    Private Const TIMEOUT_UNIT_50_mS As Integer = 50    'base di attesa
    Private Const TIMEOUT_UNIT_100_mS As Integer = 100    '200 prima, siamo sicuri che, dopo 50ms DSP protegga, persino il puttanume dell'Asus
    Private Const TIMEOUT_UNIT_200_mS As Integer = 200    '200 prima, siamo sicuri che, dopo 50ms DSP protegga, persino il puttanume dell'Asus
    Private Const TIMEOUT_UNIT_300_mS As Integer = 300    '200 prima, siamo sicuri che, dopo 50ms DSP protegga, persino il puttanume dell'Asus
    Private Const TIMEOUT_UNIT_500_mS As Integer = 500    '200 prima, siamo sicuri che, dopo 50ms DSP protegga, persino il puttanume dell'Asus
    Private Const TIMEOUT_UNIT_1_S As Integer = 1000    '200 prima, siamo sicuri che, dopo 50ms DSP protegga, persino il puttanume dell'Asus
    ''' <summary>
    ''' Size in bytes of the calibration image that Get_Calibration_8k and Get_Calibration return.
    ''' </summary>
    Public Const FLASH_8k As Integer = 8192
#End Region

    ''' <summary>
    ''' Raised once for each failed attempt, not once for each operation, so a handler may see
    ''' several events before the call returns.
    ''' </summary>
    Public Event Read_MultiSysVar_Error As Read_MultiSysVar_ErrorEventHandler
    Public Event WriteParameter_Error As WriteParameter_ErrorEventHandler

#Region "Support functions"
    ''' <summary>
    ''' Prepends c until the result is len characters long. For example "7", "0"c, 3 gives "007". A
    ''' string already len characters or longer comes back unchanged, because the loop then runs
    ''' zero times.
    ''' </summary>
    Private Function String_Fill_Char_Left(ByVal s As String, ByVal c As Char, ByVal len As Integer) As String
        Dim result As String = ""

        For i = 0 To len - s.Length - 1
            result &= c
        Next
        Return result & s
    End Function

#End Region

    Public ReadOnly Property NoAnswerReceived As Boolean
        Get
            ' True only when is_ok equals exactly 1. The wait loops treat 0 as success and some of
            ' them treat negative values as a failed reply.
            Return mMsgRX.is_ok = 1
        End Get
    End Property

    Private Sub mSerial_TimeoutScan()

    End Sub

    ' impostazioni e apertura porta comm
    Private Sub ComPort_Apply_Settings()
        ' The 64 KiB buffers and 500 ms timeouts are set before Open, and Open is the last step.
        ' If Open throws, the exception goes to the caller, and every caller catches it and
        ' reports the port as failed.
        With mSerial
            .ReadBufferSize = 65536
            .ReadTimeout = TIMEOUT_UNIT_500_mS
            .WriteBufferSize = 65536
            .WriteTimeout = TIMEOUT_UNIT_500_mS
            .Open()
        End With
    End Sub

    '*******************************************************
    Public Sub New(Optional ByVal tracer As IEPR_Tracer = Nothing)

        'tustause handler
        mIEPR_Tracer = tracer

        'oggetto seriale per TX/RX con debugging PER ECOM O PER ENGINEERE ?
        mSerial = New SerialPortEx(EvsabexDeveloper_WinUsb.IsBypassed_WinUsb <> 0)
        ' Every chunk of received bytes goes to serialByteCollectionReceived, which is the only
        ' place where the receiver is fed outside TEST_Send_Custom_Msg.
        AddHandler mSerial.ByteCollectionReceived, AddressOf Me.serialByteCollectionReceived

        'crea sender di messaggi
        mMsgTx = New MessageSender(mSerial, Nothing)

        'work helper
        mSerialWorkHelper = New WorkerHelper()

        'avvia scan status comm
        Me._timerCom.AutoReset = True
        ' The timer restarts after each tick and runs for the whole life of the object. It is
        ' started before Elapsed is hooked, but both counters are still 0 at that point.
        Me._timerCom.Interval = TIMEOUT_SCAN_COM_PORT_MS
        Me._timerCom.Start()
        AddHandler Me._timerCom.Elapsed, AddressOf Me.Timeout_manage

    End Sub

    ' Worker
    Public Property Worker As WorkerHelper
        Get
            Return mSerialWorkHelper
        End Get
        Set(ByVal value As WorkerHelper)
            ' Replacing the helper redirects status reports and cancellation checks for every
            ' later call. A value of Nothing makes the ReportStatus calls throw.
            mSerialWorkHelper = value
        End Set
    End Property

    ' cambia bit rate comm
    Public Sub ChangeBps_9600()
        ' These change only the local port speed. Set_BitRate and Boot_Fast_Mode ask the device to
        ' change its speed, and both sides must end up at the same rate for replies to be read.
        Me.ChangeBps(DEFAULT_BIT_RATE_LC07_9600)
    End Sub
    Public Sub ChangeBps_19200()
        Me.ChangeBps(DEFAULT_BIT_RATE_LC07_19200)
    End Sub
    Public Sub ChangeBps_115200()
        Me.ChangeBps(DEFAULT_BIT_RATE_LC07_115200)
    End Sub
    ''' <summary>
    ''' No device command is sent here; the new rate applies to the bytes sent and received next.
    ''' </summary>
    Public Sub ChangeBps(ByVal bps As Integer)
        mSerial.BaudRate = bps
    End Sub

    ' com port name
    Public Function ComPort() As String
        Return mSerial.PortName
    End Function

    ' return code 
    Public ReadOnly Property ReturnCode As Int32
        Get
            Return mMsgRX.ReturnCode
        End Get
    End Property
    ' ack value 
    Public ReadOnly Property AckValue As MessageReceiver.AckValues
        Get
            Return mMsgRX.AckValue
        End Get
    End Property
    ' apertura porta comm
    Public Sub OpenComPort()
        ' Any open failure is swallowed, so callers must read IsOpen, IsAppConnected or
        ' IsBootConnected afterwards to learn whether it worked.
        If mSerial.IsOpen = False Then
            Try
                mSerial.Open()

            Catch e As Exception

            End Try
        End If
    End Sub
    Public Sub CloseComPort()
        ' Both connection flags are cleared even when the port was already closed or Close threw,
        ' so the IsAppConnected and IsBootConnected properties report False afterwards.
        If mSerial.IsOpen Then
            Try
                mSerial.Close()
            Catch e As Exception

            End Try
        End If
        App_Connected = False
        Boot_Connected = False
    End Sub
    ' gestione timeout
    Private Sub Timeout_manage()

        ' Lowers each non-zero counter by one per tick. CompareExchange stores the lowered value
        ' only if the counter still holds the value just read. If a command method has meanwhile
        ' reloaded the counter, for example to 22, the reload survives instead of being
        ' overwritten with the old value minus one.
        Dim echeggio As Integer = timeoutEcheggio
        If echeggio > 0 Then
            Threading.Interlocked.CompareExchange(timeoutEcheggio, echeggio - 1, echeggio)
        End If
        Dim ricezione As Integer = timeoutRicezione
        If ricezione > 0 Then
            Threading.Interlocked.CompareExchange(timeoutRicezione, ricezione - 1, ricezione)
        End If
    End Sub

    ''' <summary>
    ''' Accepts data only when bytes 0, 1, 4 and 5 hold &amp;H04, &amp;H01, &amp;H00 and &amp;H04,
    ''' and the byte sum of data(0) through data(6), which includes data(3) itself, equals data(3).
    ''' Data needs at least seven bytes, and the And operator evaluates every index test.
    ''' </summary>
    Private Function commandIsOk(ByRef data As Byte()) As Boolean

        Dim controllo As Boolean = False

        If data(0) = &H4 And data(1) = &H1 And data(4) = &H0 And data(5) = &H4 Then
            Dim lunghezza_messaggio As Byte = data(3)
            Dim checksum As Byte = 0
            For i As Integer = 0 To 6
                checksum = CByte(checksum + data(i))
            Next
            If checksum = lunghezza_messaggio Then
                controllo = True
            Else
                controllo = False
            End If

        End If
        Return controllo
    End Function

    ' lunghezza dati ricevuti 
    Public ReadOnly Property BytesReceived As Integer
        Get
            Return mMsgRX.RxMsgLength
        End Get
    End Property

    ''' <summary>
    ''' Bytes that arrive while no command expects a reply (bytes_to_read is 0) are dropped.
    ''' Otherwise the bytes are appended, and the reply is logged and checked when the received
    ''' length equals exactly the expected length. Check runs before mSerialCmd.reset(), so it still
    ''' sees the command's expectations. A chunk that takes the count past the expected length never
    ''' passes the equality test, so that reply is not checked and the waiting command runs out of
    ''' ticks.
    ''' </summary>
    Private Sub serialByteCollectionReceived(ByVal cmd_bytes As List(Of Byte))

        If mSerialCmd.bytes_to_read > 0 Then

            For Each b As Byte In cmd_bytes
                mMsgRX.add_byte(b)
            Next

            Dim length_rx As Integer = mMsgRX.RxMsgLength
            Dim length_atteso As Integer = mSerialCmd.bytes_to_read

            If length_rx = length_atteso Then

                'log del messaggio ricevuto
                If mIEPR_Tracer IsNot Nothing Then mIEPR_Tracer.AddMessage("Engineering msg", mMsgRX.rx_buffer, mMsgRX.RxMsgLength)

                'verifica se comando ricevuto è quello atteso
                mMsgRX.check(mSerialCmd)

                mSerialCmd.reset()

            End If

        End If

    End Sub
    ' accesso al buffer
    Public Function GetRxDataBuffer() As Byte()
        ' The readers below index this array directly, so any pos they get must lie inside it or
        ' an IndexOutOfRangeException follows.
        Return mMsgRX.rx_data_buffer
    End Function
    Public Function GetRxDataBufferLength() As Integer
        Return mMsgRX.rx_data_buffer_len
    End Function
    ''' <summary>
    ''' Copies from the start of the receive data buffer. Length must fit in both arrays, or
    ''' Array.Copy throws.
    ''' </summary>
    Public Sub CopyRxDataBuffer(ByRef dest As Byte(), ByVal dest_index As Integer, ByVal length As Integer)
        Array.Copy(mMsgRX.rx_data_buffer, 0, dest, dest_index, length)
    End Sub
    ' legge variabile da buffer
    Public Function GetRxDataBufferInt8(ByVal pos As UInt16) As SByte
        Dim out As Int16 = GetRxDataBufferUInt8(pos)
        If out > &H7F Then out -= 256
        Return out
    End Function
    ''' <summary>
    ''' Same conversion for 16 bits: a word of 65534 is above 32767, 65536 is subtracted, and the
    ''' result is -2.
    ''' </summary>
    Public Function GetRxDataBufferInt16(ByVal pos As UInt16) As Int16
        Dim out As Int32 = GetRxDataBufferUInt16(pos)
        If out > 32767 Then out -= UInt16.MaxValue + 1
        Return out
    End Function
    ''' <summary>
    ''' The Int64 intermediate holds values above Int32.MaxValue before the shift: 4294967295 minus
    ''' 4294967296 gives -1.
    ''' </summary>
    Public Function GetRxDataBufferInt32(ByVal pos As UInt16) As Int32
        Dim out As Int64 = GetRxDataBufferUInt32(pos)
        If out > Int32.MaxValue Then out -= UInt32.MaxValue + 1
        Return out
    End Function
    Public Function GetRxDataBufferUInt8(ByVal pos As UInt16) As Byte
        Return mMsgRX.rx_data_buffer(pos)
    End Function
    ''' <summary>
    ''' The byte at pos is the lower-order one, and the byte at pos+1 is scaled by
    ''' HARDCODED_BYTE_PER_WORD.
    ''' </summary>
    Public Function GetRxDataBufferUInt16(ByVal pos As UInt16) As UInt16
        With mMsgRX
            Return .rx_data_buffer(pos) + .rx_data_buffer(pos + 1) * HARDCODED_BYTE_PER_WORD
        End With
    End Function

    ''' <summary>
    ''' Only bytes pos, pos+1, pos+4 and pos+5 contribute, scaled by rising factors; bytes pos+2 and
    ''' pos+3 are not part of the value.
    ''' </summary>
    Public Function GetRxDataBufferUInt32(ByVal pos As UInt16) As UInt32
        With mMsgRX
            Return .rx_data_buffer(pos) + .rx_data_buffer(pos + 1) * HARDCODED_BYTE_PER_WORD + .rx_data_buffer(pos + 4) * HARDCODED_BYTE_PER_LONG + .rx_data_buffer(pos + 5) * HARDCODED_BYTE_PER_LLONG
        End With
    End Function

    ''' <summary>
    ''' Same combination as GetRxDataBufferUInt16, applied to a caller-supplied array.
    ''' </summary>
    Public Shared Function Get_UWord(ByRef b As Byte(), ByVal pos As UInt16) As UInt16
        Return b(pos) + b(pos + 1) * HARDCODED_BYTE_PER_WORD
    End Function

    ''' <summary>
    ''' Same four positions and factors as GetRxDataBufferUInt32, applied to a caller-supplied
    ''' array.
    ''' </summary>
    Public Shared Function Get_ULong(ByRef b As Byte(), ByVal pos As UInt16) As UInt32
        Return b(pos) + b(pos + 1) * HARDCODED_BYTE_PER_WORD + b(pos + 4) * HARDCODED_BYTE_PER_LONG + b(pos + 5) * HARDCODED_BYTE_PER_LLONG
    End Function

    ''' <summary>
    ''' Returns the decoded value as text through implicit conversion. A var_size other than 1, 2 or
    ''' 4 falls through and returns "0". Get_Calibration_Name and Read_Parameter_U8 convert this
    ''' text back into a number.
    ''' </summary>
    Public Function Get_Local_Buffer_Var(ByVal pos As UInt16, ByVal var_size As UInt16, ByVal var_signed As Boolean) As String
        If var_signed Then
            Select Case var_size
                Case 1
                    Return GetRxDataBufferInt8(pos)
                Case 2
                    Return GetRxDataBufferInt16(pos)
                Case 4
                    Return GetRxDataBufferInt32(pos)
            End Select
        Else
            Select Case var_size
                Case 1
                    Return GetRxDataBufferUInt8(pos)
                Case 2
                    Return GetRxDataBufferUInt16(pos)
                Case 4
                    Return GetRxDataBufferUInt32(pos)
            End Select
        End If
        Return 0
    End Function

#Region "COMANDI RECUPERO DATI IDENTIFICANTE VETTURA"

    ' ************************************************************************************
    Private _currentVersion As String = ""
    ''' <summary>
    ''' Reports the value cached by the last Get_Version, but only while the port is open and the
    ''' application flag is set; in every other case it returns "".
    ''' </summary>
    Public ReadOnly Property CurrentVersion() As String
        Get
            If mSerial.IsOpen Then
                If App_Connected Then Return _currentVersion
                Return ""
            Else
                Return ""
            End If
        End Get
    End Property

    '*******************************************************
    ' stato comunicazione
#End Region

    '*******************************************************
    Dim App_Connected As Boolean = False
    ''' <summary>
    ''' App_Connected is set by Connect and cleared by Boot_Connect and CloseComPort, so after any
    ''' of those calls it and Boot_Connected are never both True.
    ''' </summary>
    Public ReadOnly Property IsAppConnected() As Boolean
        Get
            If mSerial.IsOpen() Then
                Return App_Connected
            Else
                Return False
            End If

        End Get
    End Property

    Dim Boot_Connected As Boolean = False
    Public ReadOnly Property IsBootConnected() As Boolean
        Get
            If mSerial.IsOpen() Then
                Return Boot_Connected
            Else
                Return False
            End If
        End Get
    End Property


    '*******************************************************
    ' COMANDI APP
    ' connessioni seriali gestite con timeout automatico
    Public Function Connect(Optional ByVal user_com_port As String = "") As Boolean
        ' Any exception from the search counts as not connected. The boot flag is always cleared,
        ' because this path only establishes an application connection.
        Try
            App_Connected = _connect(user_com_port)
        Catch exc As Exception
            App_Connected = False
        End Try
        Boot_Connected = False
        Return App_Connected
    End Function
    ''' <summary>
    ''' An already open port is retried as it is, and a given port name is tried once. Otherwise the
    ''' saved last valid port is tried first, then every name from SerialPortNameSelector in turn.
    ''' After each failed attempt the worker is checked for cancellation, which ends the search with
    ''' False.
    ''' </summary>
    Private Function _connect(Optional ByVal user_com_port As String = "") As Boolean
        If mSerial.IsOpen Then
            Return _connect_pc_only("")
        Else
            If user_com_port <> "" Then
                Return _connect_pc_only(user_com_port)
            Else
                'proviamo a caricare l'ultima porta valida
                'per prima cosa cerchiamo l'ultima porta connessa andata a buon fine
                mSerialWorkHelper.ReportStatus("Autoconnect - Recupero ultima porta valida da connessione DB")
                ' Trimming makes a blank saved value skip straight to the port scan.
                Dim aCom As String = mUserSettings.Load_LastValidCom.Trim
                If aCom <> "" Then
                    '   trovato, proviamo ad aprire la porta se esiste 
                    If _connect_pc_only(aCom) Then
                        '       se riusciamo esci
                        Return True
                    Else
                        '       la gestione connetti test azzererà la config (timeout ==0)
                        If CheckIfNeedtoQuitOrAbort() Then Return _ConnectAborted
                    End If
                End If
                'scansioniamo le varie porte disponibili 
                For Each portName As String In New CommonLibVB.SerialPortNameSelector().PortNames

                    If _connect_pc_only(portName) Then
                        Return True
                    Else
                        If CheckIfNeedtoQuitOrAbort() Then Return _ConnectAborted
                    End If
                Next

                ' se sono qui, nulla da fare ...
                Return _ConnectKo("Com port not found")
            End If

        End If
    End Function

    ''' <summary>
    ''' An empty com_port keeps the current port name and whether it is open. A name is applied and
    ''' then the port is opened, which _connect does only while the port is closed. The speed is set
    ''' to 9600 after opening, whichever speed was in use before.
    ''' </summary>
    Private Function _connect_pc_only(Optional ByVal com_port As String = "") As Boolean

        If com_port <> "" Then
            With mSerial
                .PortName = com_port
                Try
                    Call ComPort_Apply_Settings()
                Catch exc As Exception
                    Return _ConnectKo(String.Concat("Failed opening COM port: ", com_port, "."))
                End Try
            End With
        End If
        mSerialWorkHelper.ReportStatus(String.Concat("Trying to connect on port ", mSerial.PortName))

        'default ==> LC07 firmware speed
        mSerial.BaudRate = DEFAULT_BIT_RATE_LC07_9600

        Try

            mMsgRX.reset()
            mSerialCmd = mMsgTx.connect()

            ' 24 ticks, about 240 ms nominal, for the connect echo.
            timeoutEcheggio = 24

            ' Get_Version resets the receiver, sends its own version command and reloads
            ' timeoutEcheggio to 22, so this loop continues on the version command's countdown. An
            ' empty version with ticks left makes the loop ask again. A version request that ran
            ' out of ticks leaves the counter at 0, which ends the loop.
            While timeoutEcheggio > 0

                'echeggio arrivato
                If mMsgRX.is_ok = 0 Then
                    'memorizza porta di lavoro su database
                    If Me.Get_Version <> "" Then
                        ' The port is saved only after a non-empty version, so a port that echoes
                        ' connect but gives no version is not remembered.
                        mUserSettings.Save_LastValidCom(mSerial.PortName)
                        Return _ConnectOK("App Connected")
                    End If
                End If
                Threading.Thread.Sleep(TIMEOUT_UNIT_50_mS)

            End While

            ' Closing also clears both flags and leaves the port closed, so the next candidate
            ' name can be applied and opened.
            CloseComPort()
            Return _ConnectKo("valid com port not detected at selected bit rate")

        Catch ex As Exception
            CloseComPort()
            Return _ConnectKo("Failure while trying to open COM port")
        End Try


    End Function

    ''' <summary>
    ''' Up to six attempts of 14 ticks each, about 140 ms nominal per attempt. Neither the port
    ''' state nor App_Connected is changed here.
    ''' </summary>
    Public Function Disconnect() As Boolean

        For count = 1 To 6

            mMsgRX.reset()
            mSerialCmd = mMsgTx.disconnect()

            timeoutEcheggio = 14

            While timeoutEcheggio > 0

                'echeggio arrivato
                If mMsgRX.is_ok = 0 Then
                    'verifica filtro nbyte
                    Return True
                End If

                Threading.Thread.Sleep(TIMEOUT_UNIT_50_mS)

            End While

        Next

        Return False

    End Function

    ''' <summary>
    ''' Up to six attempts of 22 ticks each; the first accepted reply returns True.
    ''' </summary>
    Public Function Force_Param_Save() As Boolean

        For count = 1 To 6

            mMsgRX.reset()
            mSerialCmd = mMsgTx.force_param_save()

            timeoutEcheggio = 22

            While timeoutEcheggio > 0

                'echeggio arrivato
                If mMsgRX.is_ok = 0 Then
                    'verifica filtro nbyte
                    Return True
                End If

                Threading.Thread.Sleep(TIMEOUT_UNIT_50_mS)

            End While

        Next

        Return False

    End Function

    ''' <summary>
    ''' Same retry scheme as Force_Param_Save, plus a 21 ms pause after the accepted reply before
    ''' returning.
    ''' </summary>
    Public Function Force_Petrol() As Boolean

        For count = 1 To 6

            mMsgRX.reset()
            mSerialCmd = mMsgTx.force_petrol()

            timeoutEcheggio = 22

            While timeoutEcheggio > 0

                'echeggio arrivato
                If mMsgRX.is_ok = 0 Then
                    Threading.Thread.Sleep(21)      'waiting risposta
                    'verifica filtro nbyte
                    Return True
                End If

                Threading.Thread.Sleep(TIMEOUT_UNIT_50_mS)

            End While

        Next

        Return False

    End Function

    ''' <summary>
    ''' The speed goes to the sender as text, and there is a single 22-tick window with no retry.
    ''' The local port keeps its current rate.
    ''' </summary>
    Public Function Set_BitRate(ByVal bps As String) As Boolean

        mMsgRX.reset()
        mSerialCmd = mMsgTx.setbitrate(bps)

        timeoutEcheggio = 22

        While timeoutEcheggio > 0

            'echeggio arrivato
            If mMsgRX.is_ok = 0 Then
                'verifica filtro nbyte
                Return True
            End If

            Threading.Thread.Sleep(TIMEOUT_UNIT_50_mS)

        End While

        Return False

    End Function

    Public Function Set_BitRate_9600() As Boolean

        Return Set_BitRate("9600")

    End Function

    ''' <summary>
    ''' Single attempt with a 22-tick window.
    ''' </summary>
    Public Function Send_Reset() As Boolean

        mMsgRX.reset()
        mSerialCmd = mMsgTx.reset()

        timeoutEcheggio = 22

        While timeoutEcheggio > 0

            'echeggio arrivato
            If mMsgRX.is_ok = 0 Then
                'verifica filtro nbyte
                Return True
            End If

            Threading.Thread.Sleep(TIMEOUT_UNIT_50_mS)

        End While

        Return False

    End Function

    ''' <summary>
    ''' Single attempt with a 22-tick window. The byte t goes unchanged to the sender's test_inj.
    ''' </summary>
    Public Function Test_Inj(ByVal t As Byte) As Boolean

        mMsgRX.reset()
        mSerialCmd = mMsgTx.test_inj(t)

        timeoutEcheggio = 22

        While timeoutEcheggio > 0

            'echeggio arrivato
            If mMsgRX.is_ok = 0 Then
                'verifica filtro nbyte
                Return True
            End If

            Threading.Thread.Sleep(TIMEOUT_UNIT_50_mS)

        End While

        Return False

    End Function

    ''' <summary>
    ''' Returns an 86-byte array (indices 0 to 85) holding the first LC02_serial_number.SIZE bytes
    ''' of the reply; later positions stay 0. A timeout returns Nothing.
    ''' </summary>
    Public Function Read_Trac_Data() As Byte()

        If Not _read_trac_data() Then Return Nothing

        'pesca dati
        Dim src(85) As Byte

        For i As Integer = 0 To LC02_serial_number.SIZE - 1
            src(i) = GetRxDataBufferUInt8(i)
        Next

        Return src
    End Function
    ''' <summary>
    ''' The data buffer is cleared before the request, so the bytes copied afterwards come only from
    ''' this reply.
    ''' </summary>
    Private Function _read_trac_data() As Boolean

        mMsgRX.clear_local_buffer()

        mMsgRX.reset()
        mSerialCmd = mMsgTx.read_trac_data()

        timeoutEcheggio = 14

        While timeoutEcheggio > 0

            'echeggio arrivato
            If mMsgRX.is_ok = 0 Then
                'verifica filtro nbyte
                Return True
            End If

            Threading.Thread.Sleep(TIMEOUT_UNIT_50_mS)

        End While

        Return False

    End Function

    ' **************************LEGGI VERSIONE FW LC07*************************
    Public Function Get_Version() As String
        ' The result is cached even when it is empty, so a failed read also clears what
        ' CurrentVersion reports. An exception returns "" and leaves the cache unchanged.
        Try
            _currentVersion = _get_version()
            Return _currentVersion
        Catch e As Exception
            Return ("")
        End Try

    End Function
    ' **************************LEGGI VERSIONE FW LC07*************************
    Private Function _get_version() As String

        ' eval_version decodes the reply. Running out of ticks returns "", which _connect_pc_only
        ' treats as no device on the port.
        mMsgRX.reset()
        mSerialCmd = mMsgTx.version()

        timeoutEcheggio = 22

        While timeoutEcheggio > 0

            'echeggio arrivato
            If mMsgRX.is_ok = 0 Then
                Return mMsgRX.eval_version()
            End If
            Threading.Thread.Sleep(TIMEOUT_UNIT_50_mS)

        End While

        Return ""

    End Function

    ''' <summary>
    ''' Any exception returns False instead of propagating, including the one thrown when the name
    ''' has more bytes than len.
    ''' </summary>
    Public Function Set_Calibration_Name(ByVal offset As Int16, ByVal len As Byte, ByVal nome As String) As Boolean
        Try
            ' conversione nome calibrazione
            Dim data As Byte() = Calibration_Name_To_Bytes(nome, len)

            ' invio pacchetto comando
            Return Write_Parameter(offset, len, data)

        Catch
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Reads len bytes at offset, then decodes buffer positions 0 to len-1, one byte at a time. Any
    ''' exception returns "".
    ''' </summary>
    Public Function Get_Calibration_Name(ByVal offset As Int16, ByVal len As Byte) As String

        Try
            ' chiamata comando
            If Not Read_Parameter(offset, len) Then Return ""

            ' scan parametri
            Dim out As String = ""
            For i As Integer = 0 To len - 1
                Dim c As Integer = Get_Local_Buffer_Var(i, 1, False)
                ' Zero bytes and the &H12 fill written by Calibration_Name_To_Bytes are dropped.
                ' Any other byte becomes a character before Trim, which removes only
                ' white space.
                If c <> 0 AndAlso c <> &H12 Then
                    out = String.Concat(out, Chr(c))
                End If
            Next
            Return out.Trim
        Catch
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Reads 8192 bytes from offset 0 and allows 56 failed block attempts instead of
    ''' DEFAULT_MAX_ERROR. The result is reported through the worker, and a failure returns Nothing.
    ''' </summary>
    Public Function Get_Calibration_8k() As Byte()

        mSerialWorkHelper.ReportStatus("Get_Calibration")

        If Not Read_Parameter(0, FLASH_8k, 56) Then
            _ConnectKo("Get_Calibration KO")
            Return Nothing
        End If

        Dim src(FLASH_8k - 1) As Byte

        For i As Integer = 0 To FLASH_8k - 1
            src(i) = GetRxDataBufferUInt8(i)
        Next

        _ConnectOK("Get_Calibration Completato")

        Return src

    End Function


    ''' <summary>
    ''' Provvede a leggere un dato di taratura nel tipo variabile, dalla sorgente 
    ''' determinata dalle specifiche HID
    ''' </summary>
    Public Function Get_Calibration(len As Integer) As Byte()

        ' Always returns an 8192-byte array: the first len bytes of the reply, then zeros. For
        ' example, len 6000 copies bytes 0 to 5999 and zero-fills 6000 to 8191. A len above 8192
        ' still yields only the first 8192 bytes.
        mSerialWorkHelper.ReportStatus("Get_Calibration")

        If Not Read_Parameter(0, len, 56) Then
            _ConnectKo("Get_Calibration KO")
            Return Nothing
        End If

        Dim src(FLASH_8k - 1) As Byte

        For i As Integer = 0 To FLASH_8k - 1
            If i < len Then
                src(i) = GetRxDataBufferUInt8(i)
            Else
                src(i) = 0
            End If
        Next

        _ConnectOK("Get_Calibration Completato")

        Return src
    End Function

    ''' <summary>
    ''' Conversione nome calibrazione in array di byte
    ''' </summary>
    Public Shared Function Calibration_Name_To_Bytes(ByVal nome As String, ByVal len As Byte) As Byte()

        ' copia caratteri in array valido
        Dim xName As Byte() = (New ASCIIEncoding).GetBytes(nome)

        ' preparo buffer con dato 0
        Dim data(len - 1) As Byte
        ' Characters outside ASCII have already become '?' in xName. The rest of data, up to len,
        ' is filled with &H12, so "AB" with len 4 gives hex 41 42 12 12. A name with more than len
        ' bytes indexes past data here and throws.
        For i As Integer = 0 To xName.Length - 1
            data(i) = xName(i)
        Next

        For i As Integer = xName.Length To len - 1
            data(i) = &H12
        Next

        Return data

    End Function

    ' **************************SYSVAR************************
    Public Function Read_SysVar(ByVal offset As Integer, ByVal num_byte As Integer) As Boolean
        ' Splits num_byte into PARAM_BLOCK_SIZE blocks: num_byte \ size + 1 blocks, one fewer on
        ' an exact multiple. Calling the block size B, 2B+5 bytes need 3 blocks and the last
        ' request carries 5 as its size. 2B bytes need 2 blocks, and every request carries 0. Zero
        ' bytes gives 0 blocks, so nothing is sent and the result is just max_error > 0.
        Dim n_block, i_block, num_rep_block As UInt16
        Dim dimensione, max_error As Byte

        If num_byte > 65536 Then Return False

        'recupera numero blocchi
        n_block = CUShort(num_byte \ PARAM_BLOCK_SIZE + 1)
        If num_byte Mod PARAM_BLOCK_SIZE = 0 Then n_block -= 1

        i_block = 0

        ' limite errori
        max_error = DEFAULT_MAX_ERROR

        ' pulizia buffer dati ricezione
        mMsgRX.clear_local_buffer()

        While i_block < n_block And max_error > 0

            ' invio pacchetto dati
            num_rep_block = CUShort(offset + i_block * PARAM_BLOCK_SIZE)

            ' Only the last block carries a size, the remainder num_byte Mod PARAM_BLOCK_SIZE; the
            ' others send 0. Each request also carries the block index, the absolute offset of
            ' that block and the total length.
            If i_block = n_block - 1 Then
                dimensione = CByte(num_byte Mod PARAM_BLOCK_SIZE)
            Else
                dimensione = 0
            End If

            mMsgRX.reset()
            mSerialCmd = mMsgTx.read_sysvar(CByte(i_block), num_rep_block, dimensione, CUShort(num_byte))

            'attesa della risposta
            timeoutEcheggio = 14
            Dim is_ok As Boolean = False
            ' The loop sleeps once more after success, so each accepted block costs at least one
            ' 50 ms poll.
            While timeoutEcheggio > 0 And Not is_ok

                ' stati di risposta
                If mMsgRX.is_ok = 0 Then is_ok = True
                Threading.Thread.Sleep(TIMEOUT_UNIT_50_mS)
            End While

            ' A timeout resends the same block and uses up one unit of the error budget. Successes
            ' never restore the budget, so it limits failures over the whole transfer, not per
            ' block.
            If is_ok Then
                i_block += 1
                If CheckIfNeedtoQuitOrAbort() Then Return _ConnectAborted
            Else
                ' controllo se operazione in timeout
                _ConnectKo(String.Concat("Timeout waiting response sysvar block num. ", CStr(i_block)))
                max_error -= 1
            End If

        End While

        Return max_error > 0

    End Function

    ''' <summary>
    ''' Single request. num_byte must fit in a Byte and offset in a UInt16, because CByte and
    ''' CUShort throw OverflowException on larger values.
    ''' </summary>
    Public Function Read_SysAss(ByVal offset As Integer, ByVal num_byte As Integer) As Boolean

        mMsgRX.clear_local_buffer()

        mMsgRX.reset()
        mSerialCmd = mMsgTx.read_sysass(CUShort(offset), CByte(num_byte))

        timeoutEcheggio = 14

        While timeoutEcheggio > 0

            'echeggio arrivato
            If mMsgRX.is_ok = 0 Then
                Return True
            End If

            Threading.Thread.Sleep(TIMEOUT_UNIT_50_mS)

        End While

        Return False

    End Function

    ''' <summary>
    ''' The flash commands use one attempt each and clear the data buffer first; erase, read and
    ''' write wait 16 ticks, set-address 14.
    ''' </summary>
    Public Function Flash_Erase(ByVal bank As Byte) As Boolean

        mMsgRX.clear_local_buffer()

        mMsgRX.reset()
        mSerialCmd = mMsgTx.flash_erase(bank)

        timeoutEcheggio = 16

        While timeoutEcheggio > 0

            'echeggio arrivato
            If mMsgRX.is_ok = 0 Then
                Return True
            End If

            Threading.Thread.Sleep(TIMEOUT_UNIT_50_mS)

        End While

        Return False

    End Function

    Public Function Flash_SetAddr(ByVal address As UInt32) As Boolean

        mMsgRX.clear_local_buffer()

        mMsgRX.reset()
        mSerialCmd = mMsgTx.flash_setaddr(address)

        timeoutEcheggio = 14

        While timeoutEcheggio > 0

            'echeggio arrivato
            If mMsgRX.is_ok = 0 Then
                Return True
            End If

            Threading.Thread.Sleep(TIMEOUT_UNIT_50_mS)

        End While

        Return False

    End Function

    ''' <summary>
    ''' The / operator yields a Double that is converted implicitly to the sender's parameter, so a
    ''' num_byte that is not a multiple of FLASH_READ_WRITE_STEP is rounded.
    ''' </summary>
    Public Function Flash_Read(ByVal num_byte As UInt16) As Boolean

        mMsgRX.clear_local_buffer()

        mMsgRX.reset()
        mSerialCmd = mMsgTx.flash_read(num_byte / FLASH_READ_WRITE_STEP)

        timeoutEcheggio = 16

        While timeoutEcheggio > 0

            'echeggio arrivato
            If mMsgRX.is_ok = 0 Then
                Return True
            End If

            Threading.Thread.Sleep(TIMEOUT_UNIT_50_mS)

        End While

        Return False

    End Function

    Public Function Flash_Write(ByVal b As Byte()) As Boolean

        mMsgRX.clear_local_buffer()

        mMsgRX.reset()
        mSerialCmd = mMsgTx.flash_write(b)

        timeoutEcheggio = 16

        While timeoutEcheggio > 0

            'echeggio arrivato
            If mMsgRX.is_ok = 0 Then
                Return True
            End If

            Threading.Thread.Sleep(TIMEOUT_UNIT_50_mS)

        End While

        Return False

    End Function
    ' **************************SYSVAR************************
    Public Function App_4B_Address_Read(ByVal address As UInt32, ByVal num_byte As Byte) As Boolean
        ' The data buffer is cleared before the request, so GetRxDataBuffer* afterwards returns
        ' only the bytes of this read.
        mMsgRX.clear_local_buffer()
        mMsgRX.reset()
        mSerialCmd = mMsgTx.address_read(address, num_byte)
        ' 18 / BaudRate + 10 gives 10 at any usual speed (at 9600 it is 10.0019, which CInt makes
        ' 10), so the 24-tick floor is the wait that applies in practice.
        timeoutEcheggio = CInt(18 / mSerial.BaudRate + 10)
        If timeoutEcheggio < 24 Then timeoutEcheggio = 24
        While timeoutEcheggio > 0
            'echeggio arrivato
            If mMsgRX.is_ok = 0 Then
                Return True
            End If

            Threading.Thread.Sleep(TIMEOUT_UNIT_50_mS)
        End While
        Return False

    End Function

    ''' <summary>
    ''' Uses a fixed 14-tick wait, whereas the address read gets at least 24 ticks.
    ''' </summary>
    Public Function App_4B_Address_Write(ByVal address As UInt32, ByVal b As Byte()) As Boolean

        mMsgRX.clear_local_buffer()

        mMsgRX.reset()
        mSerialCmd = mMsgTx.address_write(address, b)

        timeoutEcheggio = 14

        While timeoutEcheggio > 0

            'echeggio arrivato
            If mMsgRX.is_ok = 0 Then
                Return True
            End If

            Threading.Thread.Sleep(TIMEOUT_UNIT_50_mS)

        End While

        Return False

    End Function
    ''' <summary>
    ''' The address list is serialised by m.ToByteArray, and the wait has the same 24-tick floor as
    ''' App_4B_Address_Read.
    ''' </summary>
    Public Function App_4B_Multi(ByVal m As IMultiAddr) As Boolean
        mMsgRX.clear_local_buffer()
        mMsgRX.reset()
        mSerialCmd = mMsgTx.address_read_multi(m.ToByteArray)
        timeoutEcheggio = CInt(18 / mSerial.BaudRate + 10)
        If timeoutEcheggio < 24 Then timeoutEcheggio = 24
        While timeoutEcheggio > 0
            'echeggio arrivato
            If mMsgRX.is_ok = 0 Then
                Return True
            End If

            Threading.Thread.Sleep(TIMEOUT_UNIT_50_mS)
        End While
        Return False

    End Function

    ''' <summary>
    ''' Diagnostic reads use one attempt, a 14-tick wait and a data buffer cleared first, so the
    ''' reply data can be read back afterwards.
    ''' </summary>
    Public Function Get_Diag_Data(ByVal num_diag As Byte) As Boolean

        mMsgRX.clear_local_buffer()

        mMsgRX.reset()
        mSerialCmd = mMsgTx.get_diag_data(num_diag)

        timeoutEcheggio = 14

        While timeoutEcheggio > 0

            'echeggio arrivato
            If mMsgRX.is_ok = 0 Then
                Return True
            End If

            Threading.Thread.Sleep(TIMEOUT_UNIT_50_mS)

        End While

        Return False

    End Function

    Public Function Get_Diag_DTC(ByVal max_diag_U32 As Byte) As Boolean

        mMsgRX.clear_local_buffer()

        mMsgRX.reset()
        mSerialCmd = mMsgTx.get_diag_dtc(max_diag_U32)

        timeoutEcheggio = 14

        While timeoutEcheggio > 0

            'echeggio arrivato
            If mMsgRX.is_ok = 0 Then
                Return True
            End If

            Threading.Thread.Sleep(TIMEOUT_UNIT_50_mS)

        End While

        Return False

    End Function

    Public Function Get_Diag_Freeze_Frame(ByVal freeze_frame_size As Integer, ByVal freeze_frame_num As Integer) As Boolean

        mMsgRX.clear_local_buffer()

        mMsgRX.reset()
        mSerialCmd = mMsgTx.get_diag_freeze_frame(freeze_frame_size, freeze_frame_num)

        timeoutEcheggio = 14

        While timeoutEcheggio > 0

            'echeggio arrivato
            If mMsgRX.is_ok = 0 Then
                Return True
            End If

            Threading.Thread.Sleep(TIMEOUT_UNIT_50_mS)

        End While

        Return False

    End Function

    '*******************************************************
    ' BOOT - GESTIONE COMANDI BOOTLOADER
    ' connessioni seriali gestite con timeout automatico
    Public Function Boot_Connect(ByVal com_port As String) As Boolean
        ' The application flag is cleared before any attempt, so a failed boot connection leaves
        ' both flags False.
        App_Connected = False
        Boot_Connected = _boot_connect(com_port)
        Return Boot_Connected
    End Function

    ''' <summary>
    ''' An open port is tried once as it is. A named port is retried with 200 ms pauses while the
    ''' 21-tick timeoutRicezione budget lasts. The timer also counts during each attempt, which
    ''' alone can wait up to 17 ticks, so few attempts fit. Without a name, the saved port is tried
    ''' first, then every port name in up to 24 rounds with 200 ms between rounds.
    ''' </summary>
    Public Function _boot_connect(ByVal com_port As String) As Boolean
        Dim count As Integer

        If mSerial.IsOpen Then
            Return _boot_connect_pc_only(com_port)
        Else
            If com_port <> "" Then
                timeoutRicezione = 21
                While timeoutRicezione > 0
                    'proviamo "al volo" la porta indicata
                    If _boot_connect_pc_only(com_port) Then
                        Return True
                    Else
                        If CheckIfNeedtoQuitOrAbort() Then Return _ConnectAborted
                    End If
                    Threading.Thread.Sleep(TIMEOUT_UNIT_200_mS)
                End While

                ' se sono qui, nulla da fare ...
                Return _ConnectKo("BOOT mode not supported")
            Else
                'proviamo a caricare l'ultima porta valida
                'per prima cosa cerchiamo l'ultima porta connessa andata a buon fine
                mSerialWorkHelper.ReportStatus("Autoconnect - Recupero ultima porta valida da connessione DB")
                Dim aCom As String = mUserSettings.Load_LastValidCom.Trim
                If aCom <> "" Then
                    If _boot_connect_pc_only(aCom) Then
                        Return True
                    Else
                        If CheckIfNeedtoQuitOrAbort() Then Return _ConnectAborted
                    End If
                End If

                'scansioniamo le varie porte disponibili 
                Dim portNames As List(Of String) = New CommonLibVB.SerialPortNameSelector().PortNames
                ' Port names are listed once before the rounds, so a port that appears during the
                ' scan is not tried.
                For count = 1 To 24
                    For Each portName As String In portNames

                        If _boot_connect_pc_only(portName) Then
                            Return True
                        Else
                            If CheckIfNeedtoQuitOrAbort() Then Return _ConnectAborted
                        End If
                    Next
                    Threading.Thread.Sleep(TIMEOUT_UNIT_200_mS)
                Next

                ' se sono qui, nulla da fare ...
                Return _ConnectKo("BOOT mode not supported")

            End If
        End If

    End Function

    ''' <summary>
    ''' A name is applied only while the port is closed; on an open port the current one is reused
    ''' whatever name is passed. Any failure closes the port, which lets the next retry apply a name
    ''' and open it again.
    ''' </summary>
    Private Function _boot_connect_pc_only(ByVal com_port As String) As Boolean

        If com_port <> "" Then
            If Not mSerial.IsOpen Then
                mSerial.PortName = com_port
                Try
                    Call ComPort_Apply_Settings()
                Catch exc As Exception
                    Return _ConnectKo(String.Concat("Failed opening COM port: ", com_port, "."))
                End Try
            End If
        End If
        mSerialWorkHelper.ReportStatus(String.Concat("Trying BOOT connection on port ", mSerial.PortName))

        ' Set after opening, so the bootloader is addressed at 19200 whatever speed was used
        ' before.
        mSerial.BaudRate = DEFAULT_BIT_RATE_LC07_19200
        Try

            mMsgRX.reset()
            mSerialCmd = mMsgTx.BOOT_connect()

            ' 17 ticks, about 170 ms nominal, for the boot echo.
            timeoutEcheggio = 17

            While timeoutEcheggio > 0

                'echeggio arrivato
                If mMsgRX.is_ok = 0 Then
                    Return _ConnectOK("BOOT Connected")
                End If
                Threading.Thread.Sleep(TIMEOUT_UNIT_50_mS)

            End While

            CloseComPort()
            Return _ConnectKo("BOOT port not responding")

        Catch ex As Exception
            CloseComPort()
            Return _ConnectKo("Failure while opening BOOT port")
        End Try

    End Function

    ''' <summary>
    ''' No echo is awaited: the request goes out, the port is closed and True is returned in every
    ''' case.
    ''' </summary>
    Public Function Boot_Disconnect() As Boolean

        mMsgRX.reset()
        mSerialCmd = mMsgTx.BOOT_disconnect()

        Boot_Connected = False

        CloseComPort()

        Return _ConnectOK("BOOT Disconnected")

    End Function


    ''' <summary>
    ''' Only asks the bootloader to change speed; the local port rate is changed separately through
    ''' ChangeBps.
    ''' </summary>
    Public Function Boot_Fast_Mode(ByVal speed_num As Byte) As Boolean

        mMsgRX.reset()
        mSerialCmd = mMsgTx.BOOT_fast_mode(speed_num)

        timeoutEcheggio = 22

        While timeoutEcheggio > 0

            'echeggio arrivato
            If mMsgRX.is_ok = 0 Then
                'verifica filtro nbyte
                Return True
            End If

            Threading.Thread.Sleep(TIMEOUT_UNIT_50_mS)

        End While

        Return False

    End Function

    ''' <summary>
    ''' eval_U32 decodes the seed from the accepted reply.
    ''' </summary>
    Public Function Boot_Get_Seed() As UInt32

        mMsgRX.reset()
        mSerialCmd = mMsgTx.BOOT_get_seed()

        timeoutEcheggio = 14

        While timeoutEcheggio > 0

            'echeggio arrivato
            If mMsgRX.is_ok = 0 Then
                'verifica filtro nbyte
                Return mMsgRX.eval_U32()
            End If

            Threading.Thread.Sleep(TIMEOUT_UNIT_50_mS)

        End While

        ' A timeout returns 0, the same value as a seed of 0, so the result alone cannot tell the
        ' two apart.
        Return 0

    End Function


    ''' <summary>
    ''' Single 14-tick attempt. unlock_code passes through Math.Abs before it reaches the sender.
    ''' </summary>
    Public Function Boot_Unlock(ByVal unlock_code As UInt32) As Boolean

        mMsgRX.reset()
        mSerialCmd = mMsgTx.BOOT_unlock(Math.Abs(unlock_code))

        timeoutEcheggio = 14

        While timeoutEcheggio > 0

            'echeggio arrivato
            If mMsgRX.is_ok = 0 Then
                'verifica filtro nbyte
                Return True
            End If

            Threading.Thread.Sleep(TIMEOUT_UNIT_50_mS)

        End While

        Return False

    End Function
    ''' <summary>
    ''' Single attempt with a 21-tick wait.
    ''' </summary>
    Public Function Boot_Erase(ByVal sector_num As Byte) As Boolean

        mMsgRX.reset()
        mSerialCmd = mMsgTx.BOOT_erase(sector_num)

        timeoutEcheggio = 21

        While timeoutEcheggio > 0

            'echeggio arrivato
            If mMsgRX.is_ok = 0 Then
                'verifica filtro nbyte
                Return True
            End If

            Threading.Thread.Sleep(TIMEOUT_UNIT_50_mS)

        End While

        Return False

    End Function

    ''' <summary>
    ''' Sends buf_len bytes of buf starting at buf_offset, for address addr; single 16-tick attempt.
    ''' </summary>
    Public Function Boot_Write(ByVal buf As Byte(), ByVal buf_offset As Integer, ByVal buf_len As Integer, ByVal addr As UInt32) As Boolean

        mMsgRX.reset()
        mSerialCmd = mMsgTx.BOOT_write(buf, buf_offset, buf_len, Math.Abs(addr))

        timeoutEcheggio = 16

        While timeoutEcheggio > 0

            'echeggio arrivato
            If mMsgRX.is_ok = 0 Then
                'verifica filtro nbyte
                Return True
            End If

            Threading.Thread.Sleep(TIMEOUT_UNIT_50_mS)

        End While

        Return False

    End Function

    Public Function Boot_Read(ByVal len As UInt16, ByVal addr As UInt32) As Boolean

        mMsgRX.clear_local_buffer()

        mMsgRX.reset()
        mSerialCmd = mMsgTx.BOOT_read(len, Math.Abs(addr))

        ' 81 ticks, about 810 ms nominal, is the longest wait in the class. The data buffer was
        ' cleared first, so the read data can be fetched afterwards.
        timeoutEcheggio = 81

        While timeoutEcheggio > 0

            'echeggio arrivato
            If mMsgRX.is_ok = 0 Then
                Return True
            End If

            Threading.Thread.Sleep(TIMEOUT_UNIT_50_mS)

        End While

        Return False

    End Function

#Region "TEST STOCCASUO PER IL TEST JIG"
    '*******************************************************
    '*******************************************************
    ' TEST - GESTIONE COMANDI TEST JIG
    ' connessioni seriali aperte senza timeout
    '*******************************************************
    Public Function TEST_Com_Port_Open(ByVal name As String) As Boolean

        ' Opens the named port at 19200 without any handshake and without touching the connection
        ' flags, which keep their previous values.
        mSerial.PortName = name

        Try
            Call ComPort_Apply_Settings()
        Catch
            Return False
        End Try

        mSerial.BaudRate = DEFAULT_BIT_RATE_LC07_19200
        Return True

    End Function

    ''' <summary>
    ''' CloseComPort already swallows Close errors, and it also clears both connection flags.
    ''' </summary>
    Public Sub TEST_Com_Port_Close()

        Try
            Call CloseComPort()
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Returns the decoded test message, or "" when the 16 ticks run out.
    ''' </summary>
    Public Function TEST_Wait_Hello() As String

        mMsgRX.reset()
        mSerialCmd = mMsgTx.TEST_wait_hello()

        timeoutEcheggio = 16

        While timeoutEcheggio > 0

            'echeggio arrivato
            If mMsgRX.is_ok = 0 Then
                Return mMsgRX.eval_test_msg()
            End If

            Threading.Thread.Sleep(TIMEOUT_UNIT_50_mS)

        End While

        Return ""


    End Function

    ''' <summary>
    ''' Same as TEST_Wait_Hello, but with a 22-tick window.
    ''' </summary>
    Public Function TEST_Hello() As String

        mMsgRX.reset()
        mSerialCmd = mMsgTx.TEST_hello()

        timeoutEcheggio = 22

        While timeoutEcheggio > 0

            'echeggio arrivato
            If mMsgRX.is_ok = 0 Then
                Return mMsgRX.eval_test_msg()
            End If

            Threading.Thread.Sleep(TIMEOUT_UNIT_50_mS)

        End While

        Return ""


    End Function
    ''' <summary>
    ''' Always waits the full 22 ticks, then runs check and reset on the command itself instead of
    ''' relying on the receive handler. The decoded message is returned whether or not a complete
    ''' reply arrived.
    ''' </summary>
    Public Function TEST_Send_Custom_Msg(ByVal cmd_id As Byte, ByVal data As List(Of Byte)) As String
        'avvio invio comando
        mMsgRX.reset()
        mSerialCmd = mMsgTx.TEST_send_custom_msg(cmd_id, data)

        'attesa durata timeout
        timeoutEcheggio = 22
        While timeoutEcheggio > 0

            Threading.Thread.Sleep(TIMEOUT_UNIT_50_mS)

        End While

        'valutazione esito comando
        mMsgRX.check(mSerialCmd)
        mSerialCmd.reset()


        Return mMsgRX.eval_test_msg()
    End Function


    Public Function TEST_Watchdog_Off() As String

        mMsgRX.reset()
        mSerialCmd = mMsgTx.TEST_watchdog_off()

        timeoutEcheggio = 22

        While timeoutEcheggio > 0

            'echeggio arrivato
            If mMsgRX.is_ok = 0 Then
                Return mMsgRX.eval_test_msg()
            End If

            Threading.Thread.Sleep(TIMEOUT_UNIT_50_mS)

        End While

        Return ""


    End Function

    ''' <summary>
    ''' The reply is never examined; the method only reports a status and then blocks for 16 ticks.
    ''' </summary>
    Public Sub TEST_Delete_Me()

        mSerialWorkHelper.ReportStatus("TEST_Register_Start")

        mMsgRX.reset()
        mSerialCmd = mMsgTx.TEST_delete_me()

        timeoutEcheggio = 16

        While timeoutEcheggio > 0
            Threading.Thread.Sleep(TIMEOUT_UNIT_50_mS)
        End While

    End Sub

    Public Function TEST_Read_Test_Status() As String

        mMsgRX.reset()
        mSerialCmd = mMsgTx.TEST_read_test_status()

        timeoutEcheggio = 22

        While timeoutEcheggio > 0

            'echeggio arrivato
            If mMsgRX.is_ok = 0 Then
                Return mMsgRX.eval_test_msg()
            End If

            Threading.Thread.Sleep(TIMEOUT_UNIT_50_mS)

        End While

        Return ""


    End Function

    Public Function TEST_Write_Test_Status(ByVal s As LC02_test_status) As String

        mMsgRX.reset()
        mSerialCmd = mMsgTx.TEST_write_test_status(s)

        timeoutEcheggio = 22

        While timeoutEcheggio > 0

            'echeggio arrivato
            If mMsgRX.is_ok = 0 Then
                Return mMsgRX.eval_test_msg()
            End If

            Threading.Thread.Sleep(TIMEOUT_UNIT_50_mS)

        End While

        Return ""


    End Function

    ''' <summary>
    ''' The record is serialised by ToEcuByte before sending. The result is the decoded test
    ''' message, or "" after 22 ticks.
    ''' </summary>
    Public Function TEST_Write_Trac_Data(ByVal s As LC02_serial_number) As String

        mSerialWorkHelper.ReportStatus("********************BEGIN TEST_Write_Trac_Data********************")

        mMsgRX.reset()
        mSerialCmd = mMsgTx.TEST_write_trac(s.ToEcuByte())

        timeoutEcheggio = 22

        While timeoutEcheggio > 0

            'echeggio arrivato
            If mMsgRX.is_ok = 0 Then
                Return mMsgRX.eval_test_msg()
            End If

            Threading.Thread.Sleep(TIMEOUT_UNIT_50_mS)

        End While

        Return ""

    End Function

    Public Function TEST_Setup_Vref_Pwm(ByVal ch_num As Integer, ByVal set_point_mv As Integer) As String

        mMsgRX.reset()
        mSerialCmd = mMsgTx.TEST_setup_vref_pwm(ch_num, set_point_mv)

        timeoutEcheggio = 22

        While timeoutEcheggio > 0

            'echeggio arrivato
            If mMsgRX.is_ok = 0 Then
                Return mMsgRX.eval_test_msg()
            End If

            Threading.Thread.Sleep(TIMEOUT_UNIT_50_mS)

        End While

        Return ""

    End Function

    Public Function TEST_Setup_Ginj_Current(ByVal ch_num As Integer, ByVal ginj_current As Integer) As String

        mMsgRX.reset()
        mSerialCmd = mMsgTx.TEST_setup_ginj_current(ch_num, ginj_current)

        timeoutEcheggio = 22

        While timeoutEcheggio > 0

            'echeggio arrivato
            If mMsgRX.is_ok = 0 Then
                Return mMsgRX.eval_test_msg()
            End If

            Threading.Thread.Sleep(TIMEOUT_UNIT_50_mS)

        End While

        Return ""

    End Function


    Public Function TEST__eol_ginj_test_start(ByVal rpm As Integer, ByVal t As Byte) As String

        mMsgRX.reset()
        mSerialCmd = mMsgTx.TEST__eol_ginj_test_start(rpm, t)

        timeoutEcheggio = 22

        While timeoutEcheggio > 0

            'echeggio arrivato
            If mMsgRX.is_ok = 0 Then
                Return mMsgRX.eval_test_msg()
            End If

            Threading.Thread.Sleep(TIMEOUT_UNIT_50_mS)

        End While

        Return ""


    End Function

    Public Function TEST__eol_ginj_test_stop() As String


        mMsgRX.reset()
        mSerialCmd = mMsgTx.TEST__eol_ginj_test_stop()

        timeoutEcheggio = 22

        While timeoutEcheggio > 0

            'echeggio arrivato
            If mMsgRX.is_ok = 0 Then
                Return mMsgRX.eval_test_msg()
            End If

            Threading.Thread.Sleep(TIMEOUT_UNIT_50_mS)

        End While

        Return ""


    End Function

    ''' <summary>
    ''' Same as TEST_Write_Trac_Data, but serialised with ToEcuByteGM and sent through
    ''' TEST_write_trac_gm.
    ''' </summary>
    Public Function TEST_Write_Trac_Data_GM(ByVal s As LC02_serial_number_gm) As String

        mMsgRX.reset()
        mSerialCmd = mMsgTx.TEST_write_trac_gm(s.ToEcuByteGM())

        timeoutEcheggio = 22

        While timeoutEcheggio > 0

            'echeggio arrivato
            If mMsgRX.is_ok = 0 Then
                Return mMsgRX.eval_test_msg()
            End If

            Threading.Thread.Sleep(TIMEOUT_UNIT_50_mS)

        End While

        Return ""


    End Function

    ''' <summary>
    ''' Waits the full 22 ticks and returns True without looking at any reply, so the result says
    ''' nothing about the device.
    ''' </summary>
    Public Function TEST_Jump_In_Boot() As Boolean

        mMsgRX.reset()
        mSerialCmd = mMsgTx.TEST_jump_in_boot()

        timeoutEcheggio = 22

        While timeoutEcheggio > 0

            'echeggio arrivato
            Threading.Thread.Sleep(TIMEOUT_UNIT_50_mS)

        End While

        Return True

    End Function
#End Region

#Region "GESTIONE REPORT STATUS OPERAZIONI VARIE"

    ''' <summary>
    ''' This helper and _ConnectOK and _ConnectKo pair a status message with a fixed result, so
    ''' callers can write Return _ConnectKo(...) in a single step.
    ''' </summary>
    Private Function _ConnectAborted() As Boolean

        mSerialWorkHelper.ReportStatus("User aborting awaiting connection")
        Return False

    End Function

    Private Function _ConnectOK(Optional ByVal msg As String = "") As Boolean

        ' An empty message returns the result without reporting anything.
        If msg <> "" Then mSerialWorkHelper.ReportStatus(msg)
        Return True

    End Function

    Private Function _ConnectKo(Optional ByVal msg As String = "") As Boolean

        If msg <> "" Then mSerialWorkHelper.ReportStatus(msg)
        Return False

    End Function

    ' *******************************************************************
    Private Function CheckIfNeedtoQuitOrAbort() As Boolean
        ' Checked between connection attempts, retries and blocks. With no helper it never signals
        ' cancellation.
        If mSerialWorkHelper Is Nothing Then
            Return False
        ElseIf mSerialWorkHelper.IsCancelled Then
            Return True
        End If
        Return False
    End Function

#End Region

#Region "SISTEMA"

    ''' <summary>
    ''' Writes val_reset to the one-byte parameter at offset, holds it for 14 ticks (about 140 ms
    ''' nominal) while checking for cancellation, then writes val_normal. A cancellation or a failed
    ''' second write returns False with the parameter still at val_reset.
    ''' </summary>
    Public Function Send_Reset_Diag_Command(ByVal offset As Integer, ByVal val_reset As Byte, ByVal val_normal As Byte) As Boolean

        ' scrittura con reset preventivo relativo al parametro
        Dim data(0) As Byte
        data(0) = val_reset
        If Not Write_Parameter(offset, 1, data) Then Return False

        ' attesa 
        timeoutEcheggio = 14
        While timeoutEcheggio > 0

            Threading.Thread.Sleep(TIMEOUT_UNIT_50_mS)
            If CheckIfNeedtoQuitOrAbort() Then
                Return _ConnectAborted()
            End If
        End While

        ' scrittura risoluzione relativo al parametro
        data(0) = val_normal
        If Not Write_Parameter(offset, 1, data) Then Return False

        Return True

    End Function

#End Region


#Region "LC07 MEPR"

#Region "MULTISYSVAR"

    Public Delegate Sub Read_MultiSysVar_ErrorEventHandler(ByVal sender As Object, ByVal p As EventParam_Read_MultiSysVar_Error)
    Public Delegate Sub WriteParameter_ErrorEventHandler(ByVal sender As Object, ByVal p As EventParam_WriteParameter_Error)

    ''' <summary>
    ''' Attempts per block in _read_multisysvar, also used to number the failures in the error
    ''' event.
    ''' </summary>
    Private NUM_TENTATIVI As Integer = 5

    '*******************************************************************************************
    Private Function _read_multisysvar(ByVal num_blocco As UInt16, ByRef l_Elenco As List(Of cVar4)) As Boolean
        ' Sends one block up to NUM_TENTATIVI times. Each attempt waits 22 ticks but stops early
        ' on a negative is_ok. Every failed attempt reports through the worker, raises
        ' Read_MultiSysVar_Error and checks for cancellation, and ErrorCounter runs from 1 on the
        ' first failure to 5 on the fifth.
        Dim count As Byte

        ' invio pacchetto dati

        count = CByte(NUM_TENTATIVI)
        While count > 0

            'invio dati
            mMsgRX.clear_local_buffer()
            mMsgRX.reset()
            mSerialCmd = mMsgTx.read_multisysvar(CByte(num_blocco), l_Elenco)

            'attesa della risposta
            timeoutEcheggio = 22

            While timeoutEcheggio > 0

                ' stati di risposta
                If mMsgRX.is_ok = 0 Then
                    Return True
                End If
                If mMsgRX.is_ok < 0 Then
                    Exit While
                End If
                Threading.Thread.Sleep(TIMEOUT_UNIT_50_mS)
            End While

            ' controllo se operazione in timeout
            _ConnectKo(String.Concat("Timeout waiting response block num. ", CStr(num_blocco)))

            ' ************************************************
            ' invio risultato monitoring errori
            Dim P As New EventParam_Read_MultiSysVar_Error()
            ' introdotto il filtro se aveva mosso bytes
            P.BytesReceived = mMsgRX.RxMsgLength
            P.ErrorCode = mMsgRX.is_ok
            ' False here means the wait ended early on a negative is_ok, which leaves ticks on the
            ' counter.
            P.IsTimeout = timeoutEcheggio = 0
            P.ErrorCounter = NUM_TENTATIVI - count + 1

            RaiseEvent Read_MultiSysVar_Error(Me, P)
            count -= 1
            If CheckIfNeedtoQuitOrAbort() Then Return _ConnectAborted

        End While

        Return False

    End Function

    ''' <summary>
    ''' Packs consecutive variables into blocks and stops at the first block that fails. For
    ''' example, 4-byte variables fill a block with 63 of them (252 bytes) and the 64th opens block
    ''' 1. 8-byte variables stop at 31 (248 bytes), because a 32nd would make 256. The final group
    ''' is sent after the loop, so an empty list still sends one empty block 0.
    ''' </summary>
    Public Function Read_Multi_SysVar(ByVal lista As List(Of cVar4)) As Boolean

        ' lettura blocchi dati
        Dim num_blocco As UInt16 = 0
        Dim total_size As UInt16 = 0
        Dim ElencoParam_Dati As New List(Of cVar4)

        For j As Integer = 0 To lista.Count - 1

            ' The test runs before the variable is added, so the full group is sent and cleared
            ' and the current variable then starts the next block.
            If total_size + lista(j).Size > NMAX_BYTE_DATI_RX_MULTISYSVAR Or ElencoParam_Dati.Count + 1 > NMAX_VAR_READ_MULTISYSVAR Then

                ' chiamata invio blocco
                If Not _read_multisysvar(num_blocco, ElencoParam_Dati) Then Return False

                num_blocco += 1
                total_size = 0
                ElencoParam_Dati.Clear()

            End If

            ' aggiunta variabile al blocco
            total_size += lista(j).Size
            ElencoParam_Dati.Add(lista(j))

        Next

        Return _read_multisysvar(num_blocco, ElencoParam_Dati)

    End Function

#End Region

#Region "READ/WRITE PARAMETRI"


    ' *****************************************************************************
    Public Function Read_Parameter_U8(ByVal offset As Integer, ByRef b As Byte) As Boolean

        ' Reads one byte at offset into b. Any failure, including a conversion exception, returns
        ' False and leaves b unchanged.
        Try
            If Not Read_Parameter(offset, 1) Then Return False
            b = Get_Local_Buffer_Var(0, 1, False)
            Return True
        Catch
            Return False
        End Try

    End Function

    '*******************************************************************************************
    ' HID4B ED FDCAN REDIRECTING
    '*******************************************************************************************
    Public Function Read_Parameter(ByVal offset As Integer, ByVal num_byte As Integer, Optional ByVal user_max_error As Byte = 0) As Boolean

        ' Same block split as Read_SysVar, with three differences. Each request carries the base
        ' offset rather than the block's offset. A positive caller error budget replaces
        ' DEFAULT_MAX_ERROR. The wait is 18 / BaudRate + 10 ticks, which is 10 (about 100 ms) at
        ' 9600 or 19200. The data buffer is cleared only once, so Get_Calibration_8k can read
        ' every block back afterwards.
        Dim n_block, i_block, num_rep_block As UInt16
        Dim dimensione, max_error As Byte

        If num_byte > 65536 Then Return False

        'recupera numero blocchi
        n_block = CUShort(num_byte \ PARAM_BLOCK_SIZE + 1)
        If num_byte Mod PARAM_BLOCK_SIZE = 0 Then n_block -= 1

        i_block = 0

        ' limite errori
        max_error = DEFAULT_MAX_ERROR
        ' Only a positive value overrides the default, so 0 keeps DEFAULT_MAX_ERROR.
        If user_max_error > 0 Then max_error = user_max_error

        ' pulizia buffer dati ricezione
        mMsgRX.clear_local_buffer()

        While i_block < n_block And max_error > 0

            ' invio pacchetto dati
            num_rep_block = CUShort(offset + i_block * PARAM_BLOCK_SIZE)

            'size_max = picco di dimensione sulle letture
            If i_block = n_block - 1 Then
                dimensione = CByte(num_byte Mod PARAM_BLOCK_SIZE)
            Else
                dimensione = 0
            End If

            'Risposta la ottengo a prescindere anche se invio 0 in dimensione

            mMsgRX.reset()
            ' The size argument is 0 on all but the last block, and the comment above notes that a
            ' reply comes back regardless.
            mSerialCmd = mMsgTx.read_parameter(CByte(i_block), CUShort(offset), dimensione, CUShort(num_byte))

            'attesa della risposta
            timeoutEcheggio = CInt(18 / mSerial.BaudRate + 10)
            Dim is_ok As Boolean = False
            While timeoutEcheggio > 0 And Not is_ok

                ' stati di risposta
                If mMsgRX.is_ok = 0 Then is_ok = True
                Threading.Thread.Sleep(TIMEOUT_UNIT_50_mS)
            End While

            ' memorizza blocco dati se terminato con successo
            ' se si esce per timeout, si ripete il comando

            If is_ok Then
                i_block += 1
                If CheckIfNeedtoQuitOrAbort() Then Return _ConnectAborted
            Else
                ' controllo se operazione in timeout
                _ConnectKo(String.Concat("Timeout waiting response block num. ", CStr(i_block)))

                max_error -= 1
            End If

        End While

        Return max_error > 0

    End Function

    ''' <summary>
    ''' Writes dati in the same block split, sending the whole array with the block index, base
    ''' offset and total length on each request. The data buffer is cleared before every block, so
    ''' the echo read on failure belongs to that block. Each success reports progress as block i of
    ''' n. Each failure raises WriteParameter_Error and uses up one unit of the error budget.
    ''' </summary>
    Public Function Write_Parameter(ByVal offset As Integer, ByVal num_byte As Integer, ByVal dati As Byte()) As Boolean
        Dim n_block, i_block, num_rep_block As UInt16
        Dim dimensione, max_error As Byte

        If num_byte > 65536 Then Return False

        'recupera numero blocchi
        n_block = CUShort(num_byte \ PARAM_BLOCK_SIZE + 1)
        If num_byte Mod PARAM_BLOCK_SIZE = 0 Then n_block -= 1

        i_block = 0

        ' limite errori
        max_error = DEFAULT_MAX_ERROR

        While i_block < n_block And max_error > 0

            ' invio pacchetto dati
            num_rep_block = CUShort(offset + i_block * PARAM_BLOCK_SIZE)

            'size_max = picco di dimensione sulle letture
            If i_block = n_block - 1 Then
                dimensione = CByte(num_byte Mod PARAM_BLOCK_SIZE)
            Else
                dimensione = 0
            End If

            'Dimensione la prendo uguale alle letture però qua sono sempre corretto

            ' ***************************************************************
            ' pulizia buffer dati ricezione
            mMsgRX.clear_local_buffer()


            mMsgRX.reset()
            mSerialCmd = mMsgTx.write_parameter(CByte(i_block), CUShort(offset), dimensione, CUShort(num_byte), dati)

            'attesa della risposta
            timeoutEcheggio = 16
            Dim is_ok As Boolean = False
            While timeoutEcheggio > 0 And Not is_ok

                ' stati di risposta
                If mMsgRX.is_ok = 0 Then
                    is_ok = True
                ElseIf mMsgRX.is_ok < 0 Then
                    Exit While
                End If
                Threading.Thread.Sleep(TIMEOUT_UNIT_50_mS)  '15 timeout pieno o 3 eco
            End While


            If is_ok Then

                ' memorizza blocco se terminato con successo
                i_block += 1

                mSerialWorkHelper.ReportStatus(String.Concat("writing block num. ", CStr(i_block), " of ", CStr(n_block)))
                If CheckIfNeedtoQuitOrAbort() Then Return _ConnectAborted

            Else
                ' invio risultato monitoring errori
                Dim P As New EventParam_WriteParameter_Error()

                P.SentBlock = i_block
                P.SentOffset = num_rep_block

                ' A counter at zero means no usable reply arrived. Otherwise the wait ended on a
                ' negative is_ok, and the echoed block, offset and error code are read from reply
                ' bytes 0, 1 and 4, and 2.
                If timeoutEcheggio = 0 Then

                    ' only in timeout
                    P.EcoBlock = -1
                    P.EcoOffset = -1
                    P.ErrorCode = -1
                    P.IsTimeout = True
                Else

                    ' echeggio arrivato
                    P.EcoBlock = mMsgRX.rx_data_buffer(0)
                    P.EcoOffset = mMsgRX.rx_data_buffer(1) * HARDCODED_BYTE_PER_WORD + mMsgRX.rx_data_buffer(4)
                    P.ErrorCode = mMsgRX.rx_data_buffer(2)
                    P.IsTimeout = False
                End If
                RaiseEvent WriteParameter_Error(Me, P)

                max_error -= 1

            End If

        End While

        ' True only if the error budget was not used up; a cancellation has already returned False
        ' through _ConnectAborted.
        Return max_error > 0

    End Function

#End Region

#End Region

End Class
End Namespace
