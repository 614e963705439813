''' <summary>
''' Command codes, frame sizes and small types of the LC02 link. The codes that the sender writes as
''' numbers stay there; the named ones are chosen here once.
''' </summary>
Public Class C_LC02
    ' application, standard framing
    Public Const CMD_ADDRESS_READ_01 As Byte = &H30
    Public Const CMD_ADDRESS_WRITE_01 As Byte = &H31
    Public Const CMD_ADDRESS_READ_MULTI As Byte = &H32
    Public Const CMD_FLASH_ERASE_01 As Byte = &H33
    Public Const CMD_FLASH_READ_01 As Byte = &H34
    Public Const CMD_FLASH_SETADDR_01 As Byte = &H35
    Public Const CMD_FLASH_WRITE_01 As Byte = &H36
    Public Const CMD_GET_DIAG_DTC As Byte = &H37
    Public Const CMD_GET_DIAG_FREEZE_FRAME As Byte = &H3A
    Public Const LC02_CMD_READ_TRAC_DATA As Byte = &H3B
    ' bootloader framing
    Public Const CMD_APP_CTRL As Byte = &H40
    Public Const CMD_CRC32 As Byte = &H41
    Public Const CMD_FAST_DOWNLOAD_MODE As Byte = &H42
    Public Const CMD_KEY_XY As Byte = &H43
    Public Const CMD_SV_APP_CTRL_PARAM As Byte = &H44
    Public Const CMD_SV_APP_CTRL_PARAM_XT As Byte = &H45
    Public Const LC02_BOOT_CMD_PROG_STATE_RESET As Byte = &H46
    Public Const LC02_BOOT_CMD_READ_APPLI_STATUS As Byte = &H47
    Public Const LC02_BOOT_CMD_READ_HDW As Byte = &H48
    Public Const LC02_BOOT_CMD_READ_MODULE_CKSUM As Byte = &H49
    Public Const LC02_BOOT_CMD_READ_PROG_DATE As Byte = &H4A
    Public Const LC02_CMD_GET_CRC32_CTIME As Byte = &H4B
    Public Const LC02_CMD_RD_BANK As Byte = &H4C
    Public Const LC02_CMD_RD_BST_REV As Byte = &H4D
    Public Const LC02_CMD_RD_TEST_S As Byte = &H4E
    Public Const LC02_CMD_WR_TEST_S As Byte = &H4F
    Public Const LC02_SYS_CMD_FLASH_UNLOCK As Byte = &H50
    ' production-test framing
    Public Const CMD_EOL_GINJ_TEST_START As Byte = &H60
    Public Const CMD_EOL_GINJ_TEST_STOP As Byte = &H61
    Public Const CMD_GET_TEST_STATUS As Byte = &H62
    Public Const CMD_SET_MODULE_CUR As Byte = &H63
    Public Const CMD_SET_PWM_VREF As Byte = &H64
    Public Const CMD_SET_TEST_STATUS As Byte = &H65
    Public Const CMD_WRITE_TRAC_DATA As Byte = &H66
    ' sizes
    Public Const LC02_MSG_SIZE As Integer = 260
    Public Const BYTES_TO_READ_READ_TRAC_DATA As Integer = 5 + max_Prog.SERIAL_NUMBER_LENGTH
    Public Const BYTES_TO_READ_MULTI_SYSVAR_CHECKSUM As Integer = 4
    Public Const BYTES_TO_WRITE_TEST_TRAC As Integer = 13
    Public Const BYTES_TO_WRITE_TEST_TRAC_GM As Integer = 15
    Public Const BYTES_TO_READ_APP_CTRL_CMD As Integer = 12
    Public Const LC02_BYTES_TO_READ_APP_CTRL_XT As Integer = 8
    Public Const LC02_BOOT_MSG_SIZE_CRC32_CALC As Integer = 12
    Public Const NUM_BYTES_TO_READ_BANK_MAX As Integer = 128
End Class

