' Builds and sends request frames for the LC02 over a serial port, and returns a descriptor that
' tells the caller what reply to expect. Every public method follows the same path. It fills the
' one shared LC02_serial_command with a command code, a mode (STANDARD, TEST or BOOT) and an
' expected reply length. It then writes the frame into the shared msg buffer, sets num_bytes_msg,
' and calls one of three private senders. Each sender appends the checksum for its framing, writes
' the frame and blocks until the port's output buffer drains. Because the buffer, length and
' descriptor are instance fields, calls on one instance must not overlap. A later call overwrites
' the object returned by an earlier one.
Imports max_fw_reader
Imports max_crc
Imports CommonLibVB
Imports System.IO.Ports

''' <summary>
''' classe per il formatte dei messaggi da inviare al LC02
''' </summary>
Public Class LC02_message_sender

#Region "bootloader variables"
    Public Shared NVM_Module_StartAddress() As Integer
    ''' <summary>
    ''' Shared by all instances and Nothing until some caller assigns it. BOOT_read_bank indexes
    ''' NVM_Module_Size by module number, so it must be filled before that call.
    ''' </summary>
    Public Shared NVM_Module_Size() As Integer
#End Region

    ''' <summary>
    ''' Total frame length in bytes, including the trailing checksum. Every builder sets it before
    ''' calling a sender, and the senders use it to find where the checksum goes and how much of msg
    ''' to transmit.
    ''' </summary>
    Private num_bytes_msg As Integer = 0
    ''' <summary>
    ''' One reused frame buffer. Bytes past num_bytes_msg keep whatever an earlier frame left there,
    ''' but they are not transmitted. The longest frame a caller asks for, for example 267 bytes for
    ''' a 256-byte write_parameter, must fit in C_LC02.LC02_MSG_SIZE.
    ''' </summary>
    Private msg(C_LC02.LC02_MSG_SIZE - 1) As Byte
    Private serial_port As System.IO.Ports.SerialPort
    ''' <summary>
    ''' A single descriptor instance that every method mutates and returns. Callers holding an
    ''' earlier reference see it change on the next call.
    ''' </summary>
    Private mLC02_sc As LC02_serial_command = New LC02_serial_command()
    ''' <summary>
    ''' One checksum engine per framing: 16-bit CRC for standard frames, 2-byte checksum for boot
    ''' frames, 1-byte checksum for test frames.
    ''' </summary>
    Private _crc_16plus As New max_crc.Crc16plus
    Private _crc_ck_max As New max_crc.Checksum_Max
    Private _crc_ck1_max As New max_crc.Checksum_1Byte_Max
    Private tracer As IEPR_Tracer
    ''' <summary>
    ''' Sequence byte stamped into each flash_write frame. It lives for the life of the instance and
    ''' is not reset by any other command.
    ''' </summary>
    Private flash_write_package_index As Byte = 0

    ''' <summary>
    ''' The port is stored, not opened, so it must already be open before any send, because
    ''' SerialPort.Write throws on a closed port. Passing no tracer turns off logging of standard
    ''' frames.
    ''' </summary>
    Public Sub New(ByRef s As System.IO.Ports.SerialPort, Optional tracer As IEPR_Tracer = Nothing)
        Me.serial_port = s
        Me.tracer = tracer
    End Sub

    ''' <summary>
    '''   Le righe con il check sum:
    '''   - messaggio con check sum 16bit configurato di default
    '''   - messaggio di boot mode con check sum 16 bit
    '''   - la funzione send_test_msg_with_1byte_cks è usata per i test dell'usciva 1svil (non formattestandard)
    ''' </summary>
    Private Sub send_standard_lc02_message()
        ' The CRC covers everything before its own two bytes. For reset, num_bytes_msg is 5, so
        ' bytes 0-2 are summed and a result of &H1234 is stored as msg(3)=&H34, msg(4)=&H12, low
        ' byte first.
        Dim crc16 As UShort = _crc_16plus.ComputeChecksum(msg, num_bytes_msg - 2)
        msg(num_bytes_msg - 1) = crc16 \ 256
        msg(num_bytes_msg - 2) = crc16 Mod 256
        serial_port.Write(msg, 0, num_bytes_msg)
        ' Write only queues bytes in the driver. Polling BytesToWrite every 5 ms makes the call
        ' return after the frame has left the output buffer, so a caller that starts reading right
        ' after gets the reply to this frame.
        While serial_port.BytesToWrite > 0
            Threading.Thread.Sleep(5)
        End While

        'log
        If tracer IsNot Nothing Then
            ' Only standard frames are logged. The boot and test senders below write without
            ' tracing.
            tracer.AddMessage("send_std_msg 16bits crc", msg, num_bytes_msg)
        End If
    End Sub
    ''' <summary>
    ''' Boot framing: the two checksum bytes come from Checksum_Max over all bytes before them and
    ''' are stored low byte first, the same order as the standard CRC.
    ''' </summary>
    Private Sub send_boot_msg_with_2byte_cks()
        Dim checksum As UShort = _crc_ck_max.ComputeChecksum(msg, num_bytes_msg - 2)
        msg(num_bytes_msg - 2) = checksum Mod 256 'bit piu | bit meno
        msg(num_bytes_msg - 1) = checksum \ 256  'bit piu | bit meno

        serial_port.Write(msg, 0, num_bytes_msg)

        While serial_port.BytesToWrite > 0
            Threading.Thread.Sleep(5)
        End While
    End Sub
    ''' <summary>
    ''' Test framing has a single trailing checksum byte computed over all preceding bytes. For
    ''' TEST_hello, bytes 0-2 are summed and the result goes in msg(3).
    ''' </summary>
    Private Sub send_test_msg_with_1byte_cks()
        Dim checksum As Byte = _crc_ck1_max.ComputeChecksum(msg, num_bytes_msg - 1)
        msg(num_bytes_msg - 1) = checksum
        serial_port.Write(msg, 0, num_bytes_msg)
        While serial_port.BytesToWrite > 0
            Threading.Thread.Sleep(5)
        End While
    End Sub

