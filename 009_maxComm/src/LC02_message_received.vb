''' <summary>
''' Collects the bytes of one device reply in rx_buffer, checks that reply against the command that
''' was sent, and moves its payload into local_buffer or into decoded values. A caller feeds bytes
''' with add_byte and then calls check with the originating LC02_serial_command. check picks a frame
''' layout from the command's mode and verifies the header, length and checksum. It then copies data
''' specific to the command. The code of the last check stays in is_ok, local_buffer keeps growing
''' across replies until clear_local_buffer, and the eval_ and get_ helpers read fixed positions of
''' the frame still held in rx_buffer.
''' </summary>
Public Class LC02_message_received
    ''' <summary>
    ''' Set by KO to the result of the last check: 0 on success, otherwise the rejecting code, such
    ''' as 28 for a wrong command byte. reset puts it back to 1.
    ''' </summary>
    Public is_ok As Integer = 1

    Public ReturnCode As Integer = 0
    Public AckValue As AckValues = 0
    ''' <summary>
    ''' Payload gathered over several replies. local_buffer_len is both the fill level and the next
    ''' write position.
    ''' </summary>
    Public local_buffer(C_LC02.LC02_MSG_SIZE - 1) As Byte
    Public local_buffer_len As UInt16 = 0
    Public start_offset As UInt16 = 0
    Public read_time(3) As Byte

    Public rx_buffer(C_LC02.LC02_MSG_SIZE - 1) As Byte
    Public rx_index As UInt16 = 0
    ''' <summary>
    ''' There is one checksum object per frame layout: crc16 for the default mode, cs_o512 for BOOT
    ''' and cs_o512_1byte for TEST.
    ''' </summary>
    Private crc16 As New max_crc.Crc16plus
    Private cs_o512 As New max_crc.Checksum_Max
    Private cs_o512_1byte As New max_crc.Checksum_1Byte_Max

    Public Enum AckValues As Byte
        None = &H0
        Ack = &H6
        Nack = &H15
        NoCondEngineGasRun = &H16
    End Enum

    Public Sub New()
        Me.reset()
        clear_local_buffer()
    End Sub

    Public Sub add_byte(ByVal b As Byte)
        ' Writes at rx_index, which only reset moves back to 0, so each new reply needs a reset
        ' first.
        Me.rx_buffer(rx_index) = b
        Me.rx_index += 1
    End Sub

    Public ReadOnly Property RxMsgLength() As Integer
        Get
            Return (Me.rx_index)
        End Get
    End Property

    ''' <summary>
    ''' Zeroes the two bytes that hold the length in default mode and sets is_ok back to 1, so no
    ''' earlier success remains visible.
    ''' </summary>
    Public Sub reset()
        Me.rx_index = 0

        For i As Integer = 0 To 1
            Me.rx_buffer(i) = 0
        Next

        Me.is_ok = 1

    End Sub

    ''' <summary>
    ''' Leaves the bytes in place and only rewinds the write position and offset, so the next
    ''' gathered data overwrites from index 0.
    ''' </summary>
    Public Sub clear_local_buffer()
        local_buffer_len = 0
        start_offset = 0
    End Sub

    ''' <summary>
    ''' Returns True only through KO(0). ReturnCode and AckValue are cleared first, so they describe
    ''' only this frame.
    ''' </summary>
    Public Function check(ByVal c As LC02_serial_command) As Boolean

        Dim l1 As Byte
        Dim l2 As Integer
        Dim l3 As Integer
        Dim l4 As Integer


        ReturnCode = 0
        AckValue = 0

        Select Case c.mode
            Case LC02_mode.TEST

                ' In a TEST frame, byte 1 echoes the command and byte 5 gives the payload length.
                ' The last byte, at index length+5, is a one-byte checksum of the bytes before it.
                ' For example, rx_buffer(5)=3 checks index 8 against indices 0..7.
                If rx_buffer(0) <> &H4 Then
                    Return KO(247)
                End If

                If rx_buffer(1) <> c.command_name Then
                    Return KO(248)
                End If


                If rx_buffer(4) <> 0 Then ''I dont' check the second byte cause is 0x1 or 0x0 depending on alarm in the system (PAGE 25/313 )
                    Return KO(249)
                End If

                l2 = rx_buffer(5)
                ' The length is checked before the checksum index is read. A length that does not
                ' fit returns the same code as a bad checksum.
                If l2 + 6 > rx_buffer.Length Then
                    Return KO(250)
                End If
                If rx_buffer(l2 + 6 - 1) <> cs_o512_1byte.ComputeChecksum(rx_buffer, l2 + 6 - 1) Then
                    Return KO(250)
                End If

            Case LC02_mode.BOOT
                If rx_buffer(0) <> c.command_name Then
                    Return KO(28)
                End If

                ' BOOT frames carry no length, so the expected size comes from the command. The
                ' last two bytes are read through OR_bytes and compared with cs_o512 computed over
                ' the first l3-2 bytes. For example, l3=12 compares indices 10 and 11 with indices
                ' 0..9.
                l3 = c.bytes_to_read

                If (OR_bytes(Me.rx_buffer, l3 - 1, l3 - 2) <> Me.cs_o512.ComputeChecksum(Me.rx_buffer, l3 - 2)) Then
                    Return KO(30)
                End If

                'and bytes four is the ack/nack

                If rx_buffer(5) <> 1 Then
                    Return KO(219)
                End If

                Select Case c.command_name
                    Case CMD_app_SILENT_ALL
                        If (rx_buffer(6) = &H82 And rx_buffer(3) = &H2C And rx_buffer(109) = &H82 And rx_buffer(9) = &H2C) Then
                            'it's ok
                        Else
                            Return KO(251)
                        End If

                    Case CMD_app_SILENT_ALL_OFF, CMD_app_DISABLE_SILENT, CMD_app_RESET_ECU, CMD_app_RESTORE_FACTORY_SETTINGS, CMD_app_HW_STARTUP, CMD_app_DEACTIVATE_SAFETY_CQ, CMD_app_ENABLE_NORMAL_OP_SILENT
                        ' A byte 6 equal to 1 sets ReturnCode to 1. Any other value jumps straight
                        ' to success with ReturnCode left at 0. Both paths return True.
                        If rx_buffer(6) <> 1 Then
                            GoTo Everything_ok
                        End If
                        Me.ReturnCode = 1

                    Case CMD_app_READ_DTC
                        ' Appends l3-109 bytes starting at index 6, so several replies build one
                        ' block.
                        Array.Copy(rx_buffer, 6, local_buffer, local_buffer_len, l3 - 109)

                        local_buffer_len += l3 - 109

                End Select


            Case Else
                ' The first two bytes give the total length, high byte first. For example,
                ' 0x00,0x0A is 10, which must equal bytes_to_read. The last two bytes are a CRC16
                ' of the first l4-2 bytes.
                l4 = (Me.rx_buffer(0) * 256) + Me.rx_buffer(1)

                If l4 <> c.bytes_to_read Then
                    Return KO(29)
                End If

                If rx_buffer(2) <> c.command_name Then
                    Return KO(28)
                End If

                If (OR_bytes(Me.rx_buffer, l4 - 1, l4 - 2) <> Me.crc16.ComputeChecksum(Me.rx_buffer, l4 - 2)) Then
                    Return KO(30)
                End If

                'here we have to interpret the result according to the command
                'and bytes four is the ack/nack
                Select Case c.command_name
                    ' These replies carry nothing to keep, so a valid header and CRC are enough.
                    Case CMD_get_LastErr_DTC, CMD_get_App_Status, CMD_get_LastErr_Extended, CMD_get_ActionsDtcStatus, CMD_set_real_time_clock, CMD_get_ExtendedInfo_FixedFreeze, CMD_get_ExtendedInfo_Freeze, CMD_set_zap_level, CMD_set_zap_level_And_dac_levels, CMD_set_DTCStatus, CMD_set_fueltype
                        GoTo Everything_ok

                    Case CMD_get_SensorCalibrationESA, CMD_get_consumption, CMD_get_live_value, CMD_get_Cam_RT, CMD_get_Crank_RT, CMD_get_SensorCalibrationGC
                        ' start_offset is recorded only for the first chunk, so it marks the start
                        ' of the whole gathered block. Each reply adds num_data bytes from index
                        ' 3.
                        If local_buffer_len = 0 Then
                            Me.start_offset = c.offset
                        End If
                        For k As Integer = 0 To c.num_data - 1
                            Me.local_buffer(Me.local_buffer_len) = Me.rx_buffer(3 + k)
                            Me.local_buffer_len += 1
                        Next


                    Case CMD_get_serial_number
                        For j As Integer = 0 To 2
                            Me.local_buffer(Me.local_buffer_len) = Me.rx_buffer(5 + j)
                            Me.local_buffer_len += 1
                        Next


                        If rx_buffer(109) <> 0 Then
                            Return KO(252)
                        End If

                    Case CMD_time_request_answer
                        ' Bytes 2..5 go to read_time. Then num_data bytes from index 9 are
                        ' appended.
                        For j As Integer = 0 To 3
                            Me.read_time(j) = Me.rx_buffer(2 + j)
                        Next


                        For k As Integer = 0 To c.num_data - 1
                            Me.local_buffer(Me.local_buffer_len) = Me.rx_buffer(9 + k)
                            Me.local_buffer_len += 1
                        Next

                    ' These replies have no payload and end in success.
                    Case CMD_set_zap_start, CMD_set_zap_stop, CMD_set_dac


                    Case CMD_get_dtc_list
                        ' Byte 5 counts 4-byte entries, so 3 entries copy 12 bytes starting at
                        ' index 2. Both buffers are bounds-checked before any byte moves, and an
                        ' overflow is rejected with code 29.
                        Dim dtc_len As Integer = Me.rx_buffer(5) * 4
                        If 2 + dtc_len > Me.rx_buffer.Length OrElse Me.local_buffer_len + dtc_len > Me.local_buffer.Length Then
                            Return KO(29)
                        End If
                        For k As Integer = 0 To (dtc_len - 1)
                            Me.local_buffer(Me.local_buffer_len) = Me.rx_buffer(2 + k)
                            Me.local_buffer_len += 1
                        Next
                    Case CMD_ack
                        ' Stores the raw byte. Matching it to the named AckValues is left to the
                        ' caller.
                        Me.AckValue = rx_buffer(5)
                    Case CMD_id_parameters, CMD_read_param_internal
                        ' Copies l4-6 bytes starting at index 5. CMD_read_param below copies l4-5
                        ' bytes starting at index 3.
                        For k As Integer = 0 To (l4 - 6 - 1)
                            Me.local_buffer(Me.local_buffer_len) = Me.rx_buffer(5 + k)
                            Me.local_buffer_len += 1
                        Next
                    Case CMD_read_param
                        For k As Integer = 0 To (l4 - 5 - 1)
                            Me.local_buffer(Me.local_buffer_len) = Me.rx_buffer(3 + k)
                            Me.local_buffer_len += 1
                        Next

                    Case CMD_get_ECU_Status
                        For j As Integer = 0 To 3
                            Me.local_buffer(Me.local_buffer_len) = Me.rx_buffer(5 + j)
                            Me.local_buffer_len += 1
                        Next
                End Select
        End Select

' Normal fall-through and the GoTo shortcuts meet here, so every accepted frame sets is_ok to 0.
Everything_ok:
        Return KO(0)
    End Function

    ''' <summary>
    ''' Stores the code in is_ok and turns it into the Boolean that check returns.
    ''' </summary>
    Private Function KO(ByVal b As Integer) As Boolean

        Me.is_ok = b
        If b = 0 Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Turns each byte from index 5 through rx_index-3 into a character, which skips the final two
    ''' bytes of the received frame.
    ''' </summary>
    Public Function eval_version() As String
        eval_version = ""
        For c As Integer = 5 To rx_index - 3
            eval_version += Chr(CInt(rx_buffer(c)))
        Next

    End Function

    Public Function eval_serial_number() As Byte()
        Dim b(10 - 1) As Byte
        For c As Integer = 0 To 9
            b(c) = rx_buffer(c + 6)
        Next
        Return b
    End Function


    Public Function get_first_byte() As Byte
        Return rx_buffer(6)
    End Function

    ''' <summary>
    ''' Returns 5 bytes, with positions 2 and 3 left at 0.
    ''' </summary>
    Public Function get_3_bytes() As Byte()
        Dim b(5 - 1) As Byte
        b(0) = rx_buffer(6)
        b(1) = rx_buffer(3)
        b(4) = rx_buffer(109)
        Return b
    End Function

    Public Function get_4_bytes() As Byte()
        Dim b(6 - 1) As Byte
        b(0) = rx_buffer(6)
        b(1) = rx_buffer(3)
        b(4) = rx_buffer(109)
        b(5) = rx_buffer(9)
        Return b
    End Function

    Public Function eval_boot_rev() As String
        eval_boot_rev = ""
        For c As Integer = 0 To 4
            eval_boot_rev += Chr(CInt(rx_buffer(c + 6)))
        Next

    End Function


    ''' <summary>
    ''' Reads six bytes from index 6 and drops zero bytes, so padding does not reach the text.
    ''' </summary>
    Public Function eval_ecu_type() As String
        eval_ecu_type = ""
        For c As Integer = 0 To 5
            Dim l1 As Byte = rx_buffer(c + 6)
            Dim k As Integer = 0
            If l1 > k Then
                eval_ecu_type += Chr(CInt(rx_buffer(c + 6)))
            Else
                eval_ecu_type += ""
            End If
        Next
    End Function


    Public Function eval_test_status_from_boot() As LC02_test_status
        ' Converts byte 6 to the enum and falls back to BOOT_INVALID_STATUS if the conversion
        ' throws. eval_app_status_from_boot does the same for LC02_app_status.
        Dim l As Byte = CInt(rx_buffer(6))
        Dim b As LC02_test_status
        Try
            b = l
        Catch ex As Exception
            b = max_Comm.LC02_test_status.BOOT_INVALID_STATUS
        End Try

        Return b
    End Function

    Public Function eval_app_status_from_boot() As LC02_app_status
        Dim l As Byte = CInt(rx_buffer(6))
        Dim b As LC02_app_status
        Try
            b = l
        Catch ex As Exception
            b = max_Comm.LC02_app_status.APP_INVALID_STATUS
        End Try

        Return b
    End Function
    Public Function eval_U32() As UInt32
        ' Builds the value low byte first from indices 6..9. For example, 01 02 00 00 gives
        ' 0x0201, which is 513.
        eval_U32 = 0
        For d As Integer = 0 To 3
            eval_U32 += CUInt(rx_buffer(d + 6)) << (8 * d)
        Next
    End Function
    Public Function eval_test_msg() As String
        ' Dumps rx_buffer(5) bytes starting at index 2 as hex. Math.Min keeps i+2 inside the
        ' buffer. A byte 5 of 0 gives l=-1, so the loop does not run and the result is empty.
        Dim l As Integer = Math.Min(rx_buffer(5) - 1, rx_buffer.Length - 3)
        eval_test_msg = ""

        For i As Integer = 0 To l
            eval_test_msg += rx_buffer(i + 2).ToString("X2") + " "
        Next
    End Function


End Class
