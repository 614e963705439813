' Stand-in for an ECU that speaks EVSABEX (application protocol) over TCP on 127.0.0.1: a plain
' simulated device holding a memory image, for tests and tries without hardware. It answers Info,
' System_Status, Change_bps, 3- and 4-byte address read and write and the 4-byte multi-read, with
' the frame and checksum rules of max_Comm's EVSABEX_MessageChecker, and the command codes of
' max_Comm's EVSABEX_CommandNames. The port is a setting: EVSABEX_ECU_PORT, or 0 for a free one.
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports App = max_Comm.EVSABEX_CommandNames.App

Public Class EvsabexEcu
    ''' <summary>Error code sent (after the 0x80 error bit) for an address outside the image.</summary>
    Public Const ERR_ADDRESS As Byte = 1

    Public ReadOnly Memory() As Byte
    Public ReadOnly Version As String
    Public ReadOnly BufferSize As Byte
    Public ReadOnly VersionMaxLen As Integer
    ''' <summary>System_Status bytes: b0 bits LSB-first/slow/seed-key/read-multi, b1 bit 4B-multi.</summary>
    Public Status() As Byte = {&H8, &H1}
    Public LastBpsCode As Byte
    Private ReadOnly _checksum As EVSABEX_ChecksumType
    Private ReadOnly _listener As TcpListener

    Public Sub New(ByVal port As Integer, ByVal version As String, ByVal version_max_len As Integer,
                   Optional ByVal checksum As EVSABEX_ChecksumType = EVSABEX_ChecksumType.CCITT,
                   Optional ByVal buffer_size As Byte = 31, Optional ByVal memory_size As Integer = &H10000)
        Me.Version = version : VersionMaxLen = version_max_len : _checksum = checksum
        BufferSize = buffer_size
        Memory = New Byte(memory_size - 1) {}
        _listener = New TcpListener(IPAddress.Loopback, port)
        _listener.Start()
        Dim t As New Thread(AddressOf AcceptLoop) With {.IsBackground = True}
        t.Start()
    End Sub

    Public ReadOnly Property Port As Integer
        Get
            Return CType(_listener.LocalEndpoint, IPEndPoint).Port
        End Get
    End Property

    Public Sub [Stop]()
        _listener.Stop()
    End Sub

    Private Sub AcceptLoop()
        Try
            While True
                Dim c As TcpClient = _listener.AcceptTcpClient()
                Dim t As New Thread(Sub() Serve(c)) With {.IsBackground = True}
                t.Start()
            End While
        Catch ex As SocketException
        Catch ex As ObjectDisposedException
        End Try
    End Sub

    Private Sub Serve(ByVal c As TcpClient)
        Using c
            Dim s As NetworkStream = c.GetStream()
            Try
                While True
                    Dim head() As Byte = ReadExact(s, 2)
                    If head Is Nothing Then Exit While
                    Dim rest() As Byte = ReadExact(s, head(0) + 2)
                    If rest Is Nothing Then Exit While
                    Dim frame(head(0) + 3) As Byte
                    head.CopyTo(frame, 0) : rest.CopyTo(frame, 2)
                    ' A request with a wrong checksum gets no answer, as on the wire.
                    If Checksum(frame, frame.Length - 2) <> (frame(frame.Length - 2) * 256 + frame(frame.Length - 1)) Then Continue While
                    Dim payload(head(0) - 1) As Byte
                    Array.Copy(frame, 2, payload, 0, head(0))
                    Dim reply() As Byte = Answer(head(1), payload)
                    s.Write(reply, 0, reply.Length)
                End While
            Catch ex As IO.IOException
            End Try
        End Using
    End Sub

    Private Shared Function ReadExact(ByVal s As NetworkStream, ByVal n As Integer) As Byte()
        Dim b(n - 1) As Byte
        Dim got As Integer = 0
        While got < n
            Dim k As Integer = s.Read(b, got, n - got)
            If k = 0 Then Return Nothing
            got += k
        End While
        Return b
    End Function

    Private Function Checksum(ByVal b() As Byte, ByVal len As Integer) As UShort
        If _checksum = EVSABEX_ChecksumType.CCITT Then Return New CommonLib.Checksum.CRC_16_CCITT().Compute(b, CUInt(len))
        Return CommonLib.Checksum.Checksum_16.Compute(b, CUInt(len))
    End Function

    ''' <summary>[L][cmd or cmd|0x80][L payload][checksum high][checksum low].</summary>
    Private Function Frame(ByVal cmd As Byte, ByVal payload() As Byte) As Byte()
        Dim f(payload.Length + 3) As Byte
        f(0) = CByte(payload.Length) : f(1) = cmd
        payload.CopyTo(f, 2)
        Dim ck As UShort = Checksum(f, payload.Length + 2)
        f(payload.Length + 2) = CByte(ck >> 8) : f(payload.Length + 3) = CByte(ck And &HFF)
        Return f
    End Function

    Private Function Answer(ByVal cmd As Byte, ByVal p() As Byte) As Byte()
        Select Case cmd
            Case App.Info
                Dim r(VersionMaxLen) As Byte
                r(0) = BufferSize
                For i As Integer = 0 To Math.Min(Version.Length, VersionMaxLen) - 1
                    r(1 + i) = AscW(Version(i))
                Next
                Return Frame(cmd, r)
            Case App.System_Status
                Return Frame(cmd, Status)
            Case App.Change_bps
                LastBpsCode = p(0)
                Return Frame(cmd, New Byte() {})
            Case App.Address_3B, App.Address_4B
                ' {a2,a1,0,0,a0,size} or {a3,a2,0,0,a1,a0,size}
                Dim n As Integer = p(p.Length - 1)
                Return Read(cmd, Address(p, cmd = App.Address_4B), n)
            Case App.Write_3B, App.Write_4B
                Dim four As Boolean = cmd = App.Write_4B
                Dim start As Integer = If(four, 6, 5)
                Dim addr As Long = Address(p, four)
                If addr + p.Length - start > Memory.Length Then Return Frame(cmd Or &H80, New Byte() {ERR_ADDRESS})
                Array.Copy(p, start, Memory, addr, p.Length - start)
                Return Frame(cmd, New Byte() {})
            Case App.Multi_4B
                ' MultiAddr.ToByteArray: one header slot with the base address, one slot per variable
                ' with its offset; each variable is answered in a 4-byte slot.
                Dim base As Long = CLng((CInt(p(bc.avx(0))) << bc.avx(9)) Or p(bc.avx(1))) << bc.avx(19)
                Dim r As New List(Of Byte)
                For pos As Integer = bc.avx(4) To p.Length - bc.avx(4) Step bc.avx(4)
                    Dim offset As Integer = (CInt(p(pos + bc.avx(0))) << bc.avx(9)) Or p(pos + bc.avx(1))
                    If base + offset + 4 > Memory.Length Then Return Frame(cmd Or &H80, New Byte() {ERR_ADDRESS})
                    For k As Integer = 0 To 3
                        r.Add(Memory(base + offset + k))
                    Next
                Next
                Return Frame(cmd, r.ToArray())
            Case Else
                ' error bit with no payload: command not recognised
                Return Frame(cmd Or &H80, New Byte() {})
        End Select
    End Function

    Private Shared Function Address(ByVal p() As Byte, ByVal four As Boolean) As Long
        If four Then Return (CLng(p(0)) << 24) Or (CLng(p(1)) << 16) Or (CLng(p(4)) << 8) Or p(5)
        Return (CLng(p(0)) << 16) Or (CLng(p(1)) << 8) Or p(4)
    End Function

    Private Function Read(ByVal cmd As Byte, ByVal addr As Long, ByVal n As Integer) As Byte()
        If addr + n > Memory.Length Then Return Frame(cmd Or &H80, New Byte() {ERR_ADDRESS})
        Dim r(n - 1) As Byte
        Array.Copy(Memory, addr, r, 0, n)
        Return Frame(cmd, r)
    End Function
End Class

Module Program
    Sub Main(ByVal args() As String)
        Dim port As Integer = CInt(Val(If(Environment.GetEnvironmentVariable("EVSABEX_ECU_PORT"), "5555")))
        Dim ecu As New EvsabexEcu(port, If(args.Length > 0, args(0), "STANDIN"), 16)
        Console.WriteLine("EVSABEX ECU stand-in on 127.0.0.1:" & ecu.Port)
        Thread.Sleep(Timeout.Infinite)
    End Sub
End Module
