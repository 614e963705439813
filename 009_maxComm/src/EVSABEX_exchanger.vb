' Sends request-and-reply commands to a controller over a serial port, a UDP client or a TCP
' socket, and reports progress as status text. Every transport is handed to one shared command
' object, which builds outgoing messages and collects replies. Connection methods open or reuse a
' transport, attach it, then probe the controller for its application info or boot version to
' confirm it answers; a serial port that answers is saved so later searches try it first. Each
' request method fills the message builder, sends, and calls the Integer overload of
' EvalAPPResponse, which waits and turns the command object's reply flags into True or False.
' Reply data is then read through RxData or decoded into fields such as the buffer size, version
' and feature flags.
Imports System.Net.Sockets
Imports System.Windows.Forms

''' <summary>
''' Drives one controller over serial, UDP or TCP through a single EVSABEX_Command. Each App_
''' and Boot_ call builds one message, sends it and waits for the reply. Received bytes are then
''' read through RxData, and status text goes to the WorkerHelper.
''' </summary>
Public Class EVSABEX_exchanger

#Region "members"
    ' serial port info
    Private gcmder As EVSABEX_Command
    ''' <summary>
    ''' Every status line goes to this helper, and the port searches poll it for cancellation
    ''' between attempts; the Worker property can replace it.
    ''' </summary>
    Private WorkerHelper As WorkerHelper
    ''' <summary>
    ''' Holds the last COM port that answered an application-info request, under the
    ''' "evsabex_serial_exchanger" key; both serial connect searches try that port before
    ''' enumerating all ports.
    ''' </summary>
    Private settings As UserSettings = New UserSettings("evsabex_serial_exchanger")
    ''' <summary>
    ''' Created once in the constructor and reused; the connect methods only change its name and
    ''' baud rate, and close or reopen it.
    ''' </summary>
    Private serialPort As CommonLibVB.SerialPortEx
    ' UDP port info
    Private socketUdp As UdpClient
    ' TCP port info
    Private clientTcp As TcpClient
    Private dataEthernet As Socket


    ''' <summary>
    ''' Public so callers can offer it as a default; the connect methods here take the rate as an
    ''' argument.
    ''' </summary>
    Public Const DEFAULT_APP_BPS_VALUE As Integer = 115200
    Private Const APP_BPS_VALUE As Integer = 115200
    ''' <summary>
    ''' The wait constants are milliseconds: Thread.Sleep uses APP_wait_quick directly, and the
    ''' others are reply timeouts passed to EvalAPPResponse.
    ''' </summary>
    Private Const APP_Wait_Shorter As Integer = 10
    Private Const APP_wait_quick As Integer = 20
    Private Const APP_wait_short As Integer = 50
    Private Const APP_wait_medium As Integer = 100
    Private Const APP_wait_long As Integer = 200
    Private Const APP_wait_longer As Integer = 300
    Private Const WAIT_FLASH_ERASE As Integer = 500
    ''' <summary>
    ''' 200 * 5 = 1000 ms, used by the boot write steps, the longest wait in this class.
    ''' </summary>
    Private Const WAIT_BOOT_ERASE_TIME As Integer = APP_wait_long * 5

    ' the EVSABEX protocol doesn't specify if the two controller shall
    ' share the same checksum type
    Private cs_type As EVSABEX_ChecksumType
    ''' <summary>
    ''' Optional; every use is guarded by a Nothing check, so passing no tracer only turns tracing
    ''' off.
    ''' </summary>
    Private gTracer As IEPR_Tracer

    ''' <summary>
    ''' Gets an EVSABEX_MessageBuilder reference associated with the EVSABEX_Command object.
    ''' 
    ''' This is a utility reference to facilitate the use of the class outside
    ''' of the worker thread.
    ''' </summary>
    Public ReadOnly Property MessageBuilder As EVSABEX_MessageBuilder
        Get
            Return gcmder.MessageBuilder
        End Get
    End Property

    ''' <summary>
    ''' Gets an EVSABEX_MessageChecker reference associated with the EVSABEX_Command object.
    ''' 
    ''' This is a utility reference to facilitate the use of the class outside
    ''' of the worker thread.
    ''' </summary>
    Public ReadOnly Property MessageChecker As EVSABEX_MessageChecker
        Get
            Return gcmder.MessageChecker
        End Get
    End Property
#End Region

#Region "constructors"
    Public Sub New(ByVal checksum_type As EVSABEX_ChecksumType, Optional ByVal tracer As IEPR_Tracer = Nothing)
        Me.cs_type = checksum_type
        Me.gTracer = tracer

        ' The command object must exist before the serial port is wired, because the port's
        ' receive event is bound to this object's handler two lines below.
        Me.gcmder = New EVSABEX_Command(checksum_type, tracer)

        Me.serialPort = New CommonLibVB.SerialPortEx(True)
        ' Incoming serial bytes go straight to the command object, where WaitMessage and RxData
        ' later find the reply; the exchanger itself never reads from the port.
        AddHandler Me.serialPort.ByteCollectionReceived, AddressOf Me.gcmder.SerialPort_ByteCollectionReceived

        ' Default helper; assign a different one through Worker before connecting to route status
        ' text and cancellation elsewhere.
        Me.WorkerHelper = New max_Comm.WorkerHelper()
    End Sub

    Public Property Worker() As WorkerHelper
        Get
            Return WorkerHelper
        End Get
        Set(ByVal value As WorkerHelper)
            WorkerHelper = value
        End Set
    End Property

#End Region

    ' connection
    Public Sub SetBaudRate(ByVal bps As Integer)
        ' Applies to the serial port only, and is also called on an already open port, as
        ' APP_Connect and Boot_Connect_2 do after opening it.
        Me.serialPort.BaudRate = bps
    End Sub
    ''' <summary>
    ''' Returns "" unless the serial port is open, for example "[SERIAL: COM3, 115200]"; UDP and TCP
    ''' connections are not described.
    ''' </summary>
    Public Function GetConnectionInfo() As String
        GetConnectionInfo = ""
        If serialPort.IsOpen Then
            GetConnectionInfo = GetConnectionInfo + "[SERIAL: " + serialPort.PortName + ", " + CStr(serialPort.BaudRate) + "]"
        End If
    End Function

    ''' <summary>
    ''' Close is repeated until the port reports closed. Each network step has its own Try, so a
    ''' transport that was never created (still Nothing) or is already closed does not stop the
    ''' later steps. Only clientTcp is set back to Nothing, and that also ends the raised TCP
    ''' timeout in EvalAPPResponse.
    ''' </summary>
    Public Sub CloseConnection()
        While (serialPort.IsOpen = True)
            Me.serialPort.Close()
        End While
        Try
            Me.socketUdp.Close()
        Catch ex As Exception
        End Try

        Try
            ' Disconnect comes before Close so the socket shuts down its connection first; False
            ' means the socket is not reused.
            Me.clientTcp.Client.Disconnect(False)
        Catch ex As Exception
        End Try

        Try
            Me.clientTcp.Close()
            Me.clientTcp = Nothing
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Waits for the reply to the last message sent. The Integer argument picks this overload;
    ''' a String picks the one that only reports and returns True. While a TCP client is
    ''' connected, every caller's timeout is raised to at least APP_wait_longer (300 ms); longer
    ''' waits such as the 500 ms erase wait and the 1000 ms boot waits are kept.
    ''' </summary>
    Private Function EvalAPPResponse(ByVal timeout As Integer) As Boolean

        Dim tcpClientToCheck = Me.clientTcp
        If tcpClientToCheck IsNot Nothing Then
            If Me.clientTcp.Connected Then
                ' Example: App_Read08 asks for 50 ms, but on a connected TCP client it waits 300
                ' ms, while App_Flash_Erase keeps its 500 ms.
                timeout = Math.Max(timeout, APP_wait_longer)
            End If
        End If

        ' The checks run in priority order: a good reply, a malformed reply, an execution error
        ' flag, a numeric error code, a timeout, and last a generic "No response" when no flag
        ' explains the failure.
        If Me.gcmder.WaitMessage(timeout) Then

            If Me.gTracer IsNot Nothing Then Me.gTracer.AddMessage("Tx message OK", _
                                                                   Me.gcmder.RxBuffer, _
                                                                   Me.gcmder.RxBufferCount)
            Return EvalAPPResponse("Recv message OK")

        ElseIf Me.gcmder.RxMessageError Then
            If Me.gTracer IsNot Nothing Then Me.gTracer.AddMessage("Rx message with errors")
            Return EvalCommErrors("Rx message with errors")

        ElseIf Me.gcmder.RxExecError Then
            If Me.gTracer IsNot Nothing Then Me.gTracer.AddMessage("Exec Error")
            Return EvalCommErrors("Exec Error")

        ElseIf Me.gcmder.RxErrorCode >= 0 Then

            ' Codes 0 to 14 are traced as one byte and count as an execution failure; for example
            ' code 3 traces {&H03} and returns False. A code of 15 or more shows a message box and
            ' throws, so the calling method does not return normally.
            If Me.gcmder.RxErrorCode < 15 Then

                Dim err_code As Byte = CByte(Me.gcmder.RxErrorCode)

                If Me.gTracer IsNot Nothing Then Me.gTracer.AddMessage("Error received", _
                                                                       New Byte() {err_code})
                Return EvalCommErrors("Exec Error")
            Else
                MsgBox("contattare Dipartimento Softwre EVSABEX")
                Throw New Exception("program error")
            End If

        ElseIf Me.gcmder.RxTimeout Then
            If Me.gTracer IsNot Nothing Then Me.gTracer.AddMessage("Timeout error")
            Return EvalCommErrors("Timeout error")

        End If

        ' Reached only when the wait fails and no error flag is set; it is traced as a timeout but
        ' reported as "No response".
        If Me.gTracer IsNot Nothing Then
            Me.gTracer.AddMessage("Timeout error")
        End If
        Return EvalCommErrors("No response")
    End Function

    ''' <summary>
    ''' Payload of the last exchange, taken from the command object; the methods here read it right
    ''' after EvalAPPResponse returns True and before sending anything else.
    ''' </summary>
    Public ReadOnly Property RxData As Byte()
        Get
            Return Me.gcmder.RxData
        End Get
    End Property

    Public Function App_Connect_SERIAL(ByVal com_port As String, ByVal id_message As String, ByVal bps_value As Integer, ByVal version_max_len As UShort) As Boolean

        ' The loop body returns on its first pass, so an already open port gets exactly one
        ' attempt; with an empty com_port APP_Connect then keeps the port as it is.
        While (Me.serialPort.IsOpen = True)
            Return APP_Connect(com_port, id_message, bps_value, version_max_len)
        End While

        If com_port <> "" Then
            ' An explicit port is retried every 100 ms from a 2000 ms budget, so it gets up to 20
            ' attempts, each followed by a cancellation check.
            Dim wait_response_short As Integer = 2000

            While wait_response_short > 0
                If APP_Connect(com_port, id_message, bps_value, version_max_len) Then Return True
                If Me.WorkerHelper.IsCancelled Then Return EvalCancelRequest()

                Threading.Thread.Sleep(100)
                ' The budget counts only the sleeps, not the time each attempt spends waiting for
                ' replies, so real elapsed time can be much longer.
                wait_response_short = wait_response_short - 100
            End While

        Else

            Me.WorkerHelper.ReportStatus("search for previous used com port")
            Dim last_com As String = settings.Load_LastValidCom().Trim()
            If last_com <> "" Then
                If APP_Connect(last_com, id_message, bps_value, version_max_len) Then Return True
                If Me.WorkerHelper.IsCancelled Then Return EvalCancelRequest()
            End If

            ' Auto-search: after the saved port, four passes go over every port name, 100 ms
            ' apart, stopping at the first port that answers.
            Dim port_names As List(Of String) = New CommonLibVB.SerialPortNameSelector().PortNames()
            Dim wait_seconds As Integer = 1
            While wait_seconds <= 4
                ' The loop assigns each candidate to the com_port parameter, so its original empty
                ' value is replaced during the search.
                For Each com_port In port_names
                    If APP_Connect(com_port, id_message, bps_value, version_max_len) Then Return True
                    If Me.WorkerHelper.IsCancelled Then Return EvalCancelRequest()
                Next

                Threading.Thread.Sleep(100)
                wait_seconds = wait_seconds + 1
            End While
        End If

        Return EvalCommErrors("Cannot connect to application")
    End Function

    ''' <summary>
    ''' Turns a space-separated hex string into bytes, one per token: "0A 1b zz" gives {&amp;H0A,
    ''' &amp;H1B, &amp;H00}. A token that Convert.ToByte rejects in base 16, such as bad digits or a
    ''' value above FF, becomes 0 instead of failing the call. Repeated spaces are ignored, and a
    ''' blank string gives an empty array.
    ''' </summary>
    Private Function custom_split(ByVal idmsg As String) As Byte()

        Dim idmsgstr() As String = idmsg.Split(New Char() {Chr(Keys.Space)}, StringSplitOptions.RemoveEmptyEntries)

        ' An upper bound of Length - 1 makes one element per token; no tokens gives -1, which is
        ' an empty array.
        Dim idmsgres(idmsgstr.Length - 1) As Byte
        For i = 0 To idmsgstr.Length - 1
            Try
                idmsgres(i) = (Convert.ToByte(idmsgstr(i), 16))
            Catch ex As Exception
                idmsgres(i) = Byte.MinValue
            End Try
        Next

        Return idmsgres
    End Function

    ''' <summary>
    ''' Attaches the port, sets the rate, sends any enable messages, then confirms with App_Info. A
    ''' non-empty com_port closes the port and reopens it on that name; an empty one uses the port
    ''' as it stands. If App_Info returns no version, or any step throws, all transports are closed
    ''' and False is returned.
    ''' </summary>
    Private Function APP_Connect(ByVal com_port As String, ByVal id_message As String, ByVal bps_value As Integer, ByVal version_max_len As UShort) As Boolean

        ' True when a port name was passed, which is exactly the case where the port is reopened
        ' below.
        Dim autoSearchComPort As Boolean = (com_port <> "")
        If autoSearchComPort Then

            If (Me.serialPort.IsOpen = True) Then Me.serialPort.Close()


            Me.serialPort.PortName = com_port

            Try
                Me.serialPort.Open()

            Catch ex As Exception

                ' An open failure, such as a missing or busy port, only reports and returns False,
                ' so the caller's search goes on to the next attempt or port.
                Return EvalCommErrors("Eccezzione con " + com_port)
            End Try

            Me.WorkerHelper.ReportStatus("Initialize Serial Port " + Me.serialPort.PortName)

        End If

        Try
            ' A failure here returns before the rate is set or any message is sent.
            Me.gcmder.SetSerialPort(Me.serialPort)
        Catch ex As Exception

            Return EvalCommErrors("Cannot set Serial Port")

        End Try

        Me.SetBaudRate(bps_value)
        ' Se è già aperta avrà solo bisogno di fare anche
        ' l'application info per sapere che il buffer c'ha
        ' funzionato

        Try
            If id_message.Trim() <> "" Then
                ' id_message holds one or more messages separated by ';', each a hex byte string:
                ' "01 02;0A FF" sends {&H01, &H02} and then {&H0A, &HFF}, each followed by a 20 ms
                ' pause with no reply check.
                Dim ca_strings() As String = id_message.Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)
                For Each field In ca_strings
                    Me.App_EnableProtoComm(custom_split(field.Trim))
                Next
            End If

            ' App_Info is the real liveness test: only a non-empty version stores the port name
            ' for the next auto-search.
            If App_Info(version_max_len) <> "" Then
                settings.Save_LastValidCom(Me.serialPort.PortName)
            Else
                CloseConnection()
                Return EvalCommErrors("Cannot read Application info")
            End If
        Catch ex As Exception
            CloseConnection()
            Return EvalCommErrors("Something's wrong")
        End Try

        Return EvalAPPResponse("Application connected")
    End Function

#Region "ethernet connection"
    ''' <summary>
    ''' Replaces any previous UDP client. UdpClient.Connect only fixes the default remote endpoint
    ''' and exchanges no packets, so True means the client was created; exceptions from Connect
    ''' reach the caller.
    ''' </summary>
    Public Function App_Connect_UDP(ByVal p_host As String, ByVal p_port As Integer) As Boolean

        If Me.socketUdp IsNot Nothing Then Me.socketUdp.Close()
        Me.socketUdp = New UdpClient()
        Me.socketUdp.Connect(p_host, p_port)
        Me.gcmder.SetUdpClient(Me.socketUdp)
        Return True

    End Function

    ''' <summary>
    ''' Closes any previous TCP client and ignores errors from that, then connects and attaches the
    ''' socket; any failure while connecting returns False without a status message.
    ''' </summary>
    Public Function App_Connect_TCP(ByVal p_host As String, ByVal p_port As Integer) As Boolean

        Try
            If (Me.clientTcp IsNot Nothing) Then
                Me.clientTcp.Client.Disconnect(False)
                Me.clientTcp.Close()
            End If
        Catch ex As Exception
        End Try

        Try
            Me.clientTcp = New TcpClient()
            Me.clientTcp.Connect(p_host, p_port)
            ' NoDelay turns off Nagle's algorithm, so short command frames are sent at once
            ' instead of being held back for batching.
            Me.clientTcp.NoDelay = True
            ' The command object receives the underlying Socket, not the TcpClient, so later sends
            ' and replies go through that socket.
            Me.gcmder.SetSocket(Me.clientTcp.Client)

            System.Threading.Thread.Sleep(100)
        Catch ex As Exception
            Return False
        End Try
        Return True

    End Function

