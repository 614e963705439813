''' <summary>Checksums of the LC02 frames and of the EVSABEX flash-info block.</summary>
Namespace Global.max_Crc

    ''' <summary>CRC-16 of standard LC02 frames (CommonLib's CRC-16/IBM).</summary>
    Public Class Crc16plus
        Private ReadOnly _crc As New CommonLib.Checksum.CRC_16_IBM
        Public Function ComputeChecksum(ByVal b As Byte(), ByVal len As Integer) As UShort
            Return _crc.Compute(b, CUInt(len))
        End Function
    End Class

    ''' <summary>16-bit byte sum of LC02 boot frames.</summary>
    Public Class Checksum_Max
        Public Function ComputeChecksum(ByVal b As Byte(), ByVal len As Integer) As UShort
            Return CommonLib.Checksum.Checksum_16.Compute(b, CUInt(len))
        End Function
    End Class

    ''' <summary>8-bit byte sum of LC02 production-test frames.</summary>
    Public Class Checksum_1Byte_Max
        Public Function ComputeChecksum(ByVal b As Byte(), ByVal len As Integer) As Byte
            Return CommonLib.Checksum.Checksum_8.Compute(b, CUInt(len))
        End Function
    End Class

    ''' <summary>CRC-16 CCITT (CommonLib's CRC_16_CCITT).</summary>
    Public Class Crc16Ccitt
        Private ReadOnly _crc As New CommonLib.Checksum.CRC_16_CCITT
        Public Function ComputeChecksum(ByVal b As Byte(), ByVal len As Integer) As UShort
            Return _crc.Compute(b, CUInt(len))
        End Function
    End Class

End Namespace
