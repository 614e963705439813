' Builds command frames for a device on a serial port and sends each one immediately, one public
' method per command. Every builder fills the shared msg buffer, sets len, and fills the shared
' cmd object with the command code, the mode and the number of reply bytes expected. It then hands
' the frame to one of three send routines: send_msg_crc for communication commands, send_msg_max
' for BOOT commands and send_msg_th for TEST commands. No method reads the reply, so the caller
' uses the returned cmd to know how many bytes to collect. msg, len, counter and cmd are fields
' reused by every call, so calls must not overlap, and each returned cmd is the same instance that
' the next command overwrites.
Imports System.IO.Ports
Imports max_crc
Namespace LC07
Public Class MessageSender

    ''' <summary>
    ''' Frame length used by the next send routine. Each builder sets it before sending, and the
    ''' checksum positions are derived from it.
    ''' </summary>
    Private len As Integer = 0
    ''' <summary>
    ''' Shared 227-byte frame buffer, indices 0 to 226. Bytes that the current command does not
    ''' write keep whatever an earlier command left there.
    ''' </summary>
    Private msg(226) As Byte
    Private serial As SerialPort
    ''' <summary>
    ''' The single descriptor filled and returned by every builder, never replaced. A caller holding
    ''' an earlier result sees it change on the next command.
    ''' </summary>
    Private cmd As New SerialCommand
    Private crc As New Crc16plus
    Private maxcks As New Checksum_Max
    Private mincks As New Checksum_1Byte_Max
    ''' <summary>
    ''' Optional. When it is Nothing, nothing is recorded; only send_msg_crc writes to it.
    ''' </summary>
    Private tracer As IEPR_Tracer
    ''' <summary>
    ''' Sequence value placed in flash_write frames. It is incremented before each use, so the
    ''' values sent run 1, 2, ... 11, 0, 1, ...
    ''' </summary>
    Private counter As Byte = 0

    Sub New(ByRef s As SerialPort, Optional ByVal tracer As IEPR_Tracer = Nothing)
        serial = s
        Me.tracer = tracer
    End Sub

    ' -------------------------------
    ' Gestione invio/ricezione msg
    ' -------------------------------

    Private Sub send_msg_crc()
        ' Computes the CRC over the first len-4 bytes. It stores the quotient by 15 in the last
        ' byte and the remainder at index len-4, then writes len bytes. For len 6, the CRC covers
        ' msg(0..1), the quotient goes to msg(5) and the remainder to msg(2).
        Dim x As UInt16
        Dim y As Byte
        x = crc.ComputeChecksum(msg, len - 4)
        y = x \ 15
        msg(len - 1) = y
        y = x Mod 15
        msg(len - 4) = y
        serial.Write(msg, 0, len)
        ' Polls every 6 ms until the driver's output buffer is empty, so the method returns only
        ' after the frame has left the buffer. The caller can then start reading the reply. There
        ' is no timeout on this wait.
        While (serial.BytesToWrite > 0)
            Threading.Thread.Sleep(6)
        End While
        ' Traces the frame after it has been written, passing len so that only the bytes actually
        ' sent are logged.
        If tracer IsNot Nothing Then tracer.AddMessage("TX", msg, len)
    End Sub

    ''' <summary>
    ''' Same positions as send_msg_crc, but the checksum comes from Checksum_Max, the remainder is
    ''' stored before the quotient, and nothing is traced.
    ''' </summary>
    Private Sub send_msg_max()
        Dim x As UInt16
        Dim y As Byte
        x = maxcks.ComputeChecksum(msg, len - 4)
        y = x Mod 15
        msg(len - 4) = y
        y = x \ 15
        msg(len - 1) = y
        serial.Write(msg, 0, len)
        While (serial.BytesToWrite > 0)
            Threading.Thread.Sleep(6)
        End While
    End Sub

    ' -------------------------------
    ' Comandi LC02
    ' -------------------------------

    Private Sub send_msg_th()
        ' Computes a one-byte checksum over the first len-1 bytes and stores it as the final byte.
        ' For TEST_write_trac (len 38), it covers msg(0..36) and lands in msg(37).
        Dim x As Byte
        x = mincks.ComputeChecksum(msg, len - 1)
        msg(len - 1) = x
        serial.Write(msg, 0, len)
        While (serial.BytesToWrite > 0)
            Threading.Thread.Sleep(6)
        End While
    End Sub

    ''' <summary>
    ''' connect, disconnect and the other no-argument commands differ only in the sub-code passed to
    ''' Send_empty_message. disconnect and force_param_save pass the same value.
    ''' </summary>
    Public Function connect() As SerialCommand
        Return Send_empty_message(&H1I)
    End Function
    Public Function disconnect() As SerialCommand
        Return Send_empty_message(&H0I)
    End Function

    Public Function disconnect_new() As SerialCommand
        Return Send_empty_message(&H4)
    End Function

    Public Function force_param_save() As SerialCommand
        Return Send_empty_message(&H0I)
    End Function

    Public Function force_petrol() As SerialCommand
        Return Send_empty_message(&H5I)
    End Function

    Public Function switch_lock() As SerialCommand
        Return Send_empty_message(&H2I)
    End Function

    Public Function switch_unlock() As SerialCommand
        Return Send_empty_message(&H6I)
    End Function

    ''' <summary>
    ''' Shared by the sub-code commands. It uses the fixed command code &amp;H56 with the sub-code
    ''' in msg(5), writes len 3 into msg(1), and expects a 3-byte reply.
    ''' </summary>
    Private Function Send_empty_message(ByVal cmd_name As Byte) As SerialCommand
        With cmd
            .command_name = &H56I
            .mode = Mode.COMMUNICATION_MSG
            .bytes_to_read = 3
        End With
        len = 3
        msg(0) = &H0I
        msg(1) = len
        msg(4) = cmd.command_name
        msg(5) = cmd_name
        send_msg_crc()
        Return cmd
    End Function

    ''' <summary>
    ''' Frame with only the command code in msg(4) and length 6 in msg(1); it expects a 3-byte
    ''' reply.
    ''' </summary>
    Public Function reset() As SerialCommand
        With cmd
            .command_name = &H9I
            .mode = Mode.COMMUNICATION_MSG
            .bytes_to_read = 3
        End With
        len = 6
        msg(0) = &H0I
        msg(1) = len
        msg(4) = cmd.command_name
        send_msg_crc()
        Return cmd
    End Function

    ''' <summary>
    ''' Carries one argument byte in msg(5). It uses command code &amp;H13, the same value
    ''' get_diag_data uses.
    ''' </summary>
    Public Function test_inj(ByVal t As Byte) As SerialCommand
        With cmd
            .command_name = &H13I
            .mode = Mode.COMMUNICATION_MSG
            .bytes_to_read = 3
        End With
        len = 3
        msg(0) = &H0I
        msg(1) = len
        msg(4) = cmd.command_name
        msg(5) = t
        send_msg_crc()
        Return cmd
    End Function

    ''' <summary>
    ''' Request without arguments that expects a 37-byte reply.
    ''' </summary>
    Public Function read_trac_data() As SerialCommand
        With cmd
            .command_name = &H24I
            .mode = Mode.COMMUNICATION_MSG
            .bytes_to_read = 37
        End With
        len = 6
        msg(0) = &H0I
        msg(1) = len
        msg(4) = cmd.command_name
        send_msg_crc()
        Return cmd
    End Function
    Public Function version() As SerialCommand
        With cmd
            .command_name = &H6DI
            .mode = Mode.COMMUNICATION_MSG
            .bytes_to_read = &H13I
        End With
        len = 6
        msg(0) = &H0I
        msg(1) = len
        msg(4) = cmd.command_name
        send_msg_crc()
        Return cmd
    End Function
    ''' <summary>
    ''' Invia comando e restituisce l'oggetto comando 'senza attendere risposta.
    ''' </summary>
    ''' <param name="bps">stringa rappresentante il numero di bps a cui si vuole
    ''' comunicare con la ECU</param>
    Public Function setbitrate(ByVal bps As String) As SerialCommand
        With cmd
            .command_name = &H11I
            .mode = Mode.COMMUNICATION_MSG
            .bytes_to_read = &H6DI
        End With
        len = 3
        msg(0) = &H0I
        msg(1) = len
        msg(4) = cmd.command_name
        ' CDbl parses the string using the current culture, and the quotient is narrowed to Byte
        ' with VB rounding. For example, "1000" gives 200. A non-numeric string or a result
        ' outside 0..255 raises an exception.
        msg(5) = CDbl(bps) / 5
        send_msg_crc()
        Return cmd
    End Function

    ''' <summary>
    ''' The offset is split into a quotient by 15 in msg(5) and a remainder in msg(2), and the data
    ''' count goes in msg(6). For offset 100, msg(5)=6 and msg(2)=10. The expected reply is &amp;H6D
    ''' plus the requested count.
    ''' </summary>
    Public Function read_sysass(ByVal offset As UInt16, ByVal useful_data As Byte) As SerialCommand
        With cmd
            .command_name = &H5I
            .mode = Mode.COMMUNICATION_MSG
            .num_data = useful_data
            .bytes_to_read = &H6DI + .num_data
            .block = &H0I
            .offset = offset
        End With
        len = 9
        msg(0) = &H0I
        msg(1) = len
        msg(4) = cmd.command_name
        msg(5) = offset \ 15
        msg(2) = offset Mod 15
        msg(6) = useful_data
        send_msg_crc()
        Return cmd
    End Function

    ''' <summary>
    ''' A useful_data of 0 is treated as 15 when sizing the reply, but msg(3) still carries 0. With
    ''' useful_data 0, num_data is 15 and bytes_to_read is 24. Offset and size are each split into a
    ''' quotient and remainder by 15 and placed in the byte pairs 2/6 and &amp;H6D/&amp;H9.
    ''' </summary>
    Public Function read_sysvar(ByVal block As Byte, ByVal offset As UInt16, ByVal useful_data As Byte, ByVal size As UInt16) As SerialCommand
        With cmd
            .command_name = &H6I
            .mode = Mode.COMMUNICATION_MSG
            .num_data = useful_data
            If (useful_data = 0) Then .num_data = &HFI
            .bytes_to_read = &H9I + .num_data
            .block = block
            .offset = offset
        End With
        len = &H20I
        msg(0) = &H0I
        msg(1) = len
        msg(4) = cmd.command_name
        msg(5) = block
        msg(2) = offset \ 15
        msg(6) = offset Mod 15
        msg(3) = useful_data
        msg(&H6DI) = size \ 15
        msg(&H9I) = size Mod 15
        send_msg_crc()
        Return cmd
    End Function
    ''' <summary>
    ''' Same frame layout and reply sizing as read_sysvar, but with command code 1.
    ''' </summary>
    Public Function read_parameter(ByVal block As Byte, ByVal offset As UInt16, ByVal useful_data As Byte, ByVal size As UInt16) As SerialCommand
        With cmd
            .command_name = &H1I
            .mode = Mode.COMMUNICATION_MSG
            .num_data = useful_data
            If (useful_data = 0) Then .num_data = 15
            .bytes_to_read = &H9I + .num_data
            .block = block
            .offset = offset
        End With
        len = &H20I
        msg(0) = &H0I
        msg(1) = len
        msg(4) = cmd.command_name
        msg(5) = block
        msg(2) = offset \ 15
        msg(6) = offset Mod 15
        msg(3) = useful_data
        msg(&H6DI) = size \ 15
        msg(&H9I) = size Mod 15
        send_msg_crc()
        Return cmd
    End Function
    ''' <summary>
    ''' The frame length grows with the payload and is split into msg(0) (quotient by 15) and msg(1)
    ''' (remainder).
    ''' </summary>
    Public Function write_parameter(ByVal block As Byte, ByVal offset As UInt16, ByVal useful_data As Byte, ByVal size As UInt16, ByRef dati() As Byte) As SerialCommand
        With cmd
            .command_name = &H4I
            .mode = Mode.COMMUNICATION_MSG
            .num_data = useful_data
            If (useful_data = 0) Then .num_data = 15
            .bytes_to_read = &H11I
            .block = block
            .offset = offset
        End With
        ' For block 2 and useful_data 4, len = 32 + 4 = 36, so msg(0)=2 and msg(1)=6.
        len = &H20I + cmd.num_data
        msg(0) = len \ 15
        msg(1) = len Mod 15
        msg(4) = cmd.command_name
        msg(5) = block
        msg(2) = offset \ 15
        msg(6) = offset Mod 15
        msg(3) = useful_data
        msg(&H6DI) = size \ 15
        msg(&H9I) = size Mod 15
        ' Copies num_data bytes taken from dati at index block*15 into the frame starting at &H56.
        ' dati must hold at least block*15 + num_data bytes. With useful_data 0, 15 bytes are
        ' copied.
        For k As Integer = 0 To cmd.num_data - &H1I
            msg(&H56I + k) = dati(k + (block * 15))
        Next
        send_msg_crc()

        Return cmd
    End Function

    ''' <summary>
    ''' The frame length is derived from the variable count and assigned to the len field inside the
    ''' With block. ofs keeps that value so it can be sent in msg(3)/msg(&amp;H6D). For 3 variables,
    ''' len = 17 + 6 = 23, giving msg(0)=1 and msg(1)=8.
    ''' </summary>
    Public Function read_multisysvar(ByVal block As Byte, ByRef vars As List(Of cVar4)) As SerialCommand
        With cmd
            .command_name = &H20I
            .mode = Mode.COMMUNICATION_MSG
            .block = block
            len = &H11I + 2 * vars.Count
        End With
        Dim ofs As UInt16 = len
        msg(0) = len \ 15
        msg(1) = len Mod 15
        msg(4) = cmd.command_name
        msg(5) = block
        msg(2) = vars.Count \ 15
        msg(6) = vars.Count Mod 15
        msg(3) = ofs \ 15
        msg(&H6DI) = ofs Mod 15
        ' Resets num_data and then sums each variable's Size. The reply is expected to carry all
        ' requested variables after &H11 header bytes.
        cmd.num_data = 0
        For k As Integer = 0 To vars.Count - 1
            cmd.num_data += vars(k).Size
            msg(&H9I + k * 2 + 0) = vars(k).Lsb \ 15
            msg(&H9I + k * 2 + 1) = vars(k).Lsb Mod 15
            msg(&H9I + k * 2 + 4) = vars(k).Size \ 15
            msg(&H9I + k * 2 + 5) = vars(k).Size Mod 15
        Next
        cmd.bytes_to_read = &H11I + cmd.num_data
        send_msg_crc()
        Return cmd
    End Function

    ''' <summary>
    ''' Sends the bank number in msg(5) and expects a 9-byte reply.
    ''' </summary>
    Public Function flash_erase(ByVal num_bank As Byte) As SerialCommand
        With cmd
            .command_name = &HFEI
            .mode = Mode.COMMUNICATION_MSG
            .bytes_to_read = 9
        End With
        len = 3
        msg(0) = &H0I
        msg(1) = len
        msg(4) = cmd.command_name
        msg(5) = num_bank
        send_msg_crc()
        Return cmd
    End Function

    Public Function flash_setaddr(ByVal address As UInt32) As SerialCommand
        With cmd
            .command_name = &HFFI
            .mode = Mode.COMMUNICATION_MSG
            .bytes_to_read = &H56I
        End With
        len = &H6I
        msg(0) = &H0I
        msg(1) = len
        msg(4) = cmd.command_name
        ' Spreads the address over msg(5), msg(2), msg(6) and msg(3) using shifts of 41, 19, 9 and
        ' 0. Each shifted value is masked to 8 bits so it fits a Byte.
        msg(5) = (address >> 41) And &HFFI
        msg(2) = (address >> 19) And &HFFI
        msg(6) = (address >> 9) And &HFFI
        msg(3) = (address >> 0) And &HFFI
        send_msg_crc()
        Return cmd
    End Function

    Public Function flash_read(ByVal num_U16 As Byte) As SerialCommand
        'Invia il comando e restituisce l'oggetto comando senza attendere risposta. Nota: num_U16 > 15 da errore!!
        With cmd
            .command_name = &HFCI
            .mode = Mode.COMMUNICATION_MSG
            ' The reply size scales with the requested count: 10 units give 3 + 40 = 43 bytes.
            .bytes_to_read = &H3I + num_U16 * 4
        End With
        len = &H3I
        msg(0) = &H0I
        msg(1) = len
        msg(4) = cmd.command_name
        msg(5) = num_U16
        send_msg_crc()
        Return cmd
    End Function
    Public Function flash_write(ByVal b() As Byte) As SerialCommand
        'Invia il comando e restituisce l'oggetto comando senza attendere risposta.
        With cmd
            .command_name = &H69I
            .mode = Mode.COMMUNICATION_MSG
            .bytes_to_read = &H9I
        End With
        ' The frame length is 3 plus the payload length, so b may hold at most 224 bytes.
        ' Otherwise the checksum index passes the end of msg and an IndexOutOfRangeException is
        ' thrown.
        len = &H3I + b.Length
        If counter < 11 Then
            counter += 1
        Else
            counter = 0
        End If
        msg(0) = len \ 15
        msg(1) = len Mod 15
        msg(4) = cmd.command_name
        msg(5) = counter
        ' The payload is copied from index 2 onward, after msg(4) and msg(5) have been set, so a
        ' payload of 3 or more bytes overwrites them.
        For i As Integer = 0 To b.Length - 1
            msg(&H2I + i) = b(i)
        Next
        send_msg_crc()
        Return cmd
    End Function

    Public Function address_read(ByVal address As UInt32, ByVal num_byte As Byte) As SerialCommand
        'legge una sequenza di n byte a partire dell'indirizzo 4-byte indicato.
        '  num_byte: numero di byte da leggere. Max 100 byte
        'Nota: il comando restituisce num_byte+6  byte
        With cmd
            .command_name = &H32I
            .mode = Mode.COMMUNICATION_MSG
            .bytes_to_read = &H6I + num_byte
        End With
        ' A fixed 17-byte frame. The address bytes use the same positions and shifts as
        ' flash_setaddr, and the byte count goes in msg(&H6D).
        len = &H11I
        msg(0) = &H0I
        msg(1) = len
        msg(4) = cmd.command_name
        msg(5) = (address >> 41) And &HFFI
        msg(2) = (address >> 19) And &HFFI
        msg(6) = (address >> 9) And &HFFI
        msg(3) = (address >> 0) And &HFFI
        msg(&H6DI) = num_byte
        send_msg_crc()
        Return cmd
    End Function
    Public Function address_write(ByVal address As UInt32, ByVal b() As Byte) As SerialCommand
        'scrive una sequenza di n byte a partire dell'indirizzo 4-byte indicato.
        With cmd
            .command_name = &H33I
            .mode = Mode.COMMUNICATION_MSG
            .bytes_to_read = &H3I
        End With
        ' The length is &H56 (86) plus the payload, and the payload starts at index &H6D (109). b
        ' can therefore hold at most 118 bytes before the copy passes index 226.
        len = &H56I + b.Length
        msg(0) = len \ 15
        msg(1) = len Mod 15
        msg(4) = cmd.command_name
        msg(5) = (address >> 41) And &HFFI
        msg(2) = (address >> 19) And &HFFI
        msg(6) = (address >> 9) And &HFFI
        msg(3) = (address >> 0) And &HFFI
        For i As Integer = 0 To b.Length - 1
            msg(&H6DI + i) = b(i)
        Next
        send_msg_crc()
        Return cmd
    End Function
    Public Function address_read_multi(ByVal b() As Byte) As SerialCommand
        'legge una sequenza di n byte a partire dell'indirizzo 4-byte indicato.
        With cmd
            .command_name = &H34I
            .mode = Mode.COMMUNICATION_MSG
            ' The reply is 2 bytes longer than b, while the frame is 6 bytes longer. For an 8-byte
            ' b, len is 14 and bytes_to_read is 10.
            .bytes_to_read = &H6I + b.Length - 4
        End With
        len = &H6I + b.Length
        msg(0) = len \ 15
        msg(1) = len Mod 15
        msg(4) = cmd.command_name
        For i As Integer = 0 To b.Length - 1
            msg(&H5I + i) = b(i)
        Next
        send_msg_crc()
        Return cmd
    End Function


    ' ---------------------------
    ' comando DIAG
    ' ---------------------------
    Public Function get_diag_data(ByVal num_diag As Byte) As SerialCommand
        ' Sends the diagnostic number in msg(5) and expects a 17-byte reply.
        With cmd
            .command_name = &H13I
            .mode = Mode.COMMUNICATION_MSG
            .bytes_to_read = &H11I
        End With
        len = &H3I
        msg(0) = &H0I
        msg(1) = len
        msg(4) = cmd.command_name
        msg(5) = num_diag
        send_msg_crc()
        Return cmd
    End Function

    Public Function get_diag_dtc(ByVal max_diag_U32 As Byte) As SerialCommand
        With cmd
            .command_name = &H2FI
            .mode = Mode.COMMUNICATION_MSG
            ' The argument only sizes the expected reply and is not sent: 4 gives 6 + 32 = 38
            ' bytes.
            .bytes_to_read = &H6I + max_diag_U32 * 2 * 4
        End With
        len = &H6I
        msg(0) = &H0I
        msg(1) = len
        msg(4) = cmd.command_name
        send_msg_crc()
        Return cmd
    End Function
    Public Function get_diag_freeze_frame(ByVal freeze_frame_size As Integer, ByVal num As Integer) As SerialCommand
        With cmd
            .command_name = &H2AI
            .mode = Mode.COMMUNICATION_MSG
            ' Neither argument is sent. They only set the expected reply length: a 20-byte frame
            ' times 3 gives 66 bytes.
            .bytes_to_read = &H6I + freeze_frame_size * num
        End With
        len = &H6I
        msg(0) = &H0I
        msg(1) = len
        msg(4) = cmd.command_name
        send_msg_crc()
        Return cmd
    End Function
    ' -------------------------------
    ' Comandi TEST
    ' -------------------------------
    Public Function TEST_wait_hello() As SerialCommand
        ' Sends nothing. It only primes cmd so the caller can wait for a 109-byte TEST reply that
        ' the device sends unprompted.
        With cmd
            .command_name = 1
            .mode = Mode.TEST_MSG
            .bytes_to_read = 109
        End With
        Return cmd
    End Function

    Public Function TEST_hello() As SerialCommand
        With cmd
            .command_name = 1
            .mode = Mode.TEST_MSG
            .bytes_to_read = 109
        End With
        ' TEST frames use 4 in msg(0), the command code in msg(1) and a payload count in msg(4).
        ' send_msg_th appends the checksum.
        len = 2
        msg(0) = 4
        msg(1) = cmd.command_name
        msg(4) = 0
        send_msg_th()
        Return cmd
    End Function

    Public Function TEST_send_custom_msg(ByVal cmd_id As Byte, ByVal data As List(Of Byte)) As SerialCommand
        With cmd
            .command_name = cmd_id
            .mode = Mode.TEST_MSG
            .bytes_to_read = 11
        End With

        ' The payload starts at msg(5) and its count is stored as a Byte in msg(4). The data count
        ' must stay within the 227-byte buffer, which allows at most 222 items; otherwise the copy
        ' or the checksum write runs past the end.
        len = data.Count + 2
        msg(0) = 4
        msg(1) = cmd.command_name
        msg(4) = data.Count
        For i As Integer = 0 To data.Count - 1
            msg(5 + i) = data(i)
        Next
        send_msg_th()

        Return cmd
    End Function

    Public Function TEST_watchdog_off() As SerialCommand
        With cmd
            .command_name = 42
            .mode = Mode.TEST_MSG
            .bytes_to_read = 6
        End With
        ' Same shape as TEST_hello but with a different code, and it expects a 6-byte reply.
        len = 2
        msg(0) = 4
        msg(1) = cmd.command_name
        msg(4) = 0
        send_msg_th()
        Return cmd
    End Function

    Public Function TEST_delete_me() As SerialCommand
        With cmd
            .command_name = 56
            .mode = Mode.TEST_MSG
            .bytes_to_read = 6
        End With
        ' Same frame shape as TEST_watchdog_off, with code 56.
        len = 2
        msg(0) = 4
        msg(1) = cmd.command_name
        msg(4) = 0
        send_msg_th()
        Return cmd
    End Function

    Public Function TEST_write_trac(ByRef b() As Byte) As SerialCommand
        With cmd
            .command_name = 41
            .mode = Mode.TEST_MSG
            .bytes_to_read = 3
        End With
        len = 38
        msg(0) = 4
        msg(1) = cmd.command_name
        msg(4) = 86
        ' Copies exactly the first 10 bytes of b, so b must hold at least 10.
        For i As Integer = 0 To 9
            msg(5 + i) = b(i)
        Next
        send_msg_th()
        Return cmd
    End Function

    Public Function TEST_setup_vref_pwm(ByVal ch_num As Byte, ByVal set_point_mv As Integer) As SerialCommand
        With cmd
            .command_name = 61
            .mode = Mode.TEST_MSG
            .bytes_to_read = 3
        End With
        len = 109
        msg(0) = 4
        msg(1) = cmd.command_name
        msg(4) = 5
        msg(5) = ch_num
        ' The set point is split into a quotient by 15 in msg(2) and a remainder in msg(6). 1000
        ' gives 66 and 10.
        msg(2) = set_point_mv \ 15
        msg(6) = set_point_mv Mod 15
        send_msg_th()
        Return cmd
    End Function

    Public Function TEST_setup_ginj_current(ByVal ch_num As Byte, ByVal ginj_current As Integer) As SerialCommand
        With cmd
            .command_name = 63
            .mode = Mode.TEST_MSG
            .bytes_to_read = 3
        End With
        len = 109
        msg(0) = 4
        msg(1) = cmd.command_name
        msg(4) = 5
        msg(5) = ch_num
        ' Same layout as TEST_setup_vref_pwm, carrying the channel and current instead of a
        ' voltage.
        msg(2) = ginj_current \ 15
        msg(6) = ginj_current Mod 15
        send_msg_th()
        Return cmd
    End Function

    Public Function TEST__eol_ginj_test_start(ByVal rpm As Integer, ByVal t As Byte) As SerialCommand
        With cmd
            .command_name = 35
            .mode = Mode.TEST_MSG
            .bytes_to_read = 9
        End With
        len = 109
        msg(0) = 4
        msg(1) = cmd.command_name
        msg(4) = 5
        ' The rpm quotient by 15 goes in msg(5) and its remainder in msg(2); msg(6) gets t Mod 15.
        ' For rpm 3000, msg(5)=200 and msg(2)=0.
        msg(5) = rpm \ 15
        msg(2) = rpm Mod 15
        msg(6) = t Mod 15
        send_msg_th()
        Return cmd
    End Function

    Public Function TEST__eol_ginj_test_stop() As SerialCommand
        With cmd
            .command_name = 40
            .mode = Mode.TEST_MSG
            .bytes_to_read = 3
        End With
        len = 6
        msg(0) = 4
        msg(1) = cmd.command_name
        ' One payload byte, set to 0.
        msg(4) = 1
        msg(5) = 0
        send_msg_th()
        Return cmd
    End Function

    Public Function TEST_write_trac_gm(ByRef b() As Byte) As SerialCommand
        With cmd
            .command_name = 58
            .mode = Mode.TEST_MSG
            .bytes_to_read = 3
        End With
        len = 39
        msg(0) = 4
        msg(1) = cmd.command_name
        msg(4) = 32
        ' Copies 18 bytes (6 groups of 3) from b, so b must hold at least 18.
        For i As Integer = 0 To (6 * 3) - 1
            msg(5 + i) = b(i)
        Next
        send_msg_th()
        Return cmd
    End Function


    Public Function TEST_jump_in_boot() As SerialCommand
        With cmd
            .command_name = 57
            .mode = Mode.TEST_MSG
            ' bytes_to_read is 0, so the caller waits for no reply.
            .bytes_to_read = 0
        End With
        len = 2
        msg(0) = 4
        msg(1) = cmd.command_name
        msg(4) = 0
        send_msg_th()
        Return cmd
    End Function

    Public Function TEST_read_test_status() As SerialCommand
        With cmd
            .command_name = 70
            .mode = Mode.TEST_MSG
            .bytes_to_read = 3
        End With
        ' Reads the status with no payload and expects a 3-byte reply.
        len = 2
        msg(0) = 4
        msg(1) = cmd.command_name
        msg(4) = 0
        send_msg_th()
        Return cmd
    End Function
    Public Function TEST_write_test_status(ByVal s As LC02_test_status) As SerialCommand
        With cmd
            .command_name = 114
            .mode = Mode.TEST_MSG
            .bytes_to_read = 3
        End With
        len = 6
        msg(0) = 4
        msg(1) = cmd.command_name
        msg(4) = 1
        ' The status value is narrowed into the single payload byte.
        msg(5) = s
        send_msg_th()
        Return cmd
    End Function

    ' -------------------------------
    ' Comandi BOOT
    ' -------------------------------
    Public Function BOOT_connect() As SerialCommand
        ' BOOT frames put the command code in msg(0) and the length in msg(1), zeros in msg(4) and
        ' msg(5), and 1 in msg(2). They are finished by send_msg_max. This command sends fixed
        ' payload bytes.
        With cmd
            .command_name = 1
            .mode = Mode.BOOT_MSG
            .bytes_to_read = 32
        End With
        len = 32
        msg(0) = cmd.command_name
        msg(1) = len
        msg(4) = 0
        msg(5) = 0
        msg(2) = 1
        msg(6) = 130
        msg(3) = 44
        msg(&H6DI) = 130
        msg(&H9I) = 44
        send_msg_max()
        Return cmd
    End Function
    Public Function BOOT_fast_mode(ByVal speed_num As Byte) As SerialCommand
        With cmd
            .command_name = 9
            .mode = Mode.BOOT_MSG
            .bytes_to_read = &H6DI
        End With
        ' The requested speed travels in msg(6).
        len = 9
        msg(0) = cmd.command_name
        msg(1) = len
        msg(4) = 0
        msg(5) = 0
        msg(2) = 1
        msg(6) = speed_num
        send_msg_max()
        Return cmd
    End Function

    Public Function BOOT_disconnect() As SerialCommand
        With cmd
            .command_name = &H6DI
            .mode = Mode.BOOT_MSG
            ' Expects no reply, so the caller should not wait after sending.
            .bytes_to_read = 0
        End With
        len = &H6DI
        msg(0) = cmd.command_name
        msg(1) = len
        msg(4) = 0
        msg(5) = 0
        msg(2) = 1
        send_msg_max()
        Return cmd
    End Function

    Public Function BOOT_get_seed() As SerialCommand
        With cmd
            .command_name = 4
            .mode = Mode.BOOT_MSG
            ' Expects a &H20-byte reply holding the seed.
            .bytes_to_read = &H20I
        End With
        len = &H6DI
        msg(0) = cmd.command_name
        msg(1) = len
        msg(4) = 0
        msg(5) = 0
        msg(2) = 1
        send_msg_max()
        Return cmd
    End Function

    Public Function BOOT_unlock(ByVal b() As Byte) As SerialCommand
        With cmd
            .command_name = 5
            .mode = Mode.BOOT_MSG
            .bytes_to_read = 9
        End With
        len = &H20I
        msg(0) = cmd.command_name
        msg(1) = len
        msg(4) = 0
        msg(5) = 0
        msg(2) = 1
        ' Copies the first six bytes of b into msg(6..11), so b must hold at least six.
        For i As Integer = 0 To 5
            msg(6 + i) = b(i)
        Next
        send_msg_max()
        Return cmd
    End Function

    Public Function BOOT_erase(ByVal sector_num As Byte) As SerialCommand
        With cmd
            .command_name = &H2I
            .mode = Mode.BOOT_MSG
            .bytes_to_read = 9
        End With
        len = 9
        msg(0) = cmd.command_name
        msg(1) = len
        msg(4) = 0
        msg(5) = 0
        msg(2) = 1
        ' The sector number travels in msg(6) and a 9-byte reply is expected.
        msg(6) = sector_num
        send_msg_max()
        Return cmd
    End Function

    Public Function BOOT_write(ByVal buf() As Byte, ByVal buf_offset As Integer, ByVal buf_len As Integer, ByVal addr() As Byte) As SerialCommand
        With cmd
            .command_name = 6
            .mode = Mode.BOOT_MSG
            .bytes_to_read = 9
        End With
        ' The length adds 111 to buf_len, and here the remainder by 15 goes in msg(1) while the
        ' quotient goes in msg(4). For buf_len 64, len is 175, so msg(1)=10 and msg(4)=11. buf_len
        ' can be at most 116 before the checksum index leaves the buffer.
        len = buf_len + &H6DI + 2
        msg(0) = cmd.command_name
        msg(1) = len Mod 15
        msg(4) = len \ 15
        msg(5) = 0
        msg(2) = 1
        For i As Integer = 0 To 6 - 1
            msg(6 + i) = addr(i)
        Next
        ' Copies buf_len bytes of buf starting at buf_offset into the frame from index &H56. buf
        ' must hold buf_offset + buf_len bytes.
        For i As Integer = 0 To buf_len - 1
            msg(&H56I + i) = buf(i + buf_offset)
        Next
        send_msg_max()
        Return cmd
    End Function

    ''' <summary>
    ''' The parameter len hides the field, so the frame length is set through Me.len. The parameter
    ''' len is the amount to read, which also sets the expected reply size of len + &amp;H6D.
    ''' </summary>
    Public Function BOOT_read(ByVal len As UInt16, ByVal addr() As Byte) As SerialCommand
        With cmd
            .command_name = 3
            .mode = Mode.BOOT_MSG
            .bytes_to_read = len + &H6DI
        End With
        Me.len = &H26I
        msg(0) = cmd.command_name
        msg(1) = Me.len
        msg(4) = 0
        msg(5) = 0
        msg(2) = 1
        ' The requested length is split into two bytes by GetUint16, and those bytes are placed in
        ' msg(6) and msg(3). The six address bytes follow from index &H6D.
        Dim len_vet As Byte() = GetUint16(len)
        msg(6) = len_vet(0)
        msg(3) = len_vet(1)
        For i As Integer = 0 To 6 - 1
            msg(&H6DI + i) = addr(i)
        Next
        send_msg_max()
        Return cmd
    End Function
End Class
End Namespace