#End Region

    ' "APP" interface
    Public Function App_Change_Bps(ByVal bps As Integer) As Boolean

        ' The rate is sent as a multiple of 9600: 115200 / 9600 = 12 and 57600 / 9600 = 6. CByte
        ' rounds a fractional quotient to the nearest whole number, and throws OverflowException
        ' when it exceeds 255.
        Dim scalebps As Byte() = New Byte() {CByte(bps / 9600)}
        Me.gcmder.MessageBuilder.APP_change_bps(scalebps)
        Me.gcmder.SendMessage()
        Return EvalAPPResponse(APP_wait_long)

    End Function

    ''' <summary>
    ''' No reply is awaited; the 20 ms pause only spaces this message from the next one.
    ''' </summary>
    Public Sub App_EnableProtoComm(ByVal id_message_bytes() As Byte)

        Me.WorkerHelper.ReportStatus("Enable protocol communication.")
        Me.gcmder.MessageBuilder.APP_enable_proto_comm(id_message_bytes)
        Me.gcmder.SendMessage()
        Threading.Thread.Sleep(APP_wait_quick)

    End Sub

    ' "APP" variables
    Private buffer_size As Byte = 0
    Public ReadOnly Property BufferSize As Byte
        Get
            Return buffer_size
        End Get
    End Property

    ''' <summary>
    ''' Payload room per frame is the reported buffer size minus 4, e.g. 64 gives 60. Until App_Info
    ''' stores a size, buffer_size is 0, and 0 - 4 cannot convert back to Byte, which raises an
    ''' overflow under VB's default checking.
    ''' </summary>
    Public ReadOnly Property DataBufferSize As Byte
        Get
            Return buffer_size - 4
        End Get
    End Property

    Private app_version As String = ""
    Public ReadOnly Property AppVersion As String
        Get
            Return app_version
        End Get
    End Property

    ' low level APP parsers
    Public Sub Eval__App_System_Status(ByVal rx_data() As Byte)
        Me.Eval__App_System_Status(rx_data, 0)
    End Sub
    ''' <summary>
    ''' Reads two status bytes at start_pos, so rx_data must hold at least start_pos + 2 bytes. Each
    ''' flag is GetFlagStatus of one byte and one mask: &amp;H1, &amp;H2, &amp;H4 and &amp;H8 of the
    ''' first byte, and &amp;H1 of the second.
    ''' </summary>
    Public Sub Eval__App_System_Status(ByVal rx_data() As Byte, ByVal start_pos As Integer)

        Dim byte_status0 As Byte = rx_data(start_pos + 0)
        Dim byte_status1 As Byte = rx_data(start_pos + 1)

        Me.APP_FLAG_Lsb_First = CommonLibVB.Utils.GetFlagStatus(byte_status0, &H1)
        Me.APP_FLAG_Slow_Mode = CommonLibVB.Utils.GetFlagStatus(byte_status0, &H2)
        Me.APP_FLAG_Seed_Key = CommonLibVB.Utils.GetFlagStatus(byte_status0, &H4)
        Me.APP_FLAG_Read_Multi = CommonLibVB.Utils.GetFlagStatus(byte_status0, &H8)
        Me.APP_FLAG_4B_Multi = CommonLibVB.Utils.GetFlagStatus(byte_status1, &H1)
    End Sub

    ''' <summary>
    ''' These public flags change only in Eval__App_System_Status and stay False until its first
    ''' call.
    ''' </summary>
    Public APP_FLAG_Lsb_First As Boolean = False
    Public APP_FLAG_Slow_Mode As Boolean = False
    Public APP_FLAG_Seed_Key As Boolean = False
    Public APP_FLAG_Read_Multi As Boolean = False
    Public APP_FLAG_4B_Multi As Boolean = False

    ' APP EVSABEX interface
    Public Function App_System_Status() As Boolean

        Me.WorkerHelper.ReportStatus("application info")
        Me.gcmder.MessageBuilder.APP_system_status()
        Me.gcmder.SendMessage()

        ' On a failed wait the flags keep their previous values.
        If Not Me.EvalAPPResponse(APP_wait_short) Then Return False

        Me.Eval__App_System_Status(Me.RxData)

        Return True
    End Function

    Public Sub Eval__App_Info(ByVal rx_data As Byte(), ByVal version_max_len As UShort)
        Me.Eval__App_Info(rx_data, 0, version_max_len)
    End Sub
    ''' <summary>
    ''' The byte at start_pos is the buffer size, and the next version_max_len bytes are version
    ''' text. Zero bytes are skipped wherever they occur rather than ending the text, and the result
    ''' is trimmed. Example: start_pos 0, length 4, bytes {64, &amp;H56, &amp;H31, 0, 0} give
    ''' buffer_size 64 and version "V1". A length of 0 gives an empty version.
    ''' </summary>
    Public Sub Eval__App_Info(ByVal rx_data As Byte(), ByVal start_pos As Integer, ByVal version_max_len As UShort)

        Me.buffer_size = rx_data(start_pos)

        Dim tmp As String = ""
        Dim version_max_len_i As Integer = version_max_len - 1

        For k = 0 To version_max_len_i
            Dim pos As Integer = start_pos + 1 + k
            If rx_data(pos) <> 0 Then tmp &= Chr(rx_data(pos))
        Next

        Me.app_version = tmp.Trim()
    End Sub

    ''' <summary>
    ''' Returns "" on a failed wait, and also when the reply holds no text; APP_Connect treats both
    ''' cases as a failed connection.
    ''' </summary>
    Public Function App_Info(ByVal version_max_len As UShort) As String
        Me.WorkerHelper.ReportStatus("application info")
        Me.gcmder.MessageBuilder.APP_info(version_max_len)
        Me.gcmder.SendMessage()

        If Not Me.EvalAPPResponse(APP_wait_short) Then Return ""

        Me.Eval__App_Info(Me.RxData, 0, version_max_len)

        Return app_version
    End Function


    Public Function App_Reset() As Boolean

        Me.gcmder.MessageBuilder.APP_reset()
        Me.gcmder.SendMessage()
        Return Me.EvalAPPResponse(APP_wait_short)

    End Function

    Public Function App_Save_EE() As Boolean

        Me.gcmder.MessageBuilder.APP_save_ee()
        Me.gcmder.SendMessage()
        Return Me.EvalAPPResponse(APP_wait_long)

    End Function

    Public Function App_Save_Calib() As Boolean

        Me.gcmder.MessageBuilder.APP_save_calib()
        Me.gcmder.SendMessage()
        Return Me.EvalAPPResponse(APP_wait_long)

    End Function

    Public Function App_Read_Multi(ByVal b As Byte()) As Boolean

        Me.gcmder.MessageBuilder.APP_read_multi(b)
        Me.gcmder.SendMessage()
        Return Me.EvalAPPResponse(APP_wait_longer)

    End Function


    Public Function APP_4B_Multi(ByVal m As IMultiAddr) As Boolean

        Me.gcmder.MessageBuilder.APP_4B_multi(m.ToByteArray())
        Me.gcmder.SendMessage()

        ' The timeout grows with the expected reply length: (BytesToRead * 2 + 200) / 2.5, so 100
        ' bytes give 160 ms and 10 bytes give 88 ms. Assigning to Integer rounds any fraction,
        ' there is a floor of 50 ms, and over TCP EvalAPPResponse raises the wait to 300 ms.
        Dim timeout As Integer = (((Me.gcmder.MessageBuilder.BytesToRead) * 2) + 200) / 2.5
        If timeout < APP_wait_short Then timeout = APP_wait_short
        Return Me.EvalAPPResponse(timeout)

    End Function

    Public Function App_Read08(ByVal id As Byte, ByVal offset As Byte, ByVal size As Byte) As Boolean

        Me.gcmder.MessageBuilder.APP_read08(id, offset, size)
        Me.gcmder.SendMessage()
        Return Me.EvalAPPResponse(APP_wait_short)

    End Function

    Public Function App_Read16(ByVal id As Byte, ByVal offset As UShort, ByVal size As Byte) As Boolean

        Me.gcmder.MessageBuilder.APP_read16(id, offset, size)
        Me.gcmder.SendMessage()
        Return Me.EvalAPPResponse(APP_wait_medium)

    End Function

    Public Function App_Read(ByVal id As Byte, ByVal offset As UShort, ByVal size As Byte) As Boolean

        Me.gcmder.MessageBuilder.APP_read(id, offset, size)
        Me.gcmder.SendMessage()
        Return Me.EvalAPPResponse(APP_wait_medium)

    End Function


    Public Function App_Write08(ByVal id As Byte, ByVal offset As Byte, ByVal b_write As Byte) As Boolean

        Me.gcmder.MessageBuilder.APP_write08(id, offset, b_write)
        Me.gcmder.SendMessage()
        Return Me.EvalAPPResponse(APP_wait_longer)

    End Function

    Public Function App_Write08(ByVal id As Byte, ByVal offset As Byte, ByVal b_write As Byte()) As Boolean

        Me.gcmder.MessageBuilder.APP_write08(id, offset, b_write)
        Me.gcmder.SendMessage()
        Return Me.EvalAPPResponse(APP_wait_longer)

    End Function

    Public Function App_Write16(ByVal id As Byte, ByVal offset As UShort, ByVal b_write As Byte) As Boolean

        Me.gcmder.MessageBuilder.APP_write16(id, offset, b_write)
        Me.gcmder.SendMessage()
        Return Me.EvalAPPResponse(APP_wait_longer)

    End Function

    Public Function App_Write16(ByVal id As Byte, ByVal offset As UShort, ByVal b_write As Byte()) As Boolean

        Me.gcmder.MessageBuilder.APP_write16(id, offset, b_write)
        Me.gcmder.SendMessage()
        Return Me.EvalAPPResponse(APP_wait_longer)

    End Function

    Public Function App_Write(ByVal id As Byte, ByVal offset As UShort, ByVal b_write As Byte) As Boolean

        Me.gcmder.MessageBuilder.APP_Write(id, offset, b_write)
        Me.gcmder.SendMessage()
        Return Me.EvalAPPResponse(APP_wait_longer)

    End Function

    Public Function App_Write(ByVal id As Byte, ByVal offset As UShort, ByVal b_write As Byte()) As Boolean

        Me.gcmder.MessageBuilder.APP_Write(id, offset, b_write)
        Me.gcmder.SendMessage()
        Return Me.EvalAPPResponse(APP_wait_longer)

    End Function


    Public Function App_Address_Read(ByVal address As UInteger, ByVal size As Byte, ByVal four_byte_address_flag As Boolean) As Boolean

        Dim ret As Boolean = Me.gcmder.MessageBuilder.APP_address_read(address, size, four_byte_address_flag)
        Me.gcmder.SendMessage()
        Return Me.EvalAPPResponse(APP_wait_short)

    End Function

    Public Function App_3B_Address_Read(ByVal address As UInteger, ByVal size As Byte) As Boolean

        Me.gcmder.MessageBuilder.APP_3B_address_read(address, size)
        Me.gcmder.SendMessage()
        Return Me.EvalAPPResponse(APP_wait_medium)

    End Function

    Public Function App_4B_Address_Read(ByVal address As UInteger, ByVal size As Byte) As Boolean

        Dim ret As Boolean = Me.gcmder.MessageBuilder.APP_4B_address_read(address, size)
        Me.gcmder.SendMessage()
        Return Me.EvalAPPResponse(APP_wait_short)

    End Function

    ''' <summary>
    ''' Reads size bytes in chunks of at most DataBufferSize, so App_Info must have stored a buffer
    ''' size first. With size 200 and 60 bytes of room, it reads 60, 60, 60 and 20 bytes at address,
    ''' +60, +120 and +180. A size of 0 makes an empty array and sends nothing. Any failed chunk
    ''' returns Nothing, and the data read so far is dropped.
    ''' </summary>
    Public Function EXT_App_4B_Address_Read(ByVal address As UInteger, ByVal size As Byte) As Byte()
        Dim result() As Byte = New Byte(size - 1) {}
        Dim size_left As Integer = size
        Dim offset As Integer = 0

        While size_left > 0
            ' size is reused as the current chunk length; size_left never exceeds the original
            ' Byte value, so CByte always fits.
            size = CByte(size_left)
            If size > Me.DataBufferSize Then
                size = Me.DataBufferSize
            End If

            If Not App_4B_Address_Read(CUInt(address + offset), size) Then
                Return Nothing
            End If

            ' The first size bytes of the reply land at the same offset in result, keeping the
            ' chunks in address order.
            System.Array.Copy(Me.RxData, 0, result, offset, size)
            size_left = size_left - size
            offset = offset + size
        End While

        Return result
    End Function

    Public Function App_Address_Write(ByVal address As UInteger, ByVal b_write As Byte(), ByVal four_byte_address_flag As Boolean) As Boolean

        Me.gcmder.MessageBuilder.APP_address_write(address, b_write, four_byte_address_flag)
        Me.gcmder.SendMessage()
        Return Me.EvalAPPResponse(APP_wait_long)

    End Function

    Public Function App_3B_Address_Write(ByVal address As UInteger, ByVal b_write As Byte()) As Boolean

        Me.gcmder.MessageBuilder.APP_3B_address_write(address, b_write)
        Me.gcmder.SendMessage()
        Return Me.EvalAPPResponse(APP_wait_long)

    End Function

    Public Function App_4B_Address_Write(ByVal address As UInteger, ByVal b_write As Byte()) As Boolean

        Me.gcmder.MessageBuilder.APP_4B_address_write(address, b_write)
        Me.gcmder.SendMessage()
        Return Me.EvalAPPResponse(APP_wait_long)

    End Function

    Public Function App_Address_Write_WithMask(ByVal address As UInteger, ByVal b_write As Byte, ByVal b_mask As Byte, ByVal four_byte_address_flag As Boolean) As Boolean

        Me.gcmder.MessageBuilder.APP_address_write_withmask(address, b_write, b_mask, four_byte_address_flag)
        Me.gcmder.SendMessage()
        Return Me.EvalAPPResponse(APP_wait_long)

    End Function

    Public Function App_3B_Address_Write_WithMask(ByVal address As UInteger, ByVal b_write As Byte, ByVal b_mask As Byte) As Boolean

        Me.gcmder.MessageBuilder.APP_3B_address_write_withmask(address, b_write, b_mask)
        Me.gcmder.SendMessage()
        Return Me.EvalAPPResponse(APP_wait_long)

    End Function

    Public Function App_4B_Address_Write_WithMask(ByVal address As UInteger, ByVal b_write As Byte, ByVal b_mask As Byte) As Boolean

        Me.gcmder.MessageBuilder.APP_4B_address_write_withmask(address, b_write, b_mask)
        Me.gcmder.SendMessage()
        Return Me.EvalAPPResponse(APP_wait_long)

    End Function

    Public Function App_Flash_Read(ByVal address As UInteger, ByVal size As Byte) As Boolean

        Me.gcmder.MessageBuilder.APP_flash_read(address, size)
        Me.gcmder.SendMessage()
        Return Me.EvalAPPResponse(APP_wait_long)

    End Function

    Public Function App_Flash_Write(ByVal address As UInteger, ByVal b_write As Byte()) As Boolean

        Me.gcmder.MessageBuilder.APP_flash_write(address, b_write)
        Me.gcmder.SendMessage()
        Return Me.EvalAPPResponse(APP_wait_long)

    End Function

    Public Function App_Flash_Erase(ByVal banks As List(Of Byte)) As Boolean

        Me.gcmder.MessageBuilder.APP_flash_erase(banks)
        Me.gcmder.SendMessage()
        ' The 500 ms erase wait is above the 300 ms TCP minimum, so it applies unchanged on every
        ' transport.
        Return Me.EvalAPPResponse(WAIT_FLASH_ERASE)

    End Function

    Public Function App_GetSeed() As Boolean

        Me.gcmder.MessageBuilder.APP_getseed()
        Me.gcmder.SendMessage()
        Return Me.EvalAPPResponse(APP_wait_long)

    End Function

    Public Function App_Unlock(ByVal b As Byte()) As Boolean

        Me.gcmder.MessageBuilder.APP_unlock(b)
        Me.gcmder.SendMessage()
        Return Me.EvalAPPResponse(APP_wait_long)

    End Function

    ''' <summary>
    ''' Start address and length of one memory area, as decoded from a controller reply.
    ''' </summary>
    Public Class MemInfo
        Public m_addr As UInteger
        Public m_size As UInteger

        Public Function GetRange() As CommonLib.Memory.Range
            ' The end is inclusive: m_addr &H1000 with m_size &H100 gives &H1000 to &H10FF.
            Return New CommonLib.Memory.Range(m_addr, m_addr + m_size - 1)
        End Function
    End Class

    ''' <summary>
    ''' Reply bytes 0-3 are decoded as the address and bytes 4-7 as the size by
    ''' ClassicByteOrderConverter.GetInteger; a failed wait returns Nothing.
    ''' </summary>
    Public Function App_GetMemInfo(ByVal mem_num As Byte) As MemInfo

        Me.gcmder.MessageBuilder.APP_get_calib_info(mem_num)
        Me.gcmder.SendMessage()

        If Not Me.EvalAPPResponse(APP_wait_long) Then Return Nothing

        Dim info As New MemInfo()
        info.m_addr = ClassicByteOrderConverter.GetInteger(Me.RxData, 0)
        info.m_size = ClassicByteOrderConverter.GetInteger(Me.RxData, 4)

        Return info
    End Function

    Public Function App_GetMemInfo_FOIA(ByVal mem_num As Byte) As MemInfo

        Me.gcmder.MessageBuilder.APP_get_calib_info(mem_num)
        Me.gcmder.SendMessage()

        If Not Me.EvalAPPResponse(APP_wait_long) Then Return Nothing

        Dim info As New MemInfo()
        ' Same request and layout as App_GetMemInfo, except that &H1 is written into byte 0 of the
        ' RxData array before the address is decoded.
        Me.RxData(0) = &H1
        info.m_addr = ClassicByteOrderConverter.GetInteger(Me.RxData, 0)
        info.m_size = ClassicByteOrderConverter.GetInteger(Me.RxData, 4)

        Return info
    End Function

    ''' <summary>
    ''' Same search pattern as App_Connect_SERIAL, with a probe that expects the boot version: an
    ''' explicit port gets a 2500 ms budget, so up to 25 attempts, and the auto-search makes 15
    ''' passes over all ports.
    ''' </summary>
    Public Function Boot_Connect(ByVal com_port As String) As Boolean

        While (Me.serialPort.IsOpen = True)
            Return Boot_Connect_2(com_port)
        End While

        If com_port <> "" Then
            Dim wait_response_short As Integer = 2500

            While wait_response_short > 0
                If Boot_Connect_2(com_port) Then Return True
                If Me.WorkerHelper.IsCancelled Then Return EvalCancelRequest()

                Threading.Thread.Sleep(100)
                wait_response_short = wait_response_short - 100
            End While

        Else

            Me.WorkerHelper.ReportStatus("search for previous used com port")
            Dim last_com As String = settings.Load_LastValidCom().Trim()
            If last_com <> "" Then
                If Boot_Connect_2(last_com) Then Return True
                If Me.WorkerHelper.IsCancelled Then Return EvalCancelRequest()
            End If

            Dim port_names As List(Of String) = New CommonLibVB.SerialPortNameSelector().PortNames()
            Dim wait_seconds As Integer = 1
            While wait_seconds <= 15
                For Each com_port In port_names
                    If Boot_Connect_2(com_port) Then Return True
                    If Me.WorkerHelper.IsCancelled Then Return EvalCancelRequest()
                Next

                Threading.Thread.Sleep(100)
                wait_seconds = wait_seconds + 1
            End While
        End If

        Return EvalCommErrors("Cannot connect to boot")
    End Function

    ''' <summary>
    ''' A port that is already open is reused whatever its name, and an empty name skips opening.
    ''' The rate is fixed, and a non-empty boot version counts as success; anything else closes
    ''' every transport.
    ''' </summary>
    Private Function Boot_Connect_2(ByVal com_port As String) As Boolean
        If com_port <> "" Then

            If ((Me.serialPort.IsOpen = True)) Then

            Else
                Me.serialPort.PortName = com_port
                Try
                    Me.serialPort.Open()
                Catch ex As Exception
                    Return EvalCommErrors("Exception con " & com_port)
                End Try

            End If
        End If
        Me.WorkerHelper.ReportStatus("Initialize Serial Port " + Me.serialPort.PortName)

        Try
            Me.gcmder.SetSerialPort(Me.serialPort)
        Catch ex As Exception
            Return EvalCommErrors("Cannot set Serial Port")
        End Try

        ' The boot link always runs at 2,000,000 bps, whatever rate the application connection
        ' used.
        Me.SetBaudRate(2000000)

        Try
            ' Se è già aperta avrà solo bisogno di fare anche
            ' l'application info per sapere che il buffer c'ha
            ' funzionato
            If Boot_Get_Version() <> "" Then
                Return EvalAPPResponse("Proto Comm enabled")
            End If
            CloseConnection()
            Return EvalCommErrors("Cannot read Boot version")
        Catch ex As Exception
            CloseConnection()
            Return EvalCommErrors("Something's wrong")
        End Try

    End Function

    Public Function Boot_Get_Version() As String
        Me.WorkerHelper.ReportStatus("Get boot version")
        Me.gcmder.MessageBuilder.BOOT_get_version()
        Me.gcmder.SendMessage()

        ' The version text is decoded by the command object from the same reply that the wait
        ' accepted.
        If Not Me.EvalAPPResponse(APP_wait_short) Then Return ""

        Return Me.gcmder.EvalBootVersion()
    End Function

    Public Function Boot_Get_Prog_Date() As String
        Me.WorkerHelper.ReportStatus("Get boot version")
        Me.gcmder.MessageBuilder.BOOT_get_prog_date()
        Me.gcmder.SendMessage()

        ' Uses the 300 ms wait and reports the same status text as Boot_Get_Version.
        If Not Me.EvalAPPResponse(APP_wait_longer) Then Return ""

        Return Me.gcmder.EvalProgDateString()
    End Function

    ' BOOT
    Public Function Boot_Start_Download(ByVal flash_info As EVSABEX_flash_info) As Boolean
        Me.WorkerHelper.ReportStatus("Start boot download")
        ' The download descriptor is serialized by flash_info itself and sent as the message
        ' payload.
        Me.gcmder.MessageBuilder.BOOT_start_download(flash_info.ToByteArray())
        Me.gcmder.SendMessage()
        Return Me.EvalAPPResponse(APP_wait_longer)
    End Function

    Public Function Boot_Set_Address(ByVal address As UShort) As Boolean
        Me.WorkerHelper.ReportStatus("Set address")
        ' The 16-bit address goes out as the two bytes from GetWordBytes; Boot_Set_Address_32 is
        ' the 32-bit form using four bytes from GetDoubleWordBytes.
        Me.gcmder.MessageBuilder.BOOT_set_address(ClassicByteOrderConverter.GetWordBytes(address))
        Me.gcmder.SendMessage()
        Return Me.EvalAPPResponse(APP_wait_longer)

    End Function

    Public Function Boot_Write_Buffer(ByVal b As Byte(), ByVal b_size As Byte, ByVal b_offset As UInteger) As Boolean
        Me.WorkerHelper.ReportStatus("write buffer")
        Me.gcmder.MessageBuilder.BOOT_write_buffer(b, b_size, b_offset)
        Me.gcmder.SendMessage()
        ' The boot write steps wait WAIT_BOOT_ERASE_TIME, 1000 ms, for their reply.
        Return Me.EvalAPPResponse(WAIT_BOOT_ERASE_TIME)

    End Function

    Public Function Boot_Write_User_Table(ByVal b As Byte(), ByVal b_size As Byte) As Boolean
        Me.WorkerHelper.ReportStatus("write user table")
        Me.gcmder.MessageBuilder.BOOT_write_user_table(b, b_size)
        Me.gcmder.SendMessage()
        Return Me.EvalAPPResponse(WAIT_BOOT_ERASE_TIME)

    End Function

    Public Function Boot_Write_Flash_Info(ByVal crc16 As UShort) As Boolean
        Me.WorkerHelper.ReportStatus("write flash info")
        Me.gcmder.MessageBuilder.BOOT_write_flash_info(ClassicByteOrderConverter.GetWordBytes(crc16))
        Me.gcmder.SendMessage()
        Return Me.EvalAPPResponse(WAIT_BOOT_ERASE_TIME)

    End Function

    Public Function Boot_Set_Address_32(ByVal address As UInteger) As Boolean
        Me.WorkerHelper.ReportStatus("Start boot download")
        Me.gcmder.MessageBuilder.BOOT_set_address_32(ClassicByteOrderConverter.GetDoubleWordBytes(address))
        Me.gcmder.SendMessage()
        Return Me.EvalAPPResponse(APP_wait_longer)

    End Function

    Public Function Boot_Get_Flash_Info() As Boolean
        Me.WorkerHelper.ReportStatus("get flash info")
        Me.gcmder.MessageBuilder.BOOT_get_flash_info()
        Me.gcmder.SendMessage()
        Return Me.EvalAPPResponse(APP_wait_longer)
    End Function

    Public Function Boot_Start() As Boolean
        Me.WorkerHelper.ReportStatus("start boot")
        Me.gcmder.MessageBuilder.BOOT_start()
        Me.gcmder.SendMessage()
        Return Me.EvalAPPResponse(APP_wait_long)
    End Function

    Public Function Boot_Stop(ByVal f As EVSABEX_flash_info_ext) As Boolean
        Me.WorkerHelper.ReportStatus("stop boot")
        ' The extended descriptor is sent with its byte count; Boot_Stop_2 sends the stop message
        ' with no payload.
        Me.gcmder.MessageBuilder.BOOT_stop(f.ToByteArray(), f.ByteArraySize())
        Me.gcmder.SendMessage()
        Return Me.EvalAPPResponse(APP_wait_longer)
    End Function

    Public Function Boot_Stop_2() As Boolean
        Me.WorkerHelper.ReportStatus("stop boot_2")
        Me.gcmder.MessageBuilder.BOOT_stop_2()
        Me.gcmder.SendMessage()
        Return Me.EvalAPPResponse(APP_wait_long)
    End Function

    ''' <summary>
    ''' These three helpers report optional text and return a fixed Boolean, so each call site can
    ''' report and return in one statement.
    ''' </summary>
    Private Function EvalCancelRequest() As Boolean
        Me.WorkerHelper.ReportStatus("task cancelled")
        Return False
    End Function

    ''' <summary>
    ''' The String argument selects this overload, which only reports success and returns True.
    ''' </summary>
    Private Function EvalAPPResponse(Optional ByVal success_string As String = "") As Boolean
        If success_string <> "" Then Me.WorkerHelper.ReportStatus(success_string)
        Return True
    End Function

    ''' <summary>
    ''' Every failure path in this class ends here, so False always comes with its status text when
    ''' one is given.
    ''' </summary>
    Private Function EvalCommErrors(Optional ByVal err_string As String = "") As Boolean
        If err_string <> "" Then Me.WorkerHelper.ReportStatus(err_string)
        Return False
    End Function
End Class
