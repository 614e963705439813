Imports System.IO
Imports System.Threading

''' <summary>The EVSABEX and LC02 links against their stand-ins in stubs/.</summary>
Public Class LinkTests

    Private Class Var
        Implements IMultiAddrVar
        Public Property Offset As Integer Implements IMultiAddrVar.Offset
    End Class

    Private Shared Function Multi(ParamArray offsets() As Integer) As MultiAddr
        Dim m As New MultiAddr(0)
        For Each o In offsets
            m.Vars.Add(New Var With {.Offset = o})
        Next
        Return m
    End Function

    <Fact>
    Public Sub EvsabexOverTcpReadsInfoWritesReadsBackAndMultiReads()
        Dim ecu As New EvsabexEcu.EvsabexEcu(0, "FW12 stand-in", 16)
        Try
            Dim ex As New EVSABEX_exchanger(EVSABEX_ChecksumType.CCITT)
            Assert.True(ex.App_Connect_TCP(Net.IPAddress.Loopback.ToString(), ecu.Port))
            Assert.True(ex.App_System_Status())
            Assert.True(ex.APP_FLAG_4B_Multi)
            Assert.StartsWith("FW12", ex.App_Info(16))
            Assert.Equal(27, CInt(ex.DataBufferSize))
            Assert.True(ex.App_Change_Bps(115200))
            Assert.Equal(12, CInt(ecu.LastBpsCode))

            Assert.True(ex.App_4B_Address_Write(&H1234, New Byte() {1, 2, 3, 4}))
            Assert.Equal(New Byte() {1, 2, 3, 4}, ecu.Memory.Skip(&H1234).Take(4).ToArray())
            Assert.True(ex.App_4B_Address_Read(&H1234, 4))
            Assert.Equal(New Byte() {1, 2, 3, 4}, ex.RxData.Take(4).ToArray())

            For i As Integer = 0 To 15
                ecu.Memory(i) = CByte(100 + i)
            Next
            Assert.True(ex.APP_4B_Multi(Multi(0, 8, 10)))
            Assert.Equal(New Byte() {100, 101, 102, 103, 108, 109, 110, 111, 110, 111, 112, 113}, ex.RxData.Take(12).ToArray())
            ex.CloseConnection()
        Finally
            ecu.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub EvsabexErrorReplyAndChecksumErrorAreRefused()
        Dim ecu As New EvsabexEcu.EvsabexEcu(0, "FW12", 16, EVSABEX_ChecksumType.RevMoto)
        Try
            Dim ex As New EVSABEX_exchanger(EVSABEX_ChecksumType.RevMoto)
            Assert.True(ex.App_Connect_TCP(Net.IPAddress.Loopback.ToString(), ecu.Port))
            ' outside the memory image: the reply carries the error bit and code 1
            Assert.False(ex.App_4B_Address_Read(&HFFFFF0UI, 4))
            Assert.Equal(max_RETVAL_APP_ERROR_CODE_MIN + EvsabexEcu.EvsabexEcu.ERR_ADDRESS, ex.MessageChecker.ReturnCode)
            ex.CloseConnection()
        Finally
            ecu.Stop()
        End Try
        ' a reply {len 1, cmd 9, data 5} with its byte sum off by one
        Dim chk As New EVSABEX_MessageChecker(EVSABEX_ChecksumType.RevMoto)
        chk.RxReset(5)
        For Each b As Byte In New Byte() {1, 9, 5, 0, 16}
            chk.RxAdd(b)
        Next
        chk.CheckApp(9)
        Assert.Equal(max_RETVAL_CRC_FAIL, chk.ReturnCode)
    End Sub

    <Fact>
    Public Sub Lc02OverPtyConnectsReadsVersionWritesAndReadsBack()
        Dim a As String = Path.Combine(Path.GetTempPath(), "lc02_" & Guid.NewGuid().ToString("N").Substring(0, 8))
        Dim socat As Process = Process.Start(New ProcessStartInfo("socat", $"pty,raw,echo=0,link={a}a pty,raw,echo=0,link={a}b") With {.UseShellExecute = False})
        Try
            For i As Integer = 1 To 50
                If File.Exists(a & "a") AndAlso File.Exists(a & "b") Then Exit For
                Thread.Sleep(100)
            Next
            Dim peer As New Lc02Peer.Lc02Peer(a & "b", "V1.0")
            Dim ex As New LC02_exchanger()
            Assert.True(ex.Connect(a & "a"))
            Assert.Equal("V1.0", ex.Get_Version().Trim())
            Assert.True(ex.Set_BitRate("19200"))
            Assert.Equal(2, CInt(peer.LastBpsCode))
            Assert.True(ex.App_4B_Address_Write(&H200, New Byte() {9, 8, 7}))
            Assert.True(ex.App_4B_Address_Read(&H200, 3))
            Assert.Equal(New Byte() {9, 8, 7}, ex.Get_Local_Buffer().Take(3).ToArray())
            ' a chunk as large as ProcomWorker reads
            For i As Integer = 0 To 249
                peer.Memory(&H400 + i) = CByte(i)
            Next
            Assert.True(ex.App_4B_Address_Read(&H400, 250))
            Assert.Equal(peer.Memory.Skip(&H400).Take(250), ex.Get_Local_Buffer().Take(ex.Get_Local_Buffer_Len()))
            ex.CloseComPort()
            peer.Close()
        Finally
            socat.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub Lc02ReplyWithWrongCrcIsRefused()
        Dim frame() As Byte = {0, 6, 7, 1, 0, 0}
        Dim crc As UShort = New max_Crc.Crc16plus().ComputeChecksum(frame, 4)
        frame(4) = CByte(crc And &HFF) : frame(5) = CByte((crc >> 8) Xor 1)
        Dim rx As New LC02_message_received()
        For Each b In frame
            rx.add_byte(b)
        Next
        Assert.False(rx.check(New LC02_serial_command With {.command_name = 7, .mode = LC02_mode.STANDARD, .bytes_to_read = 6}))
        Assert.Equal(30, rx.is_ok)
    End Sub
End Class