#Region "comandi generali"

    ''' <param name="param_b">contains the destination address. so that must be the first byte</param>
    Public Function send_custom_msg(param_b As List(Of Byte), ByVal param_bytes_to_read As Int16) As LC02_serial_command
        ' An empty list returns Nothing before anything is sent, and the shared descriptor keeps
        ' its previous contents. Otherwise the first list element becomes the command byte.
        Select Case param_b.Count
            Case 0
                Return Nothing
            Case Else
                mLC02_sc.command_name = param_b(0)
                mLC02_sc.mode = LC02_mode.CUSTOM
        End Select
        mLC02_sc.bytes_to_read = param_bytes_to_read
        ' Two length bytes plus two CRC bytes surround the list; param_b(0) occupies the command
        ' slot. A 3-byte list gives 7: msg(0)=0, msg(1)=7, msg(2..4) from the list, CRC in
        ' msg(5..6).
        num_bytes_msg = param_b.Count + 2 + 2
        ' The standard frame starts with its total length as a big-endian 16-bit value, so frames
        ' over 255 bytes carry a non-zero high byte.
        msg(0) = num_bytes_msg \ 256
        msg(1) = num_bytes_msg Mod 256
        msg(2) = mLC02_sc.command_name
        ' Starts at index 1 because element 0 was already written as the command byte at msg(2).
        For byte_num As Integer = 1 To param_b.Count - 1
            msg(2 + byte_num) = param_b(byte_num)
        Next

        send_standard_lc02_message()

        Return mLC02_sc
    End Function

    ''' <summary>
    ''' verifica se è lanciava o bootloader 
    ''' </summary>
    Public Function connect() As LC02_serial_command
        ' connect, disconnect, disconnect_new, force_petrol, switch_lock and switch_unlock all
        ' send command 9. They differ only in the selector byte: 1, 0, 2, 3, 4 and 5 respectively.
        Return generic_stop_start_selector(1)
    End Function
    Public Function disconnect() As LC02_serial_command
        Return generic_stop_start_selector(0)
    End Function
    Public Function disconnect_new() As LC02_serial_command
        Return generic_stop_start_selector(2)
    End Function
    Public Function force_param_save() As LC02_serial_command
        ' Uses selector 0, so the frame it sends is identical to the one disconnect sends.
        Return generic_stop_start_selector(0)
    End Function

    Public Function force_petrol() As LC02_serial_command
        Return generic_stop_start_selector(3)
    End Function
    Public Function switch_lock() As LC02_serial_command
        Return generic_stop_start_selector(4)
    End Function
    Public Function switch_unlock() As LC02_serial_command
        Return generic_stop_start_selector(5)
    End Function
    ''' <summary>
    ''' Builds a 6-byte frame: length 0/6, command 9, selector b, then the two CRC bytes. The reply
    ''' expected is 6 bytes whatever the selector.
    ''' </summary>
    Private Function generic_stop_start_selector(ByVal b As Byte) As LC02_serial_command
        With mLC02_sc
            .command_name = 9
            .mode = LC02_mode.STANDARD
            .bytes_to_read = 6
        End With
        num_bytes_msg = 6
        msg(0) = 0
        msg(1) = num_bytes_msg
        msg(2) = mLC02_sc.command_name
        msg(3) = b
        send_standard_lc02_message()
        Return mLC02_sc
    End Function


    Public Function reset() As LC02_serial_command
        With mLC02_sc
            .command_name = 8
            .mode = LC02_mode.STANDARD
            .bytes_to_read = 6
        End With
        ' A command with no payload: two length bytes, the command byte and two CRC bytes make 5.
        num_bytes_msg = 5
        msg(0) = 0
        msg(1) = num_bytes_msg

        msg(2) = mLC02_sc.command_name

        send_standard_lc02_message()

        Return mLC02_sc
    End Function


    ''' <summary>
    ''' Sends command 16 with one argument byte and expects 6 bytes back. get_diag_data sends the
    ''' same command code and layout but expects 10 bytes.
    ''' </summary>
    Public Function test_inj(ByVal t As Byte) As LC02_serial_command
        With mLC02_sc
            .command_name = 16
            .mode = LC02_mode.STANDARD
            .bytes_to_read = 6
        End With
        num_bytes_msg = 6
        msg(0) = 0
        msg(1) = num_bytes_msg

        msg(2) = mLC02_sc.command_name
        msg(3) = t

        send_standard_lc02_message()

        Return mLC02_sc
    End Function

    ''' <summary>
    ''' Both the command code and the reply length come from C_LC02, so the expected reply size
    ''' changes only with those constants.
    ''' </summary>
    Public Function read_trac_data() As LC02_serial_command
        With mLC02_sc
            .command_name = C_LC02.LC02_CMD_READ_TRAC_DATA
            .mode = LC02_mode.STANDARD
            .bytes_to_read = C_LC02.BYTES_TO_READ_READ_TRAC_DATA
        End With
        num_bytes_msg = 5
        msg(0) = 0
        msg(1) = num_bytes_msg
        msg(2) = mLC02_sc.command_name

        send_standard_lc02_message()

        Return mLC02_sc
    End Function

    Public Function version() As LC02_serial_command
        With mLC02_sc
            .command_name = 7
            .mode = LC02_mode.STANDARD
            .bytes_to_read = 16
        End With
        num_bytes_msg = 5
        msg(0) = 0
        msg(1) = num_bytes_msg
        msg(2) = mLC02_sc.command_name

        send_standard_lc02_message()

        Return mLC02_sc
    End Function

    ''' <summary>
    ''' The rate string is reduced to one byte by LC02_bps.ToByte before it is placed in the frame.
    ''' The reply expected is 7 bytes.
    ''' </summary>
    Public Function setbitrate(ByVal bps As String) As LC02_serial_command
        With mLC02_sc
            .command_name = 10
            .mode = LC02_mode.STANDARD
            .bytes_to_read = 7
        End With
        num_bytes_msg = 6
        msg(0) = 0
        msg(1) = num_bytes_msg
        msg(2) = mLC02_sc.command_name
        msg(3) = LC02_bps.ToByte(bps)
        send_standard_lc02_message()
        Return mLC02_sc
    End Function

    ''' <summary>
    ''' The reply is 7 header and CRC bytes plus the requested data count; asking for 10 bytes sets
    ''' bytes_to_read to 17. The descriptor's block is forced to 0 because this command carries no
    ''' block field.
    ''' </summary>
    Public Function read_sysass(ByVal offset As UShort, ByVal useful_data As Byte) As LC02_serial_command
        With mLC02_sc
            .command_name = 3
            .mode = LC02_mode.STANDARD
            .num_data = useful_data
            .bytes_to_read = 7 + .num_data
            .block = 0
            .offset = offset

            ' Layout of the 8 bytes: length 0/8, command 3, offset high and low bytes, data count,
            ' then the CRC.
            num_bytes_msg = 8
            msg(0) = 0
            msg(1) = num_bytes_msg
            msg(2) = mLC02_sc.command_name
            msg(3) = offset \ 256
            msg(4) = offset Mod 256
        End With
        msg(5) = useful_data
        send_standard_lc02_message()
        Return mLC02_sc
    End Function

    ''' <summary>
    ''' Reads useful_data bytes from a block and offset; the frame is 11 bytes: length, command 5,
    ''' block, offset (big-endian), count, size (big-endian), CRC.
    ''' </summary>
    Public Function read_sysvar(ByVal block As Byte, ByVal offset As UShort, ByVal useful_data As Byte, ByVal size As UShort) As LC02_serial_command
        With mLC02_sc
            .command_name = 5
            .mode = LC02_mode.STANDARD
            .num_data = useful_data
            ' A count byte cannot hold 256, so 0 is taken to mean a full 256 bytes. The frame
            ' still carries the raw 0 in msg(6), while num_data becomes 256 and bytes_to_read 264.
            If useful_data = 0 Then
                .num_data = 256
            End If
            .bytes_to_read = 8 + .num_data
            .block = block
            .offset = offset

            num_bytes_msg = 11
            msg(0) = 0
            msg(1) = num_bytes_msg
            msg(2) = mLC02_sc.command_name
            msg(3) = block
            msg(4) = offset \ 256
            msg(5) = offset Mod 256
            msg(6) = useful_data
            msg(7) = size \ 256
            msg(8) = size Mod 256
        End With

        send_standard_lc02_message()
        Return mLC02_sc
    End Function

    ''' <summary>
    ''' Same frame layout and zero-means-256 rule as read_sysvar, only with command 1.
    ''' </summary>
    Public Function read_parameter(ByVal block As Byte, ByVal offset As UShort, ByVal useful_data As Byte, ByVal size As UShort) As LC02_serial_command
        With mLC02_sc
            .command_name = 1
            .mode = LC02_mode.STANDARD
            .num_data = useful_data
            If useful_data = 0 Then
                .num_data = 256
            End If
            .bytes_to_read = 8 + .num_data
            .block = block
            .offset = offset

            num_bytes_msg = 11
            msg(0) = 0
            msg(1) = num_bytes_msg

            msg(2) = mLC02_sc.command_name
            msg(3) = block
            msg(4) = offset \ 256
            msg(5) = offset Mod 256
            msg(6) = useful_data
            msg(7) = size \ 256
            msg(8) = size Mod 256
        End With

        send_standard_lc02_message()
        Return mLC02_sc
    End Function

    ''' <summary>
    ''' Frame length is 11 header and CRC bytes plus the data. A full 256-byte write gives 267, sent
    ''' as msg(0)=1, msg(1)=11. The reply is a fixed 10 bytes regardless of size.
    ''' </summary>
    Public Function write_parameter(ByVal block As Byte, ByVal offset As UShort, ByVal useful_data As Byte, ByVal size As UShort, ByRef dati() As Byte) As LC02_serial_command
        With mLC02_sc
            .command_name = 2
            .mode = LC02_mode.STANDARD
            .num_data = useful_data
            ' As in the reads, a count of 0 means 256 bytes. That governs both the frame length
            ' and how many bytes are copied below.
            If useful_data = 0 Then
                .num_data = 256
            End If
            .bytes_to_read = 10
            .block = block
            .offset = offset

            num_bytes_msg = 11 + .num_data
            msg(0) = num_bytes_msg \ 256
            msg(1) = num_bytes_msg Mod 256

            msg(2) = mLC02_sc.command_name
            msg(3) = block
            msg(4) = offset \ 256
            msg(5) = offset Mod 256
            msg(6) = useful_data
            msg(7) = size \ 256
            msg(8) = size Mod 256
        End With

        ' dati is indexed as one image of 256-byte blocks, so the source starts at block*256.
        ' Block 2 with 16 bytes copies dati(512) to dati(527) into msg(9) to msg(24). The array
        ' must reach that far.
        For i As Integer = 0 To (mLC02_sc.num_data) - 1 Step 1
            msg(9 + i) = dati(i + (block * 256))
        Next


        send_standard_lc02_message()
        Return mLC02_sc
    End Function

    ''' <summary>
    ''' Asks for several variables in one frame. Each entry is 4 bytes, two from Lsb and two from
    ''' Size, both big-endian, starting at msg(8). With 3 variables the frame is 10 + 12 = 22 bytes.
    ''' </summary>
    Public Function read_multisysvar(ByVal block As Byte, ByRef vars As List(Of cVar4)) As LC02_serial_command
        With mLC02_sc
            .command_name = 11
            .mode = LC02_mode.STANDARD
            .block = block
            num_bytes_msg = 10 + vars.Count * 4
            msg(0) = num_bytes_msg \ 256
            msg(1) = num_bytes_msg Mod 256
            msg(2) = mLC02_sc.command_name
            msg(3) = block
            msg(4) = vars.Count \ 256
            msg(5) = vars.Count Mod 256
            ' Bytes 6-7 carry the variable count times C_LC02.BYTES_TO_READ_MULTI_SYSVAR_CHECKSUM.
            ' The product is held in a UShort, so it has to stay within 65535.
            Dim checksum As UShort = vars.Count * C_LC02.BYTES_TO_READ_MULTI_SYSVAR_CHECKSUM
            msg(6) = checksum \ 256
            msg(7) = checksum Mod 256
            .num_data = 0
            For i As Integer = 0 To vars.Count - 1
                ' num_data accumulates every variable's Size, so the expected reply is 10 bytes
                ' plus the sum of all sizes.
                .num_data += vars(i).Size
                msg(8 + (i * 4 + 0)) = vars(i).Lsb \ 256
                msg(8 + (i * 4 + 1)) = vars(i).Lsb Mod 256
                msg(8 + (i * 4 + 2)) = vars(i).Size \ 256
                msg(8 + (i * 4 + 3)) = vars(i).Size Mod 256
            Next

            .bytes_to_read = 10 + .num_data
        End With

        send_standard_lc02_message()
        Return mLC02_sc
    End Function

    ''' <summary>
    ''' Invio del comando di cancellazione della memoria flash
    ''' </summary>
    ''' <param name="num_bank"> numero banchi di memoria da cancellare (0 a 3) </param>
    Public Function flash_erase(ByVal num_bank As Byte) As LC02_serial_command
        With mLC02_sc
            .command_name = C_LC02.CMD_FLASH_ERASE_01
            .mode = LC02_mode.STANDARD
            .bytes_to_read = 8
        End With
        ' Frame is length 0/6, the erase command, the bank count byte, then the CRC. The reply
        ' expected is 8 bytes.
        num_bytes_msg = 6
        msg(0) = 0
        msg(1) = num_bytes_msg

        msg(2) = mLC02_sc.command_name
        msg(3) = num_bank

        send_standard_lc02_message()

        Return mLC02_sc
    End Function

    ''' <summary>
    ''' Invio del comando settaggio indirizzo di memoria di lettura o scrittura
    ''' </summary>
    ''' <param name="address"> indirizzo di memoria del comando </param>
    Public Function flash_setaddr(ByVal address As UInteger) As LC02_serial_command
        With mLC02_sc
            .command_name = C_LC02.CMD_FLASH_SETADDR_01
            .mode = LC02_mode.STANDARD
            .bytes_to_read = 6
        End With
        num_bytes_msg = 9
        msg(0) = 0
        msg(1) = num_bytes_msg

        msg(2) = mLC02_sc.command_name
        ' The 32-bit address goes out most significant byte first: &H00012340 becomes 00 01 23 40
        ' in msg(3) to msg(6), with the CRC at msg(7) and msg(8).
        msg(3) = (address >> 24) And &HFF
        msg(4) = (address >> 16) And &HFF
        msg(5) = (address >> 8) And &HFF
        msg(6) = (address >> 0) And &HFF

        send_standard_lc02_message()

        Return mLC02_sc
    End Function

    ''' <param name="num_U16"> numero di coppie U16 da leggere (max 62) </param>
    Public Function flash_read(ByVal num_U16 As Byte) As LC02_serial_command
        With mLC02_sc
            .command_name = C_LC02.CMD_FLASH_READ_01
            .mode = LC02_mode.STANDARD
            ' Each U16 is two bytes, so the reply is 6 bytes plus twice the count. The documented
            ' maximum of 62 gives 130.
            .bytes_to_read = 6 + (num_U16 * 2)

        End With
        num_bytes_msg = 6
        msg(0) = 0
        msg(1) = num_bytes_msg

        msg(2) = mLC02_sc.command_name
        msg(3) = num_U16
        send_standard_lc02_message()

        Return mLC02_sc
    End Function

    ''' <summary>
    ''' Invio del comando di scrittura di 62U16 della memoria flash
    ''' </summary>
    ''' <param name="b"> valori da memorizzare nella flash a partire dall'indirizzo precedentemente settato con flash_setaddr </param>
    Public Function flash_write(ByVal b() As Byte) As LC02_serial_command
        With mLC02_sc
            .command_name = C_LC02.CMD_FLASH_WRITE_01
            .mode = LC02_mode.STANDARD
            .bytes_to_read = 8
        End With

        ' The frame is the 4-byte header (length, command, sequence byte), the data, and 2 CRC
        ' bytes. 62 U16 values (124 bytes) make a 130-byte frame.
        num_bytes_msg = 6 + b.Length
        ' The counter is bumped before use, so the first frame after construction carries 1. It
        ' runs 1..255 and then wraps to 0, giving each consecutive frame a different sequence
        ' byte.
        If flash_write_package_index < 255 Then
            flash_write_package_index += 1
        Else
            flash_write_package_index = 0
        End If
        msg(0) = num_bytes_msg \ 256
        msg(1) = num_bytes_msg Mod 256
        msg(2) = mLC02_sc.command_name
        msg(3) = flash_write_package_index
        For i As Integer = 0 To b.Length - 1
            msg(4 + i) = b(i)
        Next

        send_standard_lc02_message()
        Return mLC02_sc
    End Function

    ''' <summary>
    ''' Frame is 10 bytes: length, command, big-endian address in msg(3) to msg(6), byte count in
    ''' msg(7), CRC. The reply expected is 5 bytes plus the requested count.
    ''' </summary>
    Public Function address_read(ByVal address As UInteger, ByVal num_byte As Byte) As LC02_serial_command
        With mLC02_sc
            .command_name = C_LC02.CMD_ADDRESS_READ_01
            .mode = LC02_mode.STANDARD
            .bytes_to_read = 5 + num_byte
        End With
        num_bytes_msg = 10
        msg(0) = 0
        msg(1) = num_bytes_msg

        msg(2) = mLC02_sc.command_name
        msg(3) = (address >> 24) And &HFF
        msg(4) = (address >> 16) And &HFF
        msg(5) = (address >> 8) And &HFF
        msg(6) = (address >> 0) And &HFF
        msg(7) = num_byte

        send_standard_lc02_message()

        Return mLC02_sc
    End Function

    ''' <summary>
    ''' The address is big-endian in msg(3) to msg(6), followed directly by the data. Writing 4
    ''' bytes makes a 13-byte frame; the reply is a fixed 6 bytes.
    ''' </summary>
    Public Function address_write(ByVal address As UInteger, ByVal b() As Byte) As LC02_serial_command
        With mLC02_sc
            .command_name = C_LC02.CMD_ADDRESS_WRITE_01
            .mode = LC02_mode.STANDARD
            .bytes_to_read = 6
        End With

        num_bytes_msg = 9 + b.Length
        msg(0) = num_bytes_msg \ 256
        msg(1) = num_bytes_msg Mod 256
        msg(2) = mLC02_sc.command_name
        msg(3) = (address >> 24) And &HFF
        msg(4) = (address >> 16) And &HFF
        msg(5) = (address >> 8) And &HFF
        msg(6) = (address >> 0) And &HFF

        For i As Integer = 0 To b.Length - 1
            msg(7 + i) = b(i)
        Next

        send_standard_lc02_message()
        Return mLC02_sc
    End Function

    ''' <summary>
    ''' The payload b is copied as given after the command byte, with no interpretation here. With 8
    ''' payload bytes the frame is 13 bytes and the reply expected is 5 + 8 - 2 = 11.
    ''' </summary>
    Public Function address_read_multi(ByVal b() As Byte) As LC02_serial_command
        With mLC02_sc
            .command_name = C_LC02.CMD_ADDRESS_READ_MULTI
            .mode = LC02_mode.STANDARD
            .bytes_to_read = 5 + b.Length - 2
        End With

        num_bytes_msg = 5 + b.Length
        msg(0) = num_bytes_msg \ 256
        msg(1) = num_bytes_msg Mod 256
        msg(2) = mLC02_sc.command_name

        For i As Integer = 0 To b.Length - 1
            msg(3 + i) = b(i)
        Next

        send_standard_lc02_message()
        Return mLC02_sc
    End Function

    ''' <summary>
    ''' verifica stato dell'iniettore (non necessariamente quello fbCanale 1) sfasare il messaggio in ingresso da 0 a 5 per richiedere lo stato iniettore sfasato 
    ''' </summary>
    ''' <param name="num_diag">0 = LPM /1 = BOP 1 /2 = BOP2/  3,4,5 = relative alle injector2/3/4 o fuel pressure valve in CRS</param>
    Public Function get_diag_data(ByVal num_diag As Byte) As LC02_serial_command
        ' Same command code and one-byte argument as test_inj, but expects a 10-byte reply.
        With mLC02_sc
            .command_name = 16
            .mode = LC02_mode.STANDARD
            .bytes_to_read = 10
        End With
        num_bytes_msg = 6
        msg(0) = 0
        msg(1) = num_bytes_msg
        msg(2) = mLC02_sc.command_name
        msg(3) = num_diag

        send_standard_lc02_message()

        Return mLC02_sc
    End Function

    ''' <summary>
    ''' No argument is sent. The reply size assumes max_diag_U32 entries of two 4-byte values each,
    ''' plus 5 bytes; 4 entries give 37.
    ''' </summary>
    Public Function get_diag_dtc(ByVal max_diag_U32 As Byte) As LC02_serial_command
        With mLC02_sc
            .command_name = C_LC02.CMD_GET_DIAG_DTC
            .mode = LC02_mode.STANDARD
            .bytes_to_read = 5 + max_diag_U32 * 4 * 2
        End With
        num_bytes_msg = 5
        msg(0) = 0
        msg(1) = num_bytes_msg
        msg(2) = mLC02_sc.command_name

        send_standard_lc02_message()

        Return mLC02_sc
    End Function

    ''' <summary>
    ''' No argument is sent. The reply length is num freeze frames of freeze_frame_size bytes plus
    ''' 5; 3 frames of 20 bytes give 65.
    ''' </summary>
    Public Function get_diag_freeze_frame(ByVal freeze_frame_size As Integer, ByVal num As Integer) As LC02_serial_command
        With mLC02_sc
            .command_name = C_LC02.CMD_GET_DIAG_FREEZE_FRAME
            .mode = LC02_mode.STANDARD
            .bytes_to_read = 5 + freeze_frame_size * num
        End With
        num_bytes_msg = 5
        msg(0) = 0
        msg(1) = num_bytes_msg
        msg(2) = mLC02_sc.command_name

        send_standard_lc02_message()

        Return mLC02_sc
    End Function

#End Region


#Region "test di produzione"

    ''' <summary>
    ''' Transmits nothing. It only loads the descriptor so the caller can wait for an unsolicited
    ''' 7-byte test-mode reply from the device.
    ''' </summary>
    Public Function TEST_wait_hello() As LC02_serial_command
        With mLC02_sc
            .command_name = 1
            .mode = LC02_mode.TEST
            .bytes_to_read = 7
        End With
        Return mLC02_sc
    End Function

    'messaggio per test di comunicazione
    Public Function TEST_hello() As LC02_serial_command
        With mLC02_sc
            .command_name = 1
            .mode = LC02_mode.TEST
            .bytes_to_read = 7
        End With

        ' Test frames begin with 2, then the command, then the payload length. Here the payload is
        ' empty, so the frame is 2, 1, 0 and the 1-byte checksum: 4 bytes.
        num_bytes_msg = 4
        msg(0) = 2
        msg(1) = mLC02_sc.command_name
        msg(2) = 0
        send_test_msg_with_1byte_cks() 'non formattato standard

        Return mLC02_sc
    End Function

    ''' <summary>
    ''' invio messaggio custom di test comunicazione e formattazione checksum
    ''' </summary>
    Public Function TEST_send_custom_msg(ByVal cmd_id As Byte, ByVal data As List(Of Byte)) As LC02_serial_command
        With mLC02_sc
            .command_name = cmd_id
            .mode = LC02_mode.TEST
            ' The reply length is unknown for an arbitrary command, so the descriptor asks for up
            ' to 255 bytes.
            .bytes_to_read = 255
        End With


        ' Three header bytes plus one checksum surround the payload. The count in msg(2) is a
        ' single byte, so the payload must stay within 255 items.
        num_bytes_msg = data.Count + 4
        msg(0) = 2
        msg(1) = mLC02_sc.command_name
        msg(2) = data.Count
        For i As Integer = 0 To data.Count - 1
            msg(3 + i) = data(i)
        Next

        send_test_msg_with_1byte_cks() 'non formattato standard

        Return mLC02_sc
    End Function

    Public Function TEST_watchdog_off() As LC02_serial_command
        With mLC02_sc
            .command_name = &H2A
            .mode = LC02_mode.TEST
            .bytes_to_read = 5
        End With

        num_bytes_msg = 4
        msg(0) = 2
        msg(1) = mLC02_sc.command_name
        msg(2) = 0
        send_test_msg_with_1byte_cks() 'non formattato standard

        Return mLC02_sc
    End Function

    Public Function TEST_delete_me() As LC02_serial_command
        With mLC02_sc
            .command_name = &H38
            .mode = LC02_mode.TEST
            .bytes_to_read = 5
        End With

        num_bytes_msg = 4
        msg(0) = 2
        msg(1) = mLC02_sc.command_name
        msg(2) = 0
        send_test_msg_with_1byte_cks() 'non formattato standard

        Return mLC02_sc
    End Function

    Public Function TEST_write_trac(ByRef b As Byte()) As LC02_serial_command
        With mLC02_sc
            .command_name = 24
            .mode = LC02_mode.TEST
            .bytes_to_read = 6
        End With

        ' The frame size comes from a constant, while exactly 9 bytes are copied from b. The
        ' constant therefore decides where the checksum lands after the 3 header bytes and data; b
        ' needs at least 9 elements.
        num_bytes_msg = C_LC02.BYTES_TO_WRITE_TEST_TRAC
        msg(0) = 2
        msg(1) = mLC02_sc.command_name
        msg(2) = 9     'MODIFICATO PER CAR
        For i As Integer = 0 To 8
            msg(i + 3) = b(i)
        Next

        send_test_msg_with_1byte_cks() 'non formattato standard

        Return mLC02_sc
    End Function

    Public Function TEST_setup_vref_pwm(ByVal ch_num As Byte, ByVal set_point_mv As Integer) As LC02_serial_command
        With mLC02_sc
            .command_name = C_LC02.CMD_SET_PWM_VREF
            .mode = LC02_mode.TEST
            .bytes_to_read = 6
        End With

        ' The payload is 3 bytes: channel, then the set point in millivolts, big-endian. 2500 mV
        ' is sent as &H09, &HC4, and the checksum goes in msg(6).
        num_bytes_msg = 7
        msg(0) = 2
        msg(1) = mLC02_sc.command_name

        msg(2) = 3
        msg(3) = ch_num
        msg(4) = set_point_mv \ 256
        msg(5) = set_point_mv Mod 256

        send_test_msg_with_1byte_cks()

        Return mLC02_sc
    End Function

    Public Function TEST_setup_ginj_current(ByVal ch_num As Byte, ByVal ginj_current As Integer) As LC02_serial_command
        With mLC02_sc
            .command_name = C_LC02.CMD_SET_MODULE_CUR
            .mode = LC02_mode.TEST
            .bytes_to_read = 6
        End With

        ' Same 3-byte payload shape as the PWM reference: channel, then the current value as two
        ' big-endian bytes.
        num_bytes_msg = 7
        msg(0) = 2
        msg(1) = mLC02_sc.command_name

        msg(2) = 3
        msg(3) = ch_num
        msg(4) = ginj_current \ 256
        msg(5) = ginj_current Mod 256

        send_test_msg_with_1byte_cks()

        Return mLC02_sc
    End Function

    Public Function TEST__eol_ginj_test_start(ByVal rpm As Integer, ByVal t As Byte) As LC02_serial_command
        With mLC02_sc
            .command_name = C_LC02.CMD_EOL_GINJ_TEST_START
            .mode = LC02_mode.TEST
            .bytes_to_read = 8
        End With

        ' The payload is rpm as two big-endian bytes followed by t. For example, 3000 rpm is sent
        ' as &H0B, &HB8.
        num_bytes_msg = 7
        msg(0) = 2
        msg(1) = mLC02_sc.command_name

        msg(2) = 3
        msg(3) = rpm \ 256
        msg(4) = rpm Mod 256
        msg(5) = t Mod 256

        send_test_msg_with_1byte_cks()

        Return mLC02_sc
    End Function

    Public Function TEST__eol_ginj_test_stop() As LC02_serial_command
        With mLC02_sc
            .command_name = C_LC02.CMD_EOL_GINJ_TEST_STOP
            .mode = LC02_mode.TEST
            .bytes_to_read = 6
        End With

        num_bytes_msg = 5
        msg(0) = 2
        msg(1) = mLC02_sc.command_name

        ' A one-byte payload of 0, so the frame is 2, command, 1, 0 and the checksum.
        msg(2) = 1
        msg(3) = 0

        send_test_msg_with_1byte_cks()

        Return mLC02_sc
    End Function

    Public Function TEST_write_trac_gm(ByRef b As Byte()) As LC02_serial_command
        With mLC02_sc
            .command_name = C_LC02.CMD_WRITE_TRAC_DATA
            .mode = LC02_mode.TEST
            .bytes_to_read = 6
        End With

        ' Like TEST_write_trac, but 11 data bytes are copied and the frame size comes from its own
        ' constant; b needs at least 11 elements.
        num_bytes_msg = C_LC02.BYTES_TO_WRITE_TEST_TRAC_GM
        msg(0) = 2
        msg(1) = mLC02_sc.command_name
        msg(2) = 11
        For i As Integer = 0 To 10
            msg(i + 3) = b(i)
        Next

        send_test_msg_with_1byte_cks() 'non formattato standard

        Return mLC02_sc
    End Function

    Public Function TEST_jump_in_boot() As LC02_serial_command
        With mLC02_sc
            .command_name = &H39
            .mode = LC02_mode.TEST
            ' The descriptor asks for a zero-byte reply to this command.
            .bytes_to_read = 0
        End With

        num_bytes_msg = 4
        msg(0) = 2
        msg(1) = mLC02_sc.command_name
        msg(2) = 0
        send_test_msg_with_1byte_cks() 'non formattato standard

        Return mLC02_sc
    End Function

    Public Function TEST_read_test_status() As LC02_serial_command
        With mLC02_sc
            .command_name = C_LC02.CMD_GET_TEST_STATUS
            .mode = LC02_mode.TEST
            .bytes_to_read = 6
        End With

        num_bytes_msg = 4
        msg(0) = 2
        msg(1) = mLC02_sc.command_name
        msg(2) = 0
        send_test_msg_with_1byte_cks() 'non formattato standard

        Return mLC02_sc
    End Function

    Public Function TEST_write_test_status(s As LC02_test_status) As LC02_serial_command
        With mLC02_sc
            .command_name = C_LC02.CMD_SET_TEST_STATUS
            .mode = LC02_mode.TEST
            .bytes_to_read = 6
        End With


        num_bytes_msg = 5
        msg(0) = 2
        msg(1) = mLC02_sc.command_name
        msg(2) = 1
        ' The test status enum value is narrowed to the single payload byte.
        msg(3) = s
        send_test_msg_with_1byte_cks() 'non formattato standard

        Return mLC02_sc
    End Function
