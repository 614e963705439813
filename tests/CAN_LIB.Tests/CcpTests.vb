Imports System.IO
Imports System.Threading
Imports System.Windows.Forms
Imports CAN_LIB
Imports CAN_LIB.Peak.Can.Basic
Imports Xunit

' One class, so the tests share the virtual bus one after the other.
Public Class CcpTests
    Const Ecu As String = "cro=0x7E0;dto=0x7E1;station=0x1234;boot=0x4321;id=M48 TEST 1.0;seed=A1B2C3D4;key=0102030405FF"
    Shared ReadOnly Key As Byte() = {1, 2, 3, 4, 5, &HFF}

    ' Opens the channel and starts CCP as the program's CcpPcanWorker does.
    Private Shared Function Open(ByRef hw As CAN_HW) As CCP
        hw = New CAN_HW()
        Dim err As String = ""
        Assert.Equal(CAN_HW.ConnectError.NO_ERROR, hw.Connect(err, True))
        hw.CCP_start()
        hw.CCP.CRO = &H7E0US
        hw.CCP.DTO = &H7E1US
        Return hw.CCP
    End Function

    Private Shared Sub Unlock(ccp As CCP)
        Assert.True(ccp.CONNECT(&H1234US, 50))
        Assert.True(ccp.GET_SEED(CCP.PrivilegeLevel.PL_CAL))
        Assert.Equal(New Byte() {1, &HA1, &HB2, &HC3, &HD4}, ccp.ReceivedMsg.Message.DATA.Skip(3).ToArray())
        Assert.True(ccp.UNLOCK(Key))
        Assert.NotEqual(0, ccp.ReceivedMsg.Message.DATA(3))
    End Sub

    Private Shared Function Upload(ccp As CCP, address As UInteger, n As Integer) As Byte()
        Dim r As New List(Of Byte)
        Assert.True(ccp.SET_MTA(address))
        While r.Count < n
            Dim c = Math.Min(5, n - r.Count)
            Assert.True(ccp.UPLOAD(CByte(c)))
            r.AddRange(ccp.ReceivedMsg.Message.DATA.Skip(3).Take(c))
        End While
        Return r.ToArray()
    End Function

    Private Shared Sub Close(hw As CAN_HW, node As IDisposable)
        hw.Disconnect()
        hw.Dispose()
        node.Dispose()
    End Sub

    <Fact>
    Public Sub ConnectUnlockAndReadStationId()
        Dim hw As CAN_HW = Nothing
        Dim node = CcpEcu.Start(Ecu)
        Dim ccp = Open(hw)
        Unlock(ccp)
        Assert.Equal("M48 TEST 1.0", ccp.ReadStationId())
        Assert.True(ccp.DISCONNECT(&H1234US, 50))
        Close(hw, node)
    End Sub

    <Fact>
    Public Sub UploadReadsTheEcuImage()
        Dim image = Enumerable.Range(0, 23).Select(Function(i) CByte(i * 7)).ToArray()
        Dim file = Path.GetTempFileName()
        IO.File.WriteAllBytes(file, image)
        Dim hw As CAN_HW = Nothing
        Dim node = CcpEcu.Start(Ecu & ";lsb=1;image=" & file & ";base=0x8000")
        Dim ccp = Open(hw)
        Unlock(ccp)
        Assert.True(ccp.SET_MTA(&H8000UI, True))
        Assert.True(ccp.UPLOAD(5))
        Assert.Equal(image.Take(5), ccp.ReceivedMsg.Message.DATA.Skip(3))
        Assert.True(ccp.SHORT_UP(4, &H8010UI, True))
        Assert.Equal(image.Skip(16).Take(4), ccp.ReceivedMsg.Message.DATA.Skip(3).Take(4))
        Close(hw, node)
    End Sub

    <Fact>
    Public Sub DownloadIsReadBack()
        Dim hw As CAN_HW = Nothing
        Dim node = CcpEcu.Start(Ecu)
        Dim ccp = Open(hw)
        Unlock(ccp)
        Assert.True(ccp.SET_MTA(&H2000UI))
        Assert.True(ccp.DOWNLOAD(New Byte() {9, 8, 7}, 3))
        Assert.True(ccp.DOWNLOAD(New Byte() {6, 5}, 2))
        Assert.Equal(New Byte() {9, 8, 7, 6, 5}, Upload(ccp, &H2000UI, 5))
        Close(hw, node)
    End Sub

    <Fact>
    Public Sub FlasherProgramsTheImage()
        Dim hw As CAN_HW = Nothing
        Dim node = CcpEcu.Start(Ecu)
        Dim ccp = Open(hw)
        Dim image(&H111) As Byte
        For i = &H100 To &H111 : image(i) = CByte(i And &HFF) : Next
        Dim result As CCP_Flasher.WorkerError = CCP_Flasher.WorkerError.CANCELLED
        Dim done As New ManualResetEvent(False)
        Dim p As New CCP_Flasher.WorkerParams(image, &H100UI, &H111UI, &H7E0US, &H7E1US, &H4321US, &H1234US)
        Assert.True(hw.CCP_flash(p, Sub(r)
                                        result = r
                                        done.Set()
                                    End Sub,
                                 Function(seed As Byte(), ByRef k As Byte()) As Boolean
                                     k = Key
                                     Return seed(0) = &HA1
                                 End Function, False, New ProgressBar()))
        ' The worker reports through the message loop of the thread that started it.
        Dim until = DateTime.Now.AddSeconds(10)
        While Not done.WaitOne(10) AndAlso DateTime.Now < until
            Application.DoEvents()
        End While
        Assert.Equal(CCP_Flasher.WorkerError.NONE, result)
        Unlock(ccp)
        Assert.Equal(image.Skip(&H100), Upload(ccp, &H100UI, &H12))
        Close(hw, node)
    End Sub

    <Fact>
    Public Sub RefusalsTimeOut()
        Dim hw As CAN_HW = Nothing
        Dim node = CcpEcu.Start(Ecu)
        Dim ccp = Open(hw)
        ' No ECU has this station address: no reply, CONNECT times out.
        Assert.False(ccp.CONNECT(&H5555US, 50))
        ' The ECU answers "access denied" before UNLOCK; an error reply is never taken as the answer.
        Assert.True(ccp.CONNECT(&H1234US, 50))
        Assert.True(ccp.SET_MTA(&H8000UI))
        Assert.False(ccp.UPLOAD(4))
        ' A wrong key leaves the ECU locked.
        Assert.True(ccp.GET_SEED(CCP.PrivilegeLevel.PL_CAL))
        Assert.True(ccp.UNLOCK(New Byte() {0, 0, 0, 0, 0, 0}))
        Assert.Equal(0, ccp.ReceivedMsg.Message.DATA(3))
        Close(hw, node)
    End Sub

    <Fact>
    Public Sub LoggerListsFramesButExcludedIds()
        Dim hw As CAN_HW = Nothing
        Dim node = CcpEcu.Start(Ecu)
        Dim ccp = Open(hw)
        Dim logger As New CAN_Logger()
        logger.Set_CCP(ccp)
        ccp.ExcludedIds.Add(&H7E1UI)
        Unlock(ccp)
        logger.Show()
        Dim list = CType(logger.Controls.Find("ListBoxCcpMessages", True)(0), ListBox)
        Dim until = DateTime.Now.AddSeconds(3)
        While list.Items.Count < 3 AndAlso DateTime.Now < until
            Application.DoEvents()
            Thread.Sleep(10)
        End While
        Dim lines = list.Items.Cast(Of String)().ToList()
        Assert.Equal(3, lines.Count)
        Assert.All(lines, Sub(l) Assert.Contains("dir= TX id= 2016 data=", l))
        Assert.StartsWith("Counter=      0 ", lines(0))
        logger.Close()
        Close(hw, node)
    End Sub
End Class
