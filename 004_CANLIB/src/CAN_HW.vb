' Wraps one PCAN-Basic channel in a Windows form. Combo boxes hold the channel, baud rate,
' hardware type, I/O port and interrupt settings, and the channel and baud-rate change handlers
' copy the selection into fields. Connect reads those fields to initialize the channel and
' optionally reset it. Write then sends frames on that handle, and CCP_start builds a CCP object
' on the same handle, which CCP_flash passes to a flasher. The connected flag sets the order of
' calls: the baud rate can change only while disconnected, CCP start and stop work only while
' connected, and Disconnect stops CCP before it releases the channel.
Imports System.Text
Imports System.Runtime.InteropServices
Imports CAN_LIB.Peak.Can.Basic
Imports TPCANHandle = System.Byte

''' <summary>
''' Form whose constructor fills all selection lists, so a channel and baud rate are already chosen
''' before Connect can be called.
''' </summary>
Public Class CAN_HW
    ''' <summary>
    ''' Pairs a display string with the PCAN baud-rate register value that Initialize receives.
    ''' </summary>
    Public Class CanBaudRate
        Public Text As String
        Public PCAN_Register As TPCANBaudrate
        Public Sub New(ByVal p_text As String, _
                       ByVal p_pcan_register As TPCANBaudrate)
            Text = p_text
            PCAN_Register = p_pcan_register
        End Sub
    End Class

    ''' <summary>
    ''' Combo-box indexes map one-to-one onto list positions, so the order of the Add calls here
    ''' fixes which index means which rate.
    ''' </summary>
    Public Class CanBaudRateCollection
        Inherits List(Of CanBaudRate)

        Public Sub New()
            MyBase.New()
            Add(New CanBaudRate("1 Mbit/s", TPCANBaudrate.PCAN_BAUD_1M))
            Add(New CanBaudRate("800 kbit/s", TPCANBaudrate.PCAN_BAUD_800K))
            Add(New CanBaudRate("500 kbit/s", TPCANBaudrate.PCAN_BAUD_500K))
            Add(New CanBaudRate("250 kbit/s", TPCANBaudrate.PCAN_BAUD_250K))
            Add(New CanBaudRate("125 kbit/s", TPCANBaudrate.PCAN_BAUD_125K))
            Add(New CanBaudRate("100 kbit/s", TPCANBaudrate.PCAN_BAUD_100K))
            Add(New CanBaudRate("95,238 kbit/s", TPCANBaudrate.PCAN_BAUD_95K))
            Add(New CanBaudRate("83,333 kbit/s", TPCANBaudrate.PCAN_BAUD_83K))
            Add(New CanBaudRate("50 kbit/s", TPCANBaudrate.PCAN_BAUD_50K))
            Add(New CanBaudRate("47,619 kbit/s", TPCANBaudrate.PCAN_BAUD_47K))
            Add(New CanBaudRate("33,333 kbit/s", TPCANBaudrate.PCAN_BAUD_33K))
            Add(New CanBaudRate("20 kbit/s", TPCANBaudrate.PCAN_BAUD_20K))
            Add(New CanBaudRate("10 kbit/s", TPCANBaudrate.PCAN_BAUD_10K))
            Add(New CanBaudRate("5 kbit/s", TPCANBaudrate.PCAN_BAUD_5K))
            Add(New CanBaudRate("38,4 kbit/s", TPCANBaudrate.PCAN_BAUD_38K4))
            Add(New CanBaudRate("57,6 kbit/s", TPCANBaudrate.PCAN_BAUD_57K6))
        End Sub

        ''' <summary>
        ''' Adds items in list order, which keeps each combo index equal to the collection index
        ''' used by GetIndex and GetBaudrate.
        ''' </summary>
        Public Sub FillComboBox(ByVal p_combo As ComboBox)
            Dim cbr As CanBaudRate
            p_combo.Items.Clear()
            For Each cbr In Me
                p_combo.Items.Add(cbr.Text)
            Next
        End Sub

        ''' <summary>
        ''' Linear search for the first entry with the register value. For example, PCAN_BAUD_500K
        ''' returns 2 and a value not in the list returns -1, which SetBaudrate then uses to clear
        ''' the combo selection.
        ''' </summary>
        Public Function GetIndex(ByVal p_pcan_register As TPCANBaudrate) As Integer
            Dim i, j As Integer
            i = 0
            j = Count - 1
            Dim cbr As CanBaudRate
            Do While i <= j
                cbr = Item(i)
                If cbr.PCAN_Register = p_pcan_register Then
                    Return i
                End If
                i += 1
            Loop
            Return -1
        End Function

        Public Function GetBaudrate(ByVal p_index As Integer) As TPCANBaudrate
            ' Any index outside 0..Count-1, such as the -1 of an empty selection, yields register
            ' value 0 rather than throwing.
            If (p_index >= 0 And p_index < Count) = False Then
                Return 0
            End If
            Return Item(p_index).PCAN_Register
        End Function
    End Class

    Public Enum ConnectError
        NO_ERROR = 0
        PCAN_NOT_FOUND = 1
        PCAN_ERROR = 2
    End Enum

    ''' <summary>
    ''' Created by CCP_start and disposed by CCP_stop; stays Nothing until CCP_start succeeds, which
    ''' CCP_flash checks.
    ''' </summary>
    Private m_ccp As CCP

    Public ReadOnly Property CCP() As CCP
        Get
            Return m_ccp
        End Get
    End Property

    ''' <summary>
    ''' Set only by a fully successful Connect and cleared by Disconnect; it guards SetBaudrate,
    ''' Connect, Disconnect and the CCP methods.
    ''' </summary>
    Private m_bIsConnected As Boolean = False
    Private m_baudrateCollection As New CanBaudRateCollection()

    ''' <summary>
    ''' Written by cbbChannel_SelectedIndexChanged from the channel text, then shared by Connect,
    ''' Write, Disconnect and the CCP object.
    ''' </summary>
    Private m_pcanHandle As TPCANHandle
    ''' <summary>
    ''' Kept in step with the baud-rate combo by its change handler; only read at Initialize time.
    ''' </summary>
    Private m_baudrate As TPCANBaudrate
    Private m_hwType As TPCANType
    Private m_allHandles As TPCANHandle()

    Public Sub New()
        InitializeComponent()
        ' The handle table must exist before InitializeBasicComponents, because filling the
        ' channel list walks it.
        InitializePcan()
    End Sub

    Private Sub InitializePcan()
        ' The USB channels are the only ones this form connects to (see Connect).
        m_allHandles = New TPCANHandle() {PCANBasic.PCAN_USBBUS1, PCANBasic.PCAN_USBBUS2, PCANBasic.PCAN_USBBUS3, PCANBasic.PCAN_USBBUS4, _
                                          PCANBasic.PCAN_USBBUS5, PCANBasic.PCAN_USBBUS6, PCANBasic.PCAN_USBBUS7, PCANBasic.PCAN_USBBUS8}
        InitializeBasicComponents()
    End Sub

    ''' <summary>
    ''' Returns False while connected because the rate only takes effect in Initialize. Otherwise
    ''' setting SelectedIndex fires the change handler, which updates m_baudrate.
    ''' </summary>
    Public Function SetBaudrate(ByVal p_register As TPCANBaudrate) As Boolean
        If m_bIsConnected = True Then
            Return False
        End If
        cbbBaudrates.SelectedIndex = m_baudrateCollection.GetIndex(p_register)
        Return True
    End Function

    ''' <summary>
    ''' Same as the register overload but takes a combo index directly; an out-of-range index is
    ''' passed straight to the combo box.
    ''' </summary>
    Public Function SetBaudrate(ByVal index As Integer) As Boolean
        If m_bIsConnected = True Then
            Return False
        End If
        cbbBaudrates.SelectedIndex = index
        Return True
    End Function

    Private Sub cbbChannel_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbbChannel.SelectedIndexChanged
        Dim strstr As String
        strstr = cbbChannel.Text
        ' The channel is coded as two hex digits after the "x"
        '
        strstr = strstr.Substring(strstr.IndexOf("x"c) + 1, 2)
        ' Depends on the "(0xNN)" tail written by FormatChannelName: for text ending "(0x51)" the
        ' two characters after the first "x" are "51", giving handle &H51.
        m_pcanHandle = Convert.ToByte(strstr, 16)
    End Sub

    Private Sub FillChannelsComboBox()
        ' We remove all its items
        ' 
        cbbChannel.Items.Clear()

        Dim tmp As UInt32
        Try
            ' We begin with standard PCAN-Devices
            '
            For i As Integer = 0 To m_allHandles.Length - 1
                ' Include all no-Plug&Play Handles
                '
                If (m_allHandles(i) <= PCANBasic.PCAN_DNGBRD) Then

                    ' We add this handle to the ComboBox
                    '
                    cbbChannel.Items.Add(FormatChannelName(m_allHandles(i)))
                Else
                    ' Plug-and-play handles are listed only when the driver answers the condition
                    ' query successfully and reports the value 1; a failed query silently skips
                    ' the handle.
                    Dim res = PCANBasic.GetValue(m_allHandles(i), TPCANParameter.PCAN_CHANNEL_CONDITION, tmp, CUInt(Marshal.SizeOf(tmp)))
                    If res = TPCANStatus.PCAN_ERROR_OK Then
                        If CULng(tmp) = 1 Then
                            cbbChannel.Items.Add(FormatChannelName(m_allHandles(i)))
                        End If
                    End If
                End If
            Next
            ' Picks the last listed channel. With no channels the index becomes -1, and then
            ' m_pcanHandle keeps its previous value.
            cbbChannel.SelectedIndex = cbbChannel.Items.Count - 1
        Catch ex As DllNotFoundException
            MsgBox("Unable to find the library: PCANBasic.dll !", MsgBoxStyle.Exclamation, "Error!")
            ' Without the native library no PCAN call can work, so the whole process ends with
            ' exit code -1.
            Environment.Exit(-1)
        End Try
    End Sub

    Private Sub InitializeBasicComponents()
        ' The available PCAN-Channels are determined
        '
        FillChannelsComboBox()

        ' List of Baudrates is initialized
        '
        m_baudrateCollection.FillComboBox(cbbBaudrates)

        ' Select a default baudrate
        cbbBaudrates.SelectedIndex = 2

        cbbHwType.SelectedIndex = 0
        cbbInterrupt.SelectedIndex = 0
        cbbIO.SelectedIndex = 0
    End Sub

    Private Sub cbbBaudrates_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbbBaudrates.SelectedIndexChanged
        m_baudrate = m_baudrateCollection.GetBaudrate(cbbBaudrates.SelectedIndex)
    End Sub

    Private Function FormatChannelName(ByVal handle As TPCANHandle) As String
        Dim devDevice As TPCANDevice
        Dim chanNum As Byte

        ' Gets the owner device and channel for a 
        ' PCAN-Basic handle
        devDevice = handle >> 4
        ' The high nibble is the device and the low nibble the channel. For example, handle &H51
        ' splits into device 5 and channel 1 and is shown with the tail "(0x51)", which the
        ' channel handler parses back.
        chanNum = handle And &HF

        ' Formates the String representation according a 
        ' given Handle (Adapter and Channel)
        Return String.Format("{0}:{1} (0x{2,2:X})", devDevice, chanNum, handle)
    End Function

    Private Function GetFormatedError(ByVal [error] As TPCANStatus) As String
        Dim strTemp As New StringBuilder(256)
        Dim result As String

        ' Asks the library for a text in language 0. If that fails, the raw status is shown in hex
        ' so the caller always gets a non-empty message.
        If PCANBasic.GetErrorText([error], 0, strTemp) = TPCANStatus.PCAN_ERROR_OK Then
            result = strTemp.ToString()
        Else
            result = String.Format("Error 0x{0:X}", [error])
        End If
        Return result
    End Function

    Private Sub SetConnectionStatus(ByVal bConnected As Boolean)
        ' Exactly one of Init and Release is enabled, matching the connected state.
        btnInit.Enabled = (bConnected = False)
        btnRelease.Enabled = bConnected
    End Sub

    Private Sub ProcessTools()

    End Sub

    Private Sub btnInit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInit.Click
        Dim value As String = ""
        ' The error text and status are discarded here; the button only triggers a connect with
        ' hardware reset.
        Connect(value, True)
    End Sub

    Private Sub btnRelease_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRelease.Click
        Disconnect()
    End Sub

    Private Sub Form_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Public Function Connect(ByRef error_msg As String, Optional ByVal reset_hw As Boolean = True) As ConnectError
        error_msg = ""

        If m_bIsConnected = True Then
            ' A second Connect returns success without re-initializing, so baud-rate or channel
            ' changes are not applied until Disconnect.
            Return ConnectError.NO_ERROR
        End If

        ' Connect the selected PCAN-Basic Channel using the chosen parameters
        '
        Dim iIndex As Integer = cbbChannel.SelectedIndex
        If iIndex >= 0 Then
            ' Channels whose display text lacks "USB" are refused before any driver call. With no
            ' selection the check is skipped and the current m_pcanHandle is used.
            If Not cbbChannel.Items(iIndex).ToString().Contains("USB") Then
                Return ConnectError.PCAN_NOT_FOUND
            End If
        End If
        ' The IO-address text "100 (0x00000100)" is parsed from its first word as hex, the
        ' interrupt text "9 (&H9)" from the value in brackets.
        Dim res As TPCANStatus = PCANBasic.Initialize(m_pcanHandle, _
                                                      m_baudrate, _
                                                      m_hwType, _
                                                      Convert.ToUInt32(cbbIO.Text.Split(" "c)(0), 16), _
                                                      CUShort(Val(cbbInterrupt.Text.Substring(cbbInterrupt.Text.IndexOf("("c) + 1))))

        ' On failure the flag and buttons stay disconnected and error_msg carries the driver text.
        If res <> TPCANStatus.PCAN_ERROR_OK Then
            error_msg = GetFormatedError(res)
            Return ConnectError.PCAN_ERROR
        End If
        ' When reset_hw is False, messages already pending in the channel are kept.
        If reset_hw = True Then
            ' Clears the pending messages of the selected PCAN Basic channel
            res = PCANBasic.Reset(m_pcanHandle)
            If res <> TPCANStatus.PCAN_ERROR_OK Then
                error_msg = GetFormatedError(res)
                Return ConnectError.PCAN_ERROR
            End If
        End If
        SetConnectionStatus(True)
        m_bIsConnected = True
        Return ConnectError.NO_ERROR
    End Function

    Public Function Disconnect() As Boolean
        If m_bIsConnected = False Then
            Return False
        End If

        ' Must run before the flag is cleared, since CCP_stop does nothing once m_bIsConnected is
        ' False.
        CCP_stop()

        ' Disconnects the selected PCAN-Basic Channel
        '
        Dim res As TPCANStatus = PCANBasic.Uninitialize(m_pcanHandle)

        ' The form returns to the disconnected state whatever status Uninitialize returned.
        SetConnectionStatus(False)
        m_bIsConnected = False
        Return True
    End Function

    Public Function Write(ByVal id As UInt16, _
                          ByVal len As Byte, _
                          ByVal extended As Boolean, _
                          ByVal remote As Boolean, _
                          ByVal b As Byte()) As TPCANStatus
        Dim newMsg As New TPCANMsg
        ' PCAN frames carry at most 8 data bytes. With len above 8, or b shorter than len, the
        ' copy loop throws IndexOutOfRangeException.
        Dim data(7) As Byte
        newMsg.DATA = data
        newMsg.ID = id
        newMsg.LEN = len

        newMsg.MSGTYPE = IIf(extended, TPCANMessageType.PCAN_MESSAGE_EXTENDED, TPCANMessageType.PCAN_MESSAGE_STANDARD)

        If remote Then
            ' Remote frames carry no payload, so b is not read, but LEN is still sent as the
            ' requested length.
            newMsg.MSGTYPE = newMsg.MSGTYPE Or TPCANMessageType.PCAN_MESSAGE_RTR
        Else
            For i As Integer = 0 To newMsg.LEN - 1
                newMsg.DATA(i) = b(i)
            Next
        End If

        Dim res As TPCANStatus

        ' The driver status goes back unchanged; nothing checks that the channel is connected
        ' first.
        res = PCANBasic.Write(m_pcanHandle, newMsg)

        Return res

    End Function

    Public Function CCP_start() As Boolean
        If m_bIsConnected = False Then
            Return False
        End If
        ' Disposes any earlier CCP instance before replacing it, so only one instance is live per
        ' connection.
        CCP_stop()
        m_ccp = New CCP(m_pcanHandle)
        Return True
    End Function

    Public Function CCP_stop() As Boolean
        If m_bIsConnected = False Then
            Return False
        End If
        If m_ccp IsNot Nothing Then
            m_ccp.Dispose()
        End If
        Return True
    End Function

    Public Function CCP_flash(ByVal p As CCP_Flasher.WorkerParams, _
                              ByVal p_done_callback As CCP_Flasher.DoneCallback, _
                              ByVal p_compute_key_callback As CCP_Flasher.ComputeKeyCallback, _
                              ByVal lsb_first As Boolean, _
                              ByVal p_progress_bar As Object) As Boolean
        If m_ccp Is Nothing Then
            Return False
        End If
        ' The object argument must be a ProgressBar or Nothing, otherwise CType throws. The result
        ' is whatever the flasher's Start returns.
        Return (New CCP_Flasher(m_ccp, p_done_callback, p_compute_key_callback, lsb_first, CType(p_progress_bar, ProgressBar)).Start(p))
    End Function

End Class
