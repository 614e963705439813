''' <summary>
''' Command codes, modes, checksum types and return values of the EVSABEX link. The codes that the
''' comments of EVSABEX_MessageBuilder give (18, 21, 22, 25, 28, 30, 31) are kept; the others are
''' chosen here once.
''' </summary>
Public Class EVSABEX_CommandNames
    Public Enum App As Byte
        Info = 1
        System_Status = 2
        Reset = 3
        Save_EE = 4
        Save_calib = 5
        Read08 = 6
        Read16 = 7
        Address_3B = 8
        Address_4B = 9
        Write_3B = 10
        Write_4B = 11
        Write_3B_withmask = 12
        Write_4B_withmask = 13
        Flash_write = 14
        Flash_Erase = 15
        Getseed = 16
        Unlock = 17
        Pos_set = 18
        Read_multi = 19
        Get_calib_info = 20
        Pos_read = 21
        Change_bps = 22
        Flash_read = 25
        Multi_4B = 28
        Write08 = 30
        Write16 = 31
    End Enum

    ''' <summary>
    ''' Boot command codes. CheckBoot treats 31 to 36 as the commands whose first reply byte may be
    ''' the not-recognised code. A structure rather than an enum, so that a Boot code never converts
    ''' to an App code and the builder's two SetCommand overloads stay apart.
    ''' </summary>
    Public Structure Boot
        Private ReadOnly _code As Byte
        Private Sub New(ByVal code As Byte)
            _code = code
        End Sub
        Public Shared Widening Operator CType(ByVal c As Boot) As Byte
            Return c._code
        End Operator
        Public Shared ReadOnly Boot_start_download As New Boot(31)
        Public Shared ReadOnly Boot_set_address As New Boot(32)
        Public Shared ReadOnly Boot_write_buffer As New Boot(33)
        Public Shared ReadOnly Boot_write_user_table As New Boot(34)
        Public Shared ReadOnly Boot_write_flash_info As New Boot(35)
        Public Shared ReadOnly CN_Boot_set_address_32 As New Boot(36)
        Public Shared ReadOnly Boot_get_version As New Boot(37)
        Public Shared ReadOnly Boot_get_prog_date As New Boot(38)
        Public Shared ReadOnly Boot_get_flash_info As New Boot(39)
        Public Shared ReadOnly Boot_start As New Boot(40)
        Public Shared ReadOnly Boot_stop As New Boot(41)
        Public Shared ReadOnly CN_Boot_stop_2 As New Boot(42)
    End Structure
End Class

Public Enum EVSABEX_Mode
    ''' <summary>Application frame: checksum as chosen, error bit in the reply.</summary>
    EVSABEX_CMD_NOT_EMPTY_CKS = 1
    ''' <summary>Boot frame: always CRC-CCITT, the reply echoes the command.</summary>
    EVSABEX_CMD_READ_EMPTY_CKS_DELAY_RES = 2
End Enum

''' <summary>
''' Checksum of application frames: CRC-16 CCITT (CommonLib CRC_16_CCITT) or the 16-bit byte sum.
''' </summary>
Public Enum EVSABEX_ChecksumType
    CCITT = 0
    RevMoto = 1
End Enum

Public Class EVSABEX_command_len_constants
    ''' <summary>Reply to Boot_get_flash_info: the 12-byte EVSABEX_flash_info_ext block plus 4.</summary>
    Public Const BOOT_G_BUFFER_FLINFO_LEN As Byte = 16
End Class

Public Module EVSABEX_RetVal
    Public Const max_RETVAL_SUCCESS As Integer = 0
    Public Const max_RETVAL_CHECKSUM_ERR As Integer = 1
    Public Const max_RETVAL_CRC_FAIL As Integer = 2
    Public Const max_RETVAL_UNKNOWN As Integer = 3
    ''' <summary>Also the byte a boot reply carries for a command it does not know.</summary>
    Public Const max_RETVAL_COMMAND_NOT_RECOGNISED As Integer = &HFF
    ''' <summary>An error reply's code byte is added to this.</summary>
    Public Const max_RETVAL_APP_ERROR_CODE_MIN As Integer = &H100
End Module

''' <summary>
''' Big-endian byte order, as the EVSABEX frames carry their numbers (ByteConversion helpers).
''' </summary>
Public Class ClassicByteOrderConverter
    Public Shared Function GetInteger(ByVal b As Byte(), ByVal pos As Integer) As UInteger
        Return toLong(New Byte() {b(pos), b(pos + 1), b(pos + 2), b(pos + 3)})
    End Function
    Public Shared Function GetWordBytes(ByVal v As UShort) As Byte()
        Return toByteS(v)
    End Function
    Public Shared Function GetDoubleWordBytes(ByVal v As UInteger) As Byte()
        Return toByteL(v)
    End Function
End Class