#End Region

#Region "boot"
    'messaggio di avvio comunicazione ed entrata in boot
    Public Function BOOT_connect() As LC02_serial_command
        ' Boot frames put the command at msg(0) and the length at msg(1), then the fixed bytes 0,
        ' 0, 1, then the payload. This one carries four fixed key bytes in msg(5) to msg(8), and
        ' the 2-byte boot checksum ends the 11 bytes.
        With mLC02_sc
            .command_name = 1
            .mode = LC02_mode.BOOT
            .bytes_to_read = 11
        End With

        num_bytes_msg = 11
        msg(0) = mLC02_sc.command_name
        msg(1) = num_bytes_msg
        msg(2) = 0
        msg(3) = 0
        msg(4) = 1
        msg(5) = &H82 'chiave
        msg(6) = &H2C 'chiave
        msg(7) = &H82 'chiave
        msg(8) = &H2C 'chiave
        send_boot_msg_with_2byte_cks() 'formattato standard per il cks

        Return mLC02_sc
    End Function

    'messaggio di connessione
    Public Function BOOT_disconnect() As LC02_serial_command
        With mLC02_sc
            .command_name = 10
            .mode = LC02_mode.BOOT
            .bytes_to_read = 0
        End With

        ' A payload-free boot frame is 7 bytes: command, length, 0, 0, 1 and the two checksum
        ' bytes. The descriptor asks for a zero-byte reply.
        num_bytes_msg = 7
        msg(0) = mLC02_sc.command_name
        msg(1) = num_bytes_msg
        msg(2) = 0
        msg(3) = 0
        msg(4) = 1

        send_boot_msg_with_2byte_cks() 'formattato standard per il cks

        Return mLC02_sc
    End Function

    'messaggio di richiesta sequenza random per crittografie
    Public Function BOOT_get_seed() As LC02_serial_command
        With mLC02_sc
            'necessita di vedere se serve il componente STX anche durante modalita boot
            .command_name = 16
            .mode = LC02_mode.BOOT
            .bytes_to_read = 11
        End With

        ' Sends no payload but expects an 11-byte reply.
        num_bytes_msg = 7
        msg(0) = mLC02_sc.command_name
        msg(1) = num_bytes_msg
        msg(2) = 0
        msg(3) = 0
        msg(4) = 1
        send_boot_msg_with_2byte_cks() 'formattato standard per il cks

        Return mLC02_sc
    End Function

    Public Function BOOT_unlock(ByVal b() As Byte) As LC02_serial_command
        With mLC02_sc
            'necessita di vedere se serve il componente STX anche durante modalita boot flash
            .command_name = C_LC02.LC02_SYS_CMD_FLASH_UNLOCK
            .mode = LC02_mode.BOOT
            .bytes_to_read = 8
        End With

        ' Four caller bytes b(0) to b(3) go into msg(5) to msg(8); b needs at least 4 elements.
        ' With header and checksum the frame is 11 bytes.
        num_bytes_msg = 11
        msg(0) = mLC02_sc.command_name
        msg(1) = num_bytes_msg
        msg(2) = 0
        msg(3) = 0
        msg(4) = 1
        For i As Integer = 0 To 3 Step 1
            msg(5 + i) = b(i)
        Next
        send_boot_msg_with_2byte_cks() 'formattato standard per il cks

        Return mLC02_sc
    End Function

    Public Function BOOT_fast_mode(ByVal fast_mode_on As Byte) As LC02_serial_command
        With mLC02_sc
            .command_name = C_LC02.CMD_FAST_DOWNLOAD_MODE
            .mode = LC02_mode.BOOT
            .bytes_to_read = 7
        End With

        num_bytes_msg = 8
        msg(0) = mLC02_sc.command_name
        msg(1) = num_bytes_msg
        msg(2) = 0
        msg(3) = 0
        msg(4) = 1
        ' The one payload byte switches the mode; its value is passed through as given.
        msg(5) = fast_mode_on
        send_boot_msg_with_2byte_cks() 'formattato standard per il cks

        Return mLC02_sc
    End Function

    Public Function BOOT_read_test_status() As LC02_serial_command
        With mLC02_sc
            .command_name = C_LC02.LC02_CMD_RD_TEST_S
            .mode = LC02_mode.BOOT
            .bytes_to_read = 8
        End With

        num_bytes_msg = 7
        msg(0) = mLC02_sc.command_name
        msg(1) = num_bytes_msg
        msg(2) = 0
        msg(3) = 0
        msg(4) = 1
        send_boot_msg_with_2byte_cks() 'formattato standard per il cks

        Return mLC02_sc
    End Function

    Public Function BOOT_write_test_status(s As LC02_test_status) As LC02_serial_command
        With mLC02_sc
            .command_name = C_LC02.LC02_CMD_WR_TEST_S
            .mode = LC02_mode.BOOT
            .bytes_to_read = 8
        End With

        num_bytes_msg = 8
        msg(0) = mLC02_sc.command_name
        msg(1) = num_bytes_msg
        msg(2) = 0
        msg(3) = 0
        msg(4) = 1
        ' The test status enum value is narrowed to one byte in msg(5), making an 8-byte frame.
        msg(5) = s
        send_boot_msg_with_2byte_cks() 'formattato standard per il cks

        Return mLC02_sc
    End Function

    Public Function BOOT_read_bank(ByVal nvm_num As Byte, ByVal nvm_offset As Integer) As LC02_serial_command
        With mLC02_sc
            .command_name = C_LC02.LC02_CMD_RD_BANK
            .mode = LC02_mode.BOOT
            ' The reply size is whatever remains of the module after nvm_offset, capped at
            ' NUM_BYTES_TO_READ_BANK_MAX, plus 7. A 4096-byte module read from 3968 leaves 128,
            ' giving 135 if the cap is at least 128. The offset must not exceed the module size,
            ' because the difference is stored in a UInteger.
            Dim num_byte_to_read_data As UInteger = LC02_message_sender.NVM_Module_Size(nvm_num) - nvm_offset
            If num_byte_to_read_data > C_LC02.NUM_BYTES_TO_READ_BANK_MAX Then num_byte_to_read_data = C_LC02.NUM_BYTES_TO_READ_BANK_MAX
            .bytes_to_read = 7 + num_byte_to_read_data
        End With

        num_bytes_msg = 10
        msg(0) = mLC02_sc.command_name
        msg(1) = num_bytes_msg
        msg(2) = 0
        msg(3) = 0
        msg(4) = 1
        msg(5) = nvm_num
        ' Unlike standard frames, the boot offset is sent low byte first: 3968 is sent as &H80,
        ' &H0F.
        msg(6) = nvm_offset Mod 256
        msg(7) = nvm_offset \ 256
        send_boot_msg_with_2byte_cks() 'formattato standard per il cks

        Return mLC02_sc
    End Function

    Public Function BOOT_get_boot_rev() As LC02_serial_command
        With mLC02_sc
            .command_name = C_LC02.LC02_CMD_RD_BST_REV
            .mode = LC02_mode.BOOT
            .bytes_to_read = 10
        End With

        num_bytes_msg = 7
        msg(0) = mLC02_sc.command_name
        msg(1) = num_bytes_msg
        msg(2) = 0
        msg(3) = 0
        msg(4) = 1
        send_boot_msg_with_2byte_cks() 'formattato standard per il cks

        Return mLC02_sc
    End Function

    Public Function BOOT_get_sn() As LC02_serial_command
        With mLC02_sc
            .command_name = 2
            .mode = LC02_mode.BOOT
            .bytes_to_read = 16
            ' The descriptor records 6 data bytes within the 16-byte reply it expects.
            .num_data = 6
        End With

        num_bytes_msg = 7
        msg(0) = mLC02_sc.command_name
        msg(1) = num_bytes_msg
        msg(2) = 0
        msg(3) = 0
        msg(4) = 1

        send_boot_msg_with_2byte_cks() 'formattato standard per il cks

        Return mLC02_sc
    End Function

    Public Function BOOT_get_ecu_type() As LC02_serial_command
        With mLC02_sc
            .command_name = C_LC02.LC02_BOOT_CMD_READ_HDW
            .mode = LC02_mode.BOOT
            .bytes_to_read = 11
        End With

        num_bytes_msg = 7
        msg(0) = mLC02_sc.command_name
        msg(1) = num_bytes_msg
        msg(2) = 0
        msg(3) = 0
        msg(4) = 1

        send_boot_msg_with_2byte_cks() 'formattato standard per il cks

        Return mLC02_sc
    End Function

    Public Function BOOT_get_app_status() As LC02_serial_command
        With mLC02_sc
            .command_name = C_LC02.LC02_BOOT_CMD_READ_APPLI_STATUS
            .mode = LC02_mode.BOOT
            .bytes_to_read = 8
        End With

        num_bytes_msg = 7
        msg(0) = mLC02_sc.command_name
        msg(1) = num_bytes_msg
        msg(2) = 0
        msg(3) = 0
        msg(4) = 1

        send_boot_msg_with_2byte_cks() 'formattato standard per il cks

        Return mLC02_sc
    End Function

    Public Function BOOT_get_flashing_date() As LC02_serial_command
        With mLC02_sc
            .command_name = C_LC02.LC02_BOOT_CMD_READ_PROG_DATE
            .mode = LC02_mode.BOOT
            .bytes_to_read = 10
        End With

        num_bytes_msg = 7
        msg(0) = mLC02_sc.command_name
        msg(1) = num_bytes_msg
        msg(2) = 0
        msg(3) = 0
        msg(4) = 1

        send_boot_msg_with_2byte_cks() 'formattato standard per il cks

        Return mLC02_sc
    End Function

    Public Function BOOT_crc_16() As LC02_serial_command
        With mLC02_sc
            .command_name = C_LC02.LC02_BOOT_CMD_READ_MODULE_CKSUM
            .mode = LC02_mode.BOOT
            .bytes_to_read = 11
        End With

        num_bytes_msg = 7
        msg(0) = mLC02_sc.command_name
        msg(1) = num_bytes_msg
        msg(2) = 0
        msg(3) = 0
        msg(4) = 1

        send_boot_msg_with_2byte_cks() 'formattato standard per il cks

        Return mLC02_sc
    End Function

    Public Function BOOT_prog_state() As LC02_serial_command
        With mLC02_sc
            .command_name = C_LC02.LC02_BOOT_CMD_PROG_STATE_RESET
            .mode = LC02_mode.BOOT
            .bytes_to_read = 8
        End With

        num_bytes_msg = 7
        msg(0) = mLC02_sc.command_name
        msg(1) = num_bytes_msg
        msg(2) = 0
        msg(3) = 0
        msg(4) = 1

        send_boot_msg_with_2byte_cks() 'formattato standard per il cks

        Return mLC02_sc
    End Function

    Public Function BOOT_gm_key_x2() As LC02_serial_command
        With mLC02_sc
            .command_name = C_LC02.CMD_KEY_XY
            .mode = LC02_mode.BOOT
            .bytes_to_read = 11
        End With

        num_bytes_msg = 7
        msg(0) = mLC02_sc.command_name
        msg(1) = num_bytes_msg
        msg(2) = 0
        msg(3) = 0
        msg(4) = 1

        send_boot_msg_with_2byte_cks() 'formattato standard per il cks

        Return mLC02_sc
    End Function

    Public Function BOOT_gm_seed() As LC02_serial_command
        With mLC02_sc
            .command_name = 18
            .mode = LC02_mode.BOOT
            .bytes_to_read = 11
        End With


        num_bytes_msg = 7
        msg(0) = mLC02_sc.command_name
        msg(1) = num_bytes_msg
        msg(2) = 0
        msg(3) = 0
        msg(4) = 1
        send_boot_msg_with_2byte_cks() 'formattato standard per il cks

        Return mLC02_sc
    End Function

    ''' <summary>
    ''' calcola checksum appliativa
    ''' </summary>
    Public Function BOOT_crc32_calc(ByVal block_num As Byte, ByVal bin_len_buf() As Byte) As LC02_serial_command
        With mLC02_sc
            .command_name = C_LC02.CMD_CRC32
            .mode = LC02_mode.BOOT
            .bytes_to_read = 11

        End With

        ' The frame size comes from a constant. The block number and four caller bytes
        ' bin_len_buf(0..3) follow the fixed header at msg(5) to msg(9).
        num_bytes_msg = C_LC02.LC02_BOOT_MSG_SIZE_CRC32_CALC
        msg(0) = mLC02_sc.command_name
        msg(1) = num_bytes_msg
        msg(2) = 0
        msg(3) = 0
        msg(4) = 1
        msg(5) = block_num
        For i As Integer = 0 To 3
            msg(6 + i) = bin_len_buf(i)
        Next

        send_boot_msg_with_2byte_cks() 'formattato standard per il cks

        Return mLC02_sc
    End Function

    Public Function BOOT_get_crc32_calc_time() As LC02_serial_command
        With mLC02_sc
            .command_name = C_LC02.LC02_CMD_GET_CRC32_CTIME
            .mode = LC02_mode.BOOT
            .bytes_to_read = 11
        End With

        num_bytes_msg = 7
        msg(0) = mLC02_sc.command_name
        msg(1) = num_bytes_msg
        msg(2) = 0
        msg(3) = 0
        msg(4) = 1

        send_boot_msg_with_2byte_cks() 'formattato standard per il cks

        Return mLC02_sc
    End Function

    Public Function BOOT_set_address(ByVal bank_num As Byte, ByVal bank_offset As Integer) As LC02_serial_command
        With mLC02_sc
            .command_name = 0
            .mode = LC02_mode.BOOT
            .bytes_to_read = 8
        End With

        num_bytes_msg = 10
        msg(0) = mLC02_sc.command_name
        msg(1) = num_bytes_msg
        msg(2) = 0
        msg(3) = 0
        msg(4) = 1
        msg(5) = bank_num
        ' The bank offset is sent little-endian, the same order BOOT_read_bank uses.
        msg(6) = bank_offset Mod 256
        msg(7) = bank_offset \ 256
        send_boot_msg_with_2byte_cks() 'formattato standard per il cks

        Return mLC02_sc
    End Function

    ''' <summary>
    ''' Copies exactly four caller bytes, b(0) to b(3). Extra elements are ignored, and fewer than
    ''' four would fail on indexing.
    ''' </summary>
    Public Function BOOT_write_4byte(ByVal b() As Byte) As LC02_serial_command
        With mLC02_sc
            .command_name = 8
            .mode = LC02_mode.BOOT
            .bytes_to_read = 8
        End With

        num_bytes_msg = 11
        msg(0) = mLC02_sc.command_name
        msg(1) = num_bytes_msg
        msg(2) = 0
        msg(3) = 0
        msg(4) = 1
        msg(5) = b(0)
        msg(6) = b(1)
        msg(7) = b(2)
        msg(8) = b(3)
        send_boot_msg_with_2byte_cks() 'formattato standard per il cks

        Return mLC02_sc
    End Function

    Public Function BOOT_erase_blocks(ByVal erase_byte As Byte) As LC02_serial_command
        With mLC02_sc
            .command_name = 9
            .mode = LC02_mode.BOOT
            .bytes_to_read = 8
        End With

        num_bytes_msg = 8
        msg(0) = mLC02_sc.command_name
        msg(1) = num_bytes_msg
        msg(2) = 0
        msg(3) = 0
        msg(4) = 1
        ' The single erase byte is passed through as given.
        msg(5) = erase_byte
        send_boot_msg_with_2byte_cks() 'formattato standard per il cks

        Return mLC02_sc
    End Function

    Public Function BOOT_get_app_control_param(ByVal s As LC02_app_control_param_selector) As LC02_serial_command
        With mLC02_sc
            .command_name = C_LC02.CMD_APP_CTRL
            .mode = LC02_mode.BOOT
            .bytes_to_read = 11
        End With

        num_bytes_msg = 8
        msg(0) = mLC02_sc.command_name
        msg(1) = num_bytes_msg
        msg(2) = 0
        msg(3) = 0
        msg(4) = 1
        ' The selector enum value is narrowed to the one payload byte; the reply expected is 11
        ' bytes.
        msg(5) = s
        send_boot_msg_with_2byte_cks() 'formattato standard per il cks

        Return mLC02_sc
    End Function

    Public Function BOOT_save_app_control_params(ByVal buf() As Byte) As LC02_serial_command
        With mLC02_sc
            .command_name = C_LC02.CMD_SV_APP_CTRL_PARAM
            .mode = LC02_mode.BOOT
            .bytes_to_read = 8
        End With

        ' The frame length is derived from C_LC02.BYTES_TO_READ_APP_CTRL_CMD, while exactly 12
        ' bytes, buf(0) to buf(11), are copied from msg(5) onward.
        num_bytes_msg = C_LC02.BYTES_TO_READ_APP_CTRL_CMD + 7
        msg(0) = mLC02_sc.command_name
        msg(1) = num_bytes_msg
        msg(2) = 0
        msg(3) = 0
        msg(4) = 1
        For i As Integer = 0 To 11
            msg(5 + i) = buf(i)
        Next
        send_boot_msg_with_2byte_cks() 'formattato standard per il cks

        Return mLC02_sc
    End Function

    Public Function BOOT_save_app_control_xt_params(ByVal buf() As Byte) As LC02_serial_command
        With mLC02_sc
            .command_name = C_LC02.CMD_SV_APP_CTRL_PARAM_XT
            .mode = LC02_mode.BOOT
            .bytes_to_read = 8
        End With

        num_bytes_msg = C_LC02.BYTES_TO_READ_APP_CTRL_CMD + 4
        msg(0) = mLC02_sc.command_name
        msg(1) = num_bytes_msg
        msg(2) = 0
        msg(3) = 0
        msg(4) = 1
        ' The loop bound is inclusive, so buf(0) through
        ' buf(C_LC02.LC02_BYTES_TO_READ_APP_CTRL_XT) are copied: one more element than the
        ' constant's value.
        For i As Integer = 0 To C_LC02.LC02_BYTES_TO_READ_APP_CTRL_XT
            msg(5 + i) = buf(i)
        Next
        send_boot_msg_with_2byte_cks() 'formattato standard per il cks

        Return mLC02_sc
    End Function

    Public Function BOOT_erase_flash_app(ByRef size() As Byte) As LC02_serial_command
        With mLC02_sc
            .command_name = 3
            .mode = LC02_mode.BOOT
            .bytes_to_read = 7
        End With


        num_bytes_msg = 11
        msg(0) = mLC02_sc.command_name
        msg(1) = num_bytes_msg
        msg(2) = 0
        msg(3) = 0
        msg(4) = 1
        ' The four size bytes are copied in the order the caller supplies them, with no reordering
        ' here.
        msg(5) = size(0)
        msg(6) = size(1)
        msg(7) = size(2)
        msg(8) = size(3)
        send_boot_msg_with_2byte_cks() 'formattato standard per il cks

        Return mLC02_sc
    End Function

    Public Function BOOT_erase_flash_cal() As LC02_serial_command
        With mLC02_sc
            .command_name = 11
            .mode = LC02_mode.BOOT
            .bytes_to_read = 7
        End With

        num_bytes_msg = 7
        msg(0) = mLC02_sc.command_name
        msg(1) = num_bytes_msg
        msg(2) = 0
        msg(3) = 0
        msg(4) = 1

        send_boot_msg_with_2byte_cks() 'formattato standard per il cks

        Return mLC02_sc
    End Function

    Public Function BOOT_esito_erase() As LC02_serial_command
        With mLC02_sc
            .command_name = 4
            .mode = LC02_mode.BOOT
            .bytes_to_read = 8
        End With

        num_bytes_msg = 7
        msg(0) = mLC02_sc.command_name
        msg(1) = num_bytes_msg
        msg(2) = 0
        msg(3) = 0
        msg(4) = 1

        send_boot_msg_with_2byte_cks() 'formattato standard per il cks

        Return mLC02_sc
    End Function

    ''' <summary>
    ''' Download frames can exceed 255 bytes, so the length spans msg(1) low and msg(2) high. The
    ''' short boot frames put 0 in msg(2), consistent with a high byte of 0. A 256-byte chunk gives
    ''' 263: msg(1)=7, msg(2)=1.
    ''' </summary>
    Public Function BOOT_download_frame(ByRef buf As Byte(), ByVal buf_offset As Integer, ByVal buf_len As Integer) As LC02_serial_command
        With mLC02_sc
            .command_name = 5
            .mode = LC02_mode.BOOT
            .bytes_to_read = 0
        End With

        num_bytes_msg = buf_len + 7
        msg(0) = mLC02_sc.command_name
        msg(1) = num_bytes_msg Mod 256
        msg(2) = num_bytes_msg \ 256
        msg(3) = 0
        msg(4) = 1
        ' Copies buf_len bytes starting at buf_offset, so a caller can send a large image in
        ' slices without copying it first. buf must reach buf_offset + buf_len - 1.
        For i As Integer = 0 To buf_len - 1
            msg(i + 5) = buf(i + buf_offset)
        Next

        send_boot_msg_with_2byte_cks() 'formattato standard per il cks

        Return mLC02_sc
    End Function


    ''' <summary>
    ''' Same layout and slicing as BOOT_download_frame, with command 24, and it expects a 7-byte
    ''' reply instead of none.
    ''' </summary>
    Public Function BOOT_download_frame_xt(ByRef buf As Byte(), ByVal buf_offset As Integer, ByVal buf_len As Integer) As LC02_serial_command
        With mLC02_sc
            .command_name = 24
            .mode = LC02_mode.BOOT
            .bytes_to_read = 7
        End With

        num_bytes_msg = buf_len + 7
        msg(0) = mLC02_sc.command_name
        msg(1) = num_bytes_msg Mod 256
        msg(2) = num_bytes_msg \ 256
        msg(3) = 0
        msg(4) = 1
        For i As Integer = 0 To buf_len - 1
            msg(i + 5) = buf(i + buf_offset)
        Next

        send_boot_msg_with_2byte_cks() 'formattato standard per il cks

        Return mLC02_sc
    End Function

    Public Function BOOT_stop_download(ByVal crc As UInt16) As LC02_serial_command
        With mLC02_sc
            .command_name = 6
            .mode = LC02_mode.BOOT
            .bytes_to_read = 0
        End With

        num_bytes_msg = 9
        msg(0) = mLC02_sc.command_name
        msg(1) = num_bytes_msg
        msg(2) = 0
        msg(3) = 0
        msg(4) = 1

        ' The caller's CRC is sent low byte first in msg(5) and msg(6). The boot checksum is then
        ' computed over it and appended at msg(7) and msg(8).
        msg(5) = crc Mod 256
        msg(6) = crc \ 256

        send_boot_msg_with_2byte_cks() 'formattato standard per il cks

        Return mLC02_sc
    End Function

    Public Function BOOT_write_check() As LC02_serial_command
        With mLC02_sc
            .command_name = 7
            .mode = LC02_mode.BOOT
            .bytes_to_read = 8
        End With

        num_bytes_msg = 7
        msg(0) = mLC02_sc.command_name
        msg(1) = num_bytes_msg
        msg(2) = 0
        msg(3) = 0
        msg(4) = 1

        send_boot_msg_with_2byte_cks() 'formattato standard per il cks

        Return mLC02_sc
    End Function
#End Region

End Class
