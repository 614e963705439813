' Builds the 12-byte flash-info record, most significant byte first: seconds since 1 Jan 2000 at
' bytes 0-3, program size at 4-7, program checksum at 8-9, and a Crc16Ccitt checksum of the
' buffer, called with 10, at 10-11. The ByteConversion module supplies the helpers that write
' these values at an offset and read 4-byte values back. A raw instance skips all encoding and
' returns its given bytes.
Imports max_Crc

Public Class EVSABEX_flash_info_ext
    Private Const FlagMask As Byte = 2 ^ 7

    Public ProgrammingDate As UInteger = 0
    Public ProgramSize As UInteger = 0       'intero
    Public ProgramCheckSum As UShort = 0     'intero
    Public FlashInfoCheckSum As UShort = 0   'intero
    Public CurrentBlock(11) As Byte

    Private rawBlock As Boolean = False


    Public Sub New(ByVal p_program_size As UInteger, ByVal p_program_checksum As UShort)
        rawBlock = False
        ' The Double from TotalSeconds is rounded to whole seconds when assigned to the UInteger.
        ProgrammingDate = DateTime.Now.Subtract(#01/01/2000#).TotalSeconds
        ProgramSize = p_program_size
        ProgramCheckSum = p_program_checksum
        ' The &HFF fill only matters as the starting copy, because ToByteArray overwrites all 12
        ' bytes in this mode.
        For index As Integer = 0 To 11
            CurrentBlock(index) = &HFF
        Next
    End Sub

    Public Sub New(ByVal p_program_size As UInteger, ByVal p_program_checksum As UShort, ByVal p_current_block As Byte())
        rawBlock = False
        ProgrammingDate = DateTime.Now.Subtract(#01/01/2000#).TotalSeconds
        ProgramSize = p_program_size
        ProgramCheckSum = p_program_checksum
        ' Only the array reference is stored. It must hold at least 12 bytes or ToByteArray
        ' throws.
        CurrentBlock = p_current_block
    End Sub

    Public Sub New(ByVal p_current_block As Byte())
        rawBlock = False
        ' In raw mode ToByteArray returns the stored bytes unchanged, and the size and checksum
        ' fields stay 0.
        rawBlock = True
        CurrentBlock = p_current_block
    End Sub

    Public Function ToByteArray() As Byte()
        Dim max_flash_info_ext(11) As Byte

        ' Copying into a new array leaves the CurrentBlock contents untouched.
        For index As Integer = 0 To 11
            max_flash_info_ext(index) = CurrentBlock(index)
        Next

        If Not rawBlock Then
            outprint(ProgrammingDate, max_flash_info_ext, 0)
            outprint(ProgramSize, max_flash_info_ext, 4)
            outshort(ProgramCheckSum, max_flash_info_ext, 8)

            Dim checksum As New Crc16Ccitt
            ' The checksum runs after bytes 0-9 are written and before bytes 10-11 are filled.
            FlashInfoCheckSum = checksum.ComputeChecksum(max_flash_info_ext, 10)

            outshort(FlashInfoCheckSum, max_flash_info_ext, 10)
        End If

        Return max_flash_info_ext
    End Function

    Public Function ByteArraySize() As Byte
        Return 12
    End Function

End Class


Module ByteConversion


    Sub outprint(ptr As UInteger, ByRef buffer As Byte(), ByVal os As Integer)
        ' For example, outprint(&H12345678, buf, 4) sets buf(4)=&H12, buf(5)=&H34, buf(6)=&H56 and
        ' buf(7)=&H78.
        For index As Integer = 0 To 3
            buffer(3 - index + os) = (ptr And (&HFF <<
                                               (8 * index))) >> (8 * index)
        Next
    End Sub

    Sub outshort(ptr As UShort, ByRef buffer As Byte(), ByVal os As Integer)
        For index As Integer = 0 To 1
            buffer(1 - index + os) = (ptr And (&HFF <<
                                               (8 * index))) >> (8 * index)
        Next
    End Sub

    Public Function toByteL(ByVal ptr As UInteger) As Byte()
        Dim b(3) As Byte
        For index As Integer = 0 To 3
            b(3 - index) = (ptr And (&HFF <<
                                               (8 * index))) >> (8 * index)
        Next
        Return b
    End Function
    Public Function toByteS(ByVal ptr As UShort) As Byte()
        Dim b(1) As Byte
        For index As Integer = 0 To 1
            b(1 - index) = (ptr And (&HFF <<
                                               (8 * index))) >> (8 * index)
        Next
        Return b
    End Function

    Public Function toLong(ByVal ptr As Byte()) As UInteger
        ' 16^6 equals 2^24, so {1,2,3,4} reads as &H01020304.
        Return ptr(0) * 16 ^ 6 + ptr(1) * 16 ^ 4 + ptr(2) * 16 ^ 2 + ptr(3) * 16 ^ 0
    End Function

    Public Function toLong2(ByVal ptr As Byte(), ByVal os As Integer) As UInteger
        ' This reads the opposite order: the byte at os is least significant, so {1,2,3,4} gives
        ' &H04030201.
        Return ptr(0 + os) * 16 ^ 0 + ptr(1 + os) * 16 ^ 2 + ptr(2 + os) * 16 ^ 4 + ptr(3 + os) * 16 ^ 6
    End Function

End Module
