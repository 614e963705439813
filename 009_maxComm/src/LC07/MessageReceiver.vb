Imports max_crc
Imports max_Comm.LC07.SerialCommand
Namespace LC07
Public Class MessageReceiver
    ''' <summary>
    ''' Result of the last check: 0 when the frame passed, 1 after reset, otherwise the error code
    ''' passed to _err.
    ''' </summary>
    Public is_ok As Integer = 1
    Public ReturnCode As Integer = 0

    Public AckValue As AckValues = 0
    ''' <summary>
    ''' Payload gathered from successive frames; it keeps growing across check calls until
    ''' clear_local_buffer sets rx_data_buffer_len back to zero.
    ''' </summary>
    Public rx_data_buffer(90) As Byte
    Public rx_data_buffer_len As UInt16 = 0
    ''' <summary>
    ''' Offset of the first calibration chunk, taken from the command only while rx_data_buffer is
    ''' still empty.
    ''' </summary>
    Public start_offset As UInt16 = 0
    ''' <summary>
    ''' Six bytes copied from rx_buffer indexes 2 to 7 when a CMD_GET_ASAP2_DATA_RAW frame is
    ''' checked.
    ''' </summary>
    Public read_time(5) As Byte
    ''' <summary>
    ''' Raw bytes of the frame being received; holds 91 bytes, indexes 0 to 90.
    ''' </summary>
    Public rx_buffer(90) As Byte
    Public rx_index As UInt16 = 0

    Private crc16_calc As New Crc16plus
    Private checksum_calc As New Checksum_Max
    Private crc1bytes As New Checksum_1Byte_Max

    Public Sub New()
        reset()
        clear_local_buffer()
    End Sub

    ''' <summary>
    ''' Bytes that arrive once 91 are stored are dropped without any error, so RxMsgLength stays at
    ''' 91.
    ''' </summary>
    Public Sub add_byte(ByVal b As Byte)
        If rx_index < rx_buffer.Length Then
            rx_buffer(rx_index) = b
            rx_index += 1
        End If
    End Sub
    Public ReadOnly Property RxMsgLength() As Integer
        Get
            Return rx_index
        End Get
    End Property
    ''' <summary>
    ''' Only the first two bytes are zeroed; older bytes past them stay in rx_buffer until add_byte
    ''' overwrites them.
    ''' </summary>
    Public Sub reset()
        Dim i As Integer
        rx_index = 0
        For i = 0 To 1
            rx_buffer(i) = 0
        Next
        is_ok = 1
    End Sub
    Public Sub clear_local_buffer()
        rx_data_buffer_len = 0
        start_offset = 0
    End Sub
    ''' <summary>
    ''' Validates rx_buffer against the command's mode and expected length, then copies payload into
    ''' rx_data_buffer; returns True on success and leaves the outcome code in is_ok.
    ''' </summary>
    Public Function check(ByVal c As SerialCommand) As Boolean
        Dim i As Integer
        ReturnCode = 0
        Select Case c.mode
            Case Mode.CommonUpDate
                ' Expected frame: 4, echoed command, then byte 4 equal to zero, then the block
                ' size in byte 5.
                If rx_buffer(0) <> &H4 Then Return _err(&HF7)
                If rx_buffer(1) <> c.command_name Then Return _err(&HF8)
                If rx_buffer(4) <> &H0 Then Return _err(&HF9)

                Dim blocksize As Integer = rx_buffer(5)
                ' The frame is blocksize plus 6 bytes with a one-byte checksum last; for blocksize
                ' 10 the checksum at index 15 covers bytes 0 to 14.
                If blocksize + 6 > rx_buffer.Length Then Return _err(&HFA)
                If rx_buffer(blocksize + 6 - 1) <> crc1bytes.ComputeChecksum(rx_buffer, blocksize + 6 - 1) Then
                    Return _err(&HFA)
                End If
            Case Mode.Unknown
                If rx_buffer(0) <> c.command_name Then Return _err(&H1C)
                Dim in_pack_length As Integer = c.bytes_to_read
                ' High byte of the 16-bit sum sits in the last byte and low byte four from the
                ' end; for length 20 that is (rx_buffer(19) * 256 + rx_buffer(16)), compared with
                ' the sum of bytes 0 to 15.
                If CType(rx_buffer((in_pack_length - 1)) * 256 + rx_buffer((in_pack_length - 4)), UInt16) <> checksum_calc.ComputeChecksum(rx_buffer, in_pack_length - 4) Then
                    Return _err(&H1E)
                End If
                If rx_buffer(5) <> 1 Then Return _err(&HDB)
                Select Case c.command_name
                    Case CMD_LETTURA_CORRENTE
                        If rx_buffer(6) = &H1F And rx_buffer(3) = &H2C And rx_buffer(8) = &H2B And rx_buffer(9) = &HAF Then
                        Else
                            Return _err(&HFB)
                        End If
                    Case CMD_SET_RTC, CMD_MODE_RUN_STOP
                        ' Any status other than 1 ends the check early with True, leaving
                        ' ReturnCode at 0; status 1 sets ReturnCode to 1 and goes on to the common
                        ' checks.
                        If rx_buffer(6) <> 1 Then Return True
                        ReturnCode = 1

                    Case CMD_LETTURA_RTC
                        ' Copies in_pack_length minus 10 bytes, starting at index 6, onto the end
                        ' of rx_data_buffer.
                        Array.Copy(rx_buffer, 6, rx_data_buffer, rx_data_buffer_len, in_pack_length - 10)
                        rx_data_buffer_len += (in_pack_length - 10)
                    Case Else
                End Select
            Case Mode.CommonLC08Boot
            Case Else
                ' Modes that are not listed fail with is_ok set to -1.
                Return _err(-1)
        End Select
        ' Length taken from the first two bytes; with 1 and 5 it is 1 * 15 + 5 = 20, which must
        ' equal bytes_to_read.
        Dim msg_resp_size As Integer = rx_buffer(0) * 15 + rx_buffer(1)
        If msg_resp_size <> c.bytes_to_read Then Return _err(&H1D)
        If msg_resp_size < 4 OrElse msg_resp_size > rx_buffer.Length Then Return _err(&H1D)
        If rx_buffer(4) <> c.command_name Then Return _err(&H1C)
        ' Same split 16-bit layout as the Unknown-mode check, but computed with the CRC over the
        ' first msg_resp_size minus 4 bytes.
        If CType(rx_buffer((msg_resp_size - 1)) * 256 + rx_buffer((msg_resp_size - 4)), UInt16) <> crc16_calc.ComputeChecksum(rx_buffer, msg_resp_size - 4) Then Return _err(&H1E)
        Select Case c.command_name
            Case COMANDO_TARATURA
                ' Later chunks of the same calibration read append after the first one without
                ' changing start_offset.
                If rx_data_buffer_len = 0 Then start_offset = c.offset
                For i = 0 To c.num_data - 1

                    rx_data_buffer(rx_data_buffer_len) = rx_buffer(3 + i)
                    rx_data_buffer_len += 1
                Next
            Case COMMAND_GET_ASAP2_DATA
                For i = 0 To 2
                    rx_data_buffer(rx_data_buffer_len) = rx_buffer(5 + i)
                    rx_data_buffer_len = rx_data_buffer_len + 1
                Next
                If rx_buffer(8) = &H0 Then
                Else
                    Return _err(&HFD)
                End If

            Case CMD_GET_ASAP2_DATA_RAW
                For i = 0 To 5
                    read_time(i) = rx_buffer(2 + i)
                Next
                For i = 0 To c.num_data - 1
                    rx_data_buffer(rx_data_buffer_len) = rx_buffer(9 + i)
                    rx_data_buffer_len += 1
                Next

            Case COMMAND_GET_ASAP2_PAGE_RAW
                For i = 0 To 9
                    rx_data_buffer(rx_data_buffer_len) = rx_buffer(5 + i)
                    rx_data_buffer_len = rx_data_buffer_len + 1
                Next
            Case COMANDO_DIAGNOSTIC_CONNECTION
                AckValue = CType(rx_buffer(5), AckValues)

            Case COMANDO_DIAGNOSTIC_GET_FAULTS
                ' Byte 5 is the fault count and each fault takes 4 bytes, so 3 faults copy 12
                ' bytes starting at index 2.
                Dim faults_len As Integer = rx_buffer(5) * 4
                If 2 + faults_len > rx_buffer.Length OrElse rx_data_buffer_len + faults_len > rx_data_buffer.Length Then Return _err(&H1D)
                For i = 0 To (faults_len - 1)
                    rx_data_buffer(rx_data_buffer_len) = rx_buffer(2 + i)
                    rx_data_buffer_len += 1
                Next

            Case CMD_LETTURA_CORRENTE, CMD_MODE_RUN_STOP, CMD_LETTURA_RTC, CMD_SET_RTC
                If rx_data_buffer_len + Math.Max(msg_resp_size - 12, 0) > rx_data_buffer.Length Then Return _err(&H1D)
                ' Copies rx_buffer(11) through rx_buffer(msg_resp_size - 2), which is
                ' msg_resp_size minus 12 bytes; a 20-byte frame gives 8 bytes.
                For i = 6 To msg_resp_size - 6 - 1
                    rx_data_buffer(rx_data_buffer_len) = rx_buffer(5 + i)
                    rx_data_buffer_len += 1
                Next
            Case CMD_RUN_STOP_GAS_ENGINE
                Return True
            ' A command with no branch here makes check return True without copying any payload.
            Case Else
                Return _err(0)
        End Select
        Return _err(0)
    End Function
    ''' <summary>
    ''' Stores the code in is_ok and reports success only for code 0.
    ''' </summary>
    Private Function _err(ByVal b As Integer) As Boolean
        is_ok = b
        Return (b = 0)
    End Function
    'this function evaluate actual_version and revision of ECU PN poll information
    Public Function eval_version() As String
        Dim ve As String = ""
        ' Builds the text from the 34 bytes at indexes 5 to 38, one character per byte.
        For i As Integer = 5 To 38
            ve = ve + Chr(rx_buffer(i))
        Next
        Return ve
    End Function
    'this function evaluate serial number of ECU
    Public Function eval_serial_number() As Byte()
        Dim sn() As Byte = New Byte(9) {}
        For i As Integer = 0 To 9
            sn(i) = rx_buffer(i + 6)
        Next
        Return sn
    End Function

    Public Function get_first_byte() As Byte
        Return rx_buffer(6)
    End Function

    Public Function get_3_bytes() As Byte()
        Dim bytes() As Byte = New Byte(2) {}
        bytes(0) = rx_buffer(6)
        bytes(1) = rx_buffer(3)
        bytes(2) = rx_buffer(8)
        Return bytes
    End Function

    Public Function get_4_bytes() As Byte()
        Dim bytes() As Byte = New Byte(3) {}
        bytes(0) = rx_buffer(6)
        bytes(1) = rx_buffer(3)
        bytes(2) = rx_buffer(8)
        bytes(3) = rx_buffer(9)
        Return bytes
    End Function
    'this function evaluate boot_revision
    Public Function eval_boot_rev() As String
        Dim bo_rev As String = ""
        For i As Integer = 0 To 4
            bo_rev = bo_rev + Chr(rx_buffer(i + 6))
        Next
        Return bo_rev
    End Function
    'this function evaluate ECU's type
    Public Function eval_ecu_type() As String
        Dim [type] As String = ""
        For i As Integer = 0 To 5
            ' Zero bytes are skipped, so trailing zero padding in the six-byte field does not
            ' reach the string.
            If rx_buffer(i + 6) > 0 Then
                [type] = [type] + (Chr(rx_buffer(i + 6)))
            Else
                [type] = [type] + ""
            End If
        Next
        Return ([type])
    End Function
    'this function evaluate actual test status for boot application
    Public Function eval_test_status_from_boot() As LC02_test_status
        Dim stato As Byte
        Dim ris As LC02_test_status
        stato = rx_buffer(6)

        Try
            ris = CType(stato, LC02_test_status)
        Catch ex As Exception
            ' Falls back to the Undef state if the byte cannot be cast.
            ris = Tst_state.Undef
        End Try
        Return ris
    End Function
    'this function evaluate actual application status for boot application
    Public Function eval_app_status_from_boot() As LC02_app_status
        Dim stato As Byte
        Dim ris As LC02_app_status
        stato = rx_buffer(6)

        Try
            ris = CType(stato, LC02_app_status)
        Catch ex As Exception
            ris = state.undefined
        End Try
        Return ris
    End Function

    'this function evaluate a serial number given by 4 bytes
    Public Function eval_U32() As UInt32
        Dim res As UInt32 = 0
        ' Little-endian: byte 6 is the lowest byte, so bytes 01 02 00 00 give 513.
        For i As Integer = 0 To 3
            Dim byte_ As UInt32 = rx_buffer(i + 6)
            res = res + (byte_ << (8 * i))
        Next
        Return res
    End Function

    Public Function eval_test_msg() As String
        ' Byte 5 sets the loop count; each outer pass appends the same bytes from index 2 onward.
        Dim grid_size As Byte = rx_buffer(5)
        Dim resp As String = ""
        For i As Integer = 0 To grid_size - 1
            For j As Integer = 0 To grid_size - 1
                If j + 2 >= rx_buffer.Length Then Exit For
                ' Each byte is written in uppercase hex with no leading zero and a trailing space,
                ' so 10 becomes "A ".
                resp = resp + rx_buffer(j + 2).ToString("X") + " "
            Next
        Next
        Return resp
    End Function
    ''' <summary>
    ''' Byte values read from rx_buffer(5) after a diagnostic connection command.
    ''' </summary>
    Public Enum AckValues As Byte
        None = 0
        Ack = 6
        Nack = 21
        NoCondEngineGasRun = &H16
    End Enum

End Class
End Namespace