''' <summary>Reply codes that LC02_message_received sorts by; the two address reads copy their data as read_param and id_parameters.</summary>
Public Module LC02_reply_codes
    Public Const CMD_read_param As Byte = C_LC02.CMD_ADDRESS_READ_01
    Public Const CMD_id_parameters As Byte = C_LC02.CMD_ADDRESS_READ_MULTI
    Public Const CMD_ack As Byte = &H80
    Public Const CMD_app_DEACTIVATE_SAFETY_CQ As Byte = &H81
    Public Const CMD_app_DISABLE_SILENT As Byte = &H82
    Public Const CMD_app_ENABLE_NORMAL_OP_SILENT As Byte = &H83
    Public Const CMD_app_HW_STARTUP As Byte = &H84
    Public Const CMD_app_READ_DTC As Byte = &H85
    Public Const CMD_app_RESET_ECU As Byte = &H86
    Public Const CMD_app_RESTORE_FACTORY_SETTINGS As Byte = &H87
    Public Const CMD_app_SILENT_ALL As Byte = &H88
    Public Const CMD_app_SILENT_ALL_OFF As Byte = &H89
    Public Const CMD_get_ActionsDtcStatus As Byte = &H8A
    Public Const CMD_get_App_Status As Byte = &H8B
    Public Const CMD_get_Cam_RT As Byte = &H8C
    Public Const CMD_get_Crank_RT As Byte = &H8D
    Public Const CMD_get_ECU_Status As Byte = &H8E
    Public Const CMD_get_ExtendedInfo_FixedFreeze As Byte = &H8F
    Public Const CMD_get_ExtendedInfo_Freeze As Byte = &H90
    Public Const CMD_get_LastErr_DTC As Byte = &H91
    Public Const CMD_get_LastErr_Extended As Byte = &H92
    Public Const CMD_get_SensorCalibrationESA As Byte = &H93
    Public Const CMD_get_SensorCalibrationGC As Byte = &H94
    Public Const CMD_get_consumption As Byte = &H95
    Public Const CMD_get_dtc_list As Byte = &H96
    Public Const CMD_get_live_value As Byte = &H97
    Public Const CMD_get_serial_number As Byte = &H98
    Public Const CMD_read_param_internal As Byte = &H99
    Public Const CMD_set_DTCStatus As Byte = &H9A
    Public Const CMD_set_dac As Byte = &H9B
    Public Const CMD_set_fueltype As Byte = &H9C
    Public Const CMD_set_real_time_clock As Byte = &H9D
    Public Const CMD_set_zap_level As Byte = &H9E
    Public Const CMD_set_zap_level_And_dac_levels As Byte = &H9F
    Public Const CMD_set_zap_start As Byte = &HA0
    Public Const CMD_set_zap_stop As Byte = &HA1
    Public Const CMD_time_request_answer As Byte = &HA2

    ''' <summary>The 16-bit value of b(hi) and b(lo).</summary>
    Public Function OR_bytes(ByVal b As Byte(), ByVal hi As Integer, ByVal lo As Integer) As UShort
        Return CUShort(b(hi)) << 8 Or b(lo)
    End Function
End Module

Public Enum LC02_mode
    STANDARD
    TEST
    BOOT
    CUSTOM
End Enum

''' <summary>What the exchanger waits for after a send: the command, the reply length and where the data goes.</summary>
Public Class LC02_serial_command
    Public command_name As Byte
    Public bytes_to_read As Integer
    Public mode As LC02_mode
    Public num_data As Integer
    Public block As Integer
    Public offset As Integer

    ''' <summary>Disarms the command, so later bytes are not collected.</summary>
    Public Sub reset()
        bytes_to_read = 0
    End Sub
End Class

Public Class LC02_bps
    ''' <summary>The rate code sent to the unit: the rate in multiples of 9600.</summary>
    Public Shared Function ToByte(ByVal bps As String) As Byte
        Return CByte(Math.Min(255, CInt(Val(bps)) \ 9600))
    End Function
End Class

Public Enum LC02_test_status As Byte
    BOOT_INVALID_STATUS = 255
End Enum

Public Enum LC02_app_status As Byte
    APP_INVALID_STATUS = 255
End Enum

Public Enum LC02_app_control_param_selector As Byte
    First = 0
End Enum

''' <summary>Application control parameters as the bootloader stores them.</summary>
Public Class LC02_app_control_param
    Public Data(C_LC02.BYTES_TO_READ_APP_CTRL_CMD - 1) As Byte
    Public Function ToByteArray() As Byte()
        Return Data
    End Function
End Class

Public Class LC02_app_control_param_xt
    Public Data(C_LC02.LC02_BYTES_TO_READ_APP_CTRL_XT) As Byte
    Public Function ToByteArray() As Byte()
        Return Data
    End Function
End Class

''' <summary>The traceability record in the 11-byte layout of the GM test frame.</summary>
Public Class LC02_serial_number_gm
    Inherits LC02_serial_number
    Public Function ToEcuByteGM() As Byte()
        Dim b(10) As Byte
        Array.Copy(ToEcuByte(), b, max_Prog.SERIAL_NUMBER_LENGTH)
        Return b
    End Function
End Class

Public Class EventParam_WriteParameter_Error
    Public SentBlock As Integer
    Public SentOffset As Integer
    Public EcoBlock As Integer
    Public EcoOffset As Integer
    Public ErrorCode As Integer
    Public IsTimeout As Boolean
End Class

Public Class max_Prog
    Public Const SERIAL_NUMBER_LENGTH As Integer = 9
End Class
