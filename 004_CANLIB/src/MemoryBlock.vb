''' <summary>
''' Inclusive address range of one region to flash, with parsing from text of the form
''' "0x&lt;hex&gt; - 0x&lt;hex&gt;".
''' </summary>
<Serializable()> _
Public Class MemoryBlock
    Public StartAddress As UInt32 = 0
    Public StopAddress As UInt32 = 0
    ''' <summary>
    ''' Both ends are inclusive, so 0x1000-0x1FFF has size 0x1000 (4096).
    ''' </summary>
    Public Function Size() As UInt32
        Return (StopAddress - StartAddress) + 1
    End Function
    Public Sub New()
    End Sub
    Public Sub New(ByVal p_start_address As UInt32, ByVal p_stop_address As UInt32)
        StartAddress = p_start_address
        StopAddress = p_stop_address
    End Sub
    Public Overrides Function ToString() As String
        Return "0x" + StartAddress.ToString("x8") + " - 0x" + StopAddress.ToString("x8")
    End Function
    ''' <summary>
    ''' Validates with Check first, so malformed text, or a range whose start is not below its stop,
    ''' yields Nothing. For example, "0x1000 - 0x1FFF" splits on '-' into two parts, parsed as 4096
    ''' and 8191.
    ''' </summary>
    Public Shared Function StringToMemoryBlock(ByVal s As String) As MemoryBlock
        Dim mb As New MemoryBlock
        If Check(s) = False Then
            Return Nothing
        Else
            Dim strarr() As String = s.Split(New Char() {"-"}, StringSplitOptions.RemoveEmptyEntries)
            If strarr.Length = 2 Then
                mb.StartAddress = StringToAddress(strarr(0))
                mb.StopAddress = StringToAddress(strarr(1))
                If mb.StartAddress = UInt64.MaxValue Then
                    Return Nothing
                End If
                If mb.StopAddress = UInt64.MaxValue Then
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
            Return mb
        End If
    End Function
    ''' <summary>
    ''' Returns -1 when the text has no "0x" or the rest is not a 32-bit hex number; the Int64
    ''' result keeps that marker apart from every UInt32 address. Case and surrounding spaces are
    ''' ignored.
    ''' </summary>
    Public Shared Function StringToAddress(ByVal s As String) As Int64
        s = s.ToLower.Trim
        If s.Contains("0x") Then
            s = s.Replace("0x", "")
        Else
            Return -1
        End If
        Dim ret As Int64 = 0
        Try
            ret = Convert.ToUInt32(s, 16)
        Catch ex As Exception
            ret = -1
        End Try
        Return ret
    End Function
    ''' <summary>
    ''' True only for exactly two parsable parts with start strictly below stop, so a one-byte range
    ''' with equal ends is rejected.
    ''' </summary>
    Public Shared Function Check(ByVal s As String) As Boolean
        Dim strarr() As String = s.Split(New Char() {"-"}, StringSplitOptions.RemoveEmptyEntries)
        If strarr.Length = 2 Then
            Dim mi As Int64 = StringToAddress(strarr(0))
            Dim mx As Int64 = StringToAddress(strarr(1))
            If mi = -1 Then
                Return False
            End If
            If mx = -1 Then
                Return False
            End If
            If mi < mx Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function
End Class
