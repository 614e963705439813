' Stand-in for an LC02 ECU's application firmware on a serial line: a plain simulated device with a
' memory image, for tests and tries without hardware. It reads standard LC02 frames
' [len_hi][len_lo][cmd][payload][crc_lo][crc_hi] (CRC max_Crc.Crc16plus over the earlier bytes) and
' answers connect, version, set bit rate, 4-byte address read and write and the multi-address read
' in the same framing, with max_Comm's C_LC02 codes; a request outside the memory image gets an ack
' frame (CMD_ack) carrying Nack. On Linux it sits on one end of a pseudo-terminal
' pair (socat), the program's serial port on the other; the port name is a setting (LC02_PEER_PORT).
Imports System.IO.Ports
Imports System.Threading

Public Class Lc02Peer
    Private Const CMD_VERSION As Byte = 7
    Private Const CMD_CONNECT As Byte = 9
    Private Const CMD_SET_BITRATE As Byte = 10
    Private Const ACK As Byte = 1

    Public ReadOnly Memory() As Byte
    Public ReadOnly Version As String
    Public LastBpsCode As Byte
    Private ReadOnly _port As SerialPort
    Private ReadOnly _crc As New max_Crc.Crc16plus

    Public Sub New(ByVal port_name As String, ByVal version As String, Optional ByVal memory_size As Integer = &H10000)
        Me.Version = version
        Memory = New Byte(memory_size - 1) {}
        _port = New SerialPort(port_name, 9600) With {.ReadTimeout = SerialPort.InfiniteTimeout}
        _port.Open()
        Dim t As New Thread(AddressOf Serve) With {.IsBackground = True}
        t.Start()
    End Sub

    Public Sub Close()
        _port.Close()
    End Sub

    Private Sub Serve()
        Try
            While True
                Dim head() As Byte = ReadExact(2)
                Dim len As Integer = head(0) * 256 + head(1)
                Dim frame(len - 1) As Byte
                head.CopyTo(frame, 0)
                ReadExact(len - 2).CopyTo(frame, 2)
                ' A frame with a wrong CRC gets no answer.
                If _crc.ComputeChecksum(frame, len - 2) <> frame(len - 2) + frame(len - 1) * 256 Then Continue While
                Dim p(len - 6) As Byte
                Array.Copy(frame, 3, p, 0, len - 5)
                Dim r() As Byte = Answer(frame(2), p)
                If r IsNot Nothing Then _port.Write(r, 0, r.Length)
            End While
        Catch ex As Exception
            ' port closed
        End Try
    End Sub

    Private Function ReadExact(ByVal n As Integer) As Byte()
        Dim b(n - 1) As Byte
        Dim got As Integer = 0
        While got < n
            got += _port.Read(b, got, n - got)
        End While
        Return b
    End Function

    Private Function Frame(ByVal cmd As Byte, ByVal payload As IEnumerable(Of Byte)) As Byte()
        Dim f As New List(Of Byte) From {0, 0, cmd}
        f.AddRange(payload)
        f.AddRange({0, 0})
        f(0) = CByte(f.Count >> 8) : f(1) = CByte(f.Count And &HFF)
        Dim a() As Byte = f.ToArray()
        Dim crc As UShort = _crc.ComputeChecksum(a, a.Length - 2)
        a(a.Length - 2) = CByte(crc And &HFF) : a(a.Length - 1) = CByte(crc >> 8)
        Return a
    End Function

    Private Function Answer(ByVal cmd As Byte, ByVal p() As Byte) As Byte()
        Select Case cmd
            Case CMD_CONNECT
                Return Frame(cmd, {ACK})
            Case CMD_VERSION
                ' two status bytes, then nine characters of version text
                Dim r As New List(Of Byte) From {0, 0}
                For i As Integer = 0 To 8
                    r.Add(If(i < Version.Length, CByte(AscW(Version(i))), CByte(32)))
                Next
                Return Frame(cmd, r)
            Case CMD_SET_BITRATE
                LastBpsCode = p(0)
                Return Frame(cmd, {p(0), ACK})
            Case C_LC02.CMD_ADDRESS_READ_01
                Dim a As Long = Address(p, 0)
                Dim r(p(4) - 1) As Byte
                If a + r.Length > Memory.Length Then Return Nack(cmd)
                Array.Copy(Memory, a, r, 0, r.Length)
                Return Frame(cmd, r)
            Case C_LC02.CMD_ADDRESS_WRITE_01
                If Address(p, 0) + p.Length - 4 > Memory.Length Then Return Nack(cmd)
                Array.Copy(p, 4, Memory, Address(p, 0), p.Length - 4)
                Return Frame(cmd, {ACK})
            Case C_LC02.CMD_ADDRESS_READ_MULTI
                ' MultiAddr.ToByteArray: a header slot with the base address, then one slot per
                ' variable with its offset. The answer echoes the header's two bytes, then a
                ' 4-byte value per variable.
                Dim base As Long = CLng((CInt(p(bc.avx(0))) << bc.avx(9)) Or p(bc.avx(1))) << bc.avx(19)
                Dim r As New List(Of Byte) From {p(0), p(1)}
                For pos As Integer = bc.avx(4) To p.Length - bc.avx(4) Step bc.avx(4)
                    Dim offset As Integer = (CInt(p(pos + bc.avx(0))) << bc.avx(9)) Or p(pos + bc.avx(1))
                    If base + offset + 4 > Memory.Length Then Return Nack(cmd)
                    For k As Integer = 0 To 3
                        r.Add(Memory(base + offset + k))
                    Next
                Next
                Return Frame(cmd, r)
        End Select
        Return Nothing
    End Function

    ''' <summary>The refusal: an ack frame that echoes the command and carries Nack where the receiver reads it.</summary>
    Private Function Nack(ByVal cmd As Byte) As Byte()
        Return Frame(CMD_ack, New Byte() {cmd, 0, LC02_message_received.AckValues.Nack})
    End Function

    Private Shared Function Address(ByVal p() As Byte, ByVal i As Integer) As Long
        Return (CLng(p(i)) << 24) Or (CLng(p(i + 1)) << 16) Or (CLng(p(i + 2)) << 8) Or p(i + 3)
    End Function
End Class

Module Program
    Sub Main(ByVal args() As String)
        Dim port As String = If(Environment.GetEnvironmentVariable("LC02_PEER_PORT"), "/tmp/lc02_peer")
        Dim peer As New Lc02Peer(port, If(args.Length > 0, args(0), "STANDIN"))
        Console.WriteLine("LC02 peer stand-in on " & port)
        Thread.Sleep(Timeout.Infinite)
    End Sub
End Module
