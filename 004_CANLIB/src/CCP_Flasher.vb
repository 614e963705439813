' Flashes a byte image into a device over CCP on a BackgroundWorker thread. Start hands a
' WorkerParams to DoFlash. DoFlash loads CRO/DTO onto the shared CCP object, connects, and
' optionally runs seed-and-key unlock through the caller's key callback. Then, for each memory
' block, it sets the MTA, clears the block and programs it in chunks of up to six bytes. Progress
' goes to the optional ProgressBar and the final WorkerError to the done callback, through the
' worker's progress and completion events. Cancel only raises a flag that DoFlash polls between
' steps.
Imports System.ComponentModel
Imports System.Windows.Forms

Public Class CCP_Flasher
    ''' <summary>
    ''' Outcome passed to the done callback: NONE is success, and each other value names the step at
    ''' which DoFlash stopped.
    ''' </summary>
    Public Enum WorkerError
        NONE
        CANCELLED
        ACCESS_DENIED
        COMPUTE_KEY_ERROR
        CMD_CONNECT_ERROR
        CMD_SET_MTA_ERROR
        CMD_CLEAR_MEMORY_ERROR
        CMD_PROGRAM_ERROR
        CMD_PROGRAM_6_ERROR
        CMD_GET_SEED_ERROR
        CMD_UNLOCK_ERROR
    End Enum

    ''' <summary>
    ''' The CCP object is shared with the caller and gets its CRO/DTO overwritten by each run.
    ''' lsb_first is forwarded to SET_MTA and CLEAR_MEMORY. The progress bar may be Nothing, in
    ''' which case progress is computed but not shown.
    ''' </summary>
    Public Sub New(ByVal p_ccp As CCP, ByVal p_done_callback As DoneCallback, ByVal p_compute_key_callback As ComputeKeyCallback, ByVal lsb_first As Boolean, Optional ByVal p_progess_bar As ProgressBar = Nothing)
        _worker.WorkerReportsProgress = True
        _worker.WorkerSupportsCancellation = True
        _ccp = p_ccp
        _done_callback = p_done_callback
        _compute_key_callback = p_compute_key_callback
        _lsb_first = lsb_first
        _progress_bar = p_progess_bar
    End Sub

    ''' <summary>
    ''' Returns False without starting when a run is already in progress; otherwise it resets the
    ''' bar to 0 and queues DoFlash with p on the worker thread.
    ''' </summary>
    Public Function Start(ByVal p As WorkerParams) As Boolean
        If _worker.IsBusy Then
            Return False
        End If
        If _progress_bar IsNot Nothing Then
            _progress_bar.Value = 0
        End If
        _worker.RunWorkerAsync(p)
        Return True
    End Function

    ''' <summary>
    ''' Only requests cancellation. DoFlash notices it at its next check (after connect, after
    ''' unlock, after set MTA, after clear, and after each chunk attempt), and the done callback
    ''' then receives CANCELLED.
    ''' </summary>
    Public Sub Cancel()
        If _worker.IsBusy Then
            If Not _worker.CancellationPending Then
                _worker.CancelAsync()
            End If
        End If
    End Sub
#Region "WORKER PARAMETER"
    ''' <summary>
    ''' Inputs for one flash run: the image, indexed by absolute target address, the blocks to
    ''' write, and the station/CRO/DTO values. The single-range constructors add one block to the
    ''' map created by the field initializer; the map constructors replace that map.
    ''' </summary>
    Public Class WorkerParams
        Public FlashImage() As Byte
        Public MyMemoryMap As New MemoryMap
        Public MyDeviceInfo As New DeviceInfo

        Public Sub New(ByVal p_flash_image() As Byte, ByVal p_start_address As UInt32, ByVal p_stop_address As UInt32, ByVal p_device_info As DeviceInfo)
            FlashImage = p_flash_image
            MyMemoryMap.Add(New MemoryBlock(p_start_address, p_stop_address))
            MyDeviceInfo = p_device_info
        End Sub
        Public Sub New(ByVal p_flash_image() As Byte, ByVal p_start_address As UInt32, ByVal p_stop_address As UInt32, ByVal p_cro As UInt16, ByVal p_dto As UInt16, ByVal p_boot_station_id As UInt16, ByVal p_app_station_id As UInt16)
            FlashImage = p_flash_image
            MyMemoryMap.Add(New MemoryBlock(p_start_address, p_stop_address))
            MyDeviceInfo = New DeviceInfo(p_cro, p_dto, p_boot_station_id, p_app_station_id)
        End Sub
        Public Sub New(ByVal p_flash_image() As Byte, ByVal p_memory_map As MemoryMap, ByVal p_device_info As DeviceInfo)
            FlashImage = p_flash_image
            MyMemoryMap = p_memory_map
            MyDeviceInfo = p_device_info
        End Sub
        Public Sub New(ByVal p_flash_image() As Byte, ByVal p_memory_map As MemoryMap, ByVal p_cro As UInt16, ByVal p_dto As UInt16, ByVal p_boot_station_id As UInt16, ByVal p_app_station_id As UInt16)
            FlashImage = p_flash_image
            MyMemoryMap = p_memory_map
            MyDeviceInfo = New DeviceInfo(p_cro, p_dto, p_boot_station_id, p_app_station_id)
        End Sub
    End Class
#End Region

    Public Delegate Sub DoneCallback(ByVal p0 As WorkerError)
    ''' <summary>
    ''' Receives the four seed bytes and a six-byte key array preset to zero to fill in; returning
    ''' False aborts the run with COMPUTE_KEY_ERROR.
    ''' </summary>
    Public Delegate Function ComputeKeyCallback(ByVal p0() As Byte, ByRef p1() As Byte) As Boolean

#Region "PRIVATE VARIABLE"
    ''' <summary>
    ''' WithEvents lets the Handles clauses below bind DoWork, ProgressChanged and
    ''' RunWorkerCompleted to this instance.
    ''' </summary>
    Private WithEvents _worker As New BackgroundWorker
    Private _ccp As CCP
    Private _done_callback As DoneCallback
    Private _compute_key_callback As ComputeKeyCallback
    Private _lsb_first As Boolean
    Private _progress_bar As ProgressBar
#End Region

#Region "PRIVATE FUNCTION"
    ''' <summary>
    ''' Runs on the worker thread. The WorkerError stored in e.Result is what RunWorkerCompleted
    ''' later passes to the done callback.
    ''' </summary>
    Private Sub Dowork(ByVal sender As Object, ByVal e As DoWorkEventArgs) Handles _worker.DoWork
        e.Result = DoFlash(CType(e.Argument, WorkerParams))
    End Sub
    Private Function DoFlash(ByVal p As WorkerParams) As WorkerError
        Dim retry As Byte = 0
        Dim success As Boolean = False
        ' Loaded onto the CCP object before any command is sent in this run.
        _ccp.CRO = p.MyDeviceInfo.CRO
        _ccp.DTO = p.MyDeviceInfo.DTO

        'connect
        retry = 10
        success = False
        ' Each round tries the application station, then the boot station, so a device answering
        ' at either is reached. Ten failed rounds leave retry at 0, which the check below reads as
        ' failure.
        While (retry > 0) And (success = False)
            If _ccp.CONNECT(p.MyDeviceInfo.AppStationId, 100) Then
                success = True
            ElseIf _ccp.CONNECT(p.MyDeviceInfo.BootStationId, 100) Then
                success = True
            Else
                retry -= 1
            End If
        End While

        If (retry = 0) Then
            Return WorkerError.CMD_CONNECT_ERROR
        End If

        If (_worker.CancellationPending = True) Then
            Return WorkerError.CANCELLED
        End If

        'get seed dan unlock
        If _compute_key_callback IsNot Nothing Then
            retry = 10
            success = False
            While (retry > 0) And (success = False)
                If _ccp.GET_SEED(CCP.PrivilegeLevel.UNLOCK) Then
                    success = True
                Else
                    retry -= 1
                End If
            End While

            If (retry = 0) Then
                Return WorkerError.CMD_GET_SEED_ERROR
            End If

            ' A non-zero byte 3 in the GET_SEED reply leads to unlocking, with bytes 4 to 7 copied
            ' as the seed; when that byte is zero the unlock exchange is skipped.
            If (_ccp.ReceivedMsg.Message.DATA(3) <> 0) Then
                Dim seed(3) As Byte
                For i As Integer = 0 To 3 Step 1
                    seed(i) = _ccp.ReceivedMsg.Message.DATA(4 + i)
                Next
                Dim key(5) As Byte
                For i As Integer = 0 To 5 Step 1
                    key(i) = 0
                Next

                If _compute_key_callback IsNot Nothing Then
                    If _compute_key_callback(seed, key) = False Then
                        Return WorkerError.COMPUTE_KEY_ERROR
                    End If
                End If

                retry = 10
                success = False
                While (retry > 0) And (success = False)
                    If _ccp.UNLOCK(key) Then
                        success = True
                    Else
                        retry -= 1
                    End If
                End While

                If (retry = 0) Then
                    Return WorkerError.CMD_UNLOCK_ERROR
                End If

                ' Byte 3 of the UNLOCK reply is checked again; zero here ends the run as
                ' ACCESS_DENIED.
                If (_ccp.ReceivedMsg.Message.DATA(3) = 0) Then
                    Return WorkerError.ACCESS_DENIED
                End If
            End If
            If (_worker.CancellationPending = True) Then
                Return WorkerError.CANCELLED
            End If
        End If

        ' Sum of all block sizes, used as the denominator of the progress percentage. For example,
        ' blocks 0x1000-0x1FFF and 0x8000-0x80FF give 4096 + 256 = 4352.
        Dim total_bytes_programmed As UInt64 = 0
        Dim total_bytes_flashed As UInt64 = 0
        For Each x As MemoryBlock In p.MyMemoryMap
            total_bytes_flashed += x.Size()
        Next
        For Each x As MemoryBlock In p.MyMemoryMap

            'set mta
            retry = 10
            success = False
            While (retry > 0) And (success = False)
                ' Positions the target's memory transfer address at the block start; the clear and
                ' program commands that follow act from there.
                If _ccp.SET_MTA(x.StartAddress, _lsb_first) Then
                    success = True
                Else
                    retry -= 1
                End If
            End While
            If retry = 0 Then
                Return WorkerError.CMD_SET_MTA_ERROR
            End If
            If (_worker.CancellationPending = True) Then
                Return WorkerError.CANCELLED
            End If

            'clear memory
            retry = 10
            success = False
            While (retry > 0) And (success = False)
                ' Erases Size() bytes starting at the MTA; the mode argument is passed through
                ' unchanged.
                If _ccp.CLEAR_MEMORY(x.Size(), 256 Or CCP.ProgrammingMode.NON_SYNCHRONOUS_MODE, _lsb_first) Then
                    success = True
                Else
                    retry -= 1
                End If
            End While
            If (retry = 0) Then
                Return WorkerError.CMD_CLEAR_MEMORY_ERROR
            End If
            If (_worker.CancellationPending = True) Then
                Return WorkerError.CANCELLED
            End If

            'program
            Dim byte_to_program As Byte = 6
            ' Chunks are at most six bytes. For block 0x1000-0x100A (11 bytes), the loop sends 6
            ' bytes with PROGRAM_6 at 0x1000, then the remaining 5 with PROGRAM at 0x1006, after
            ' which y is 0x100B and the loop ends.
            Dim data_buf(byte_to_program - 1) As Byte
            Dim block_counter As Integer = 0
            Dim y As UInt32 = x.StartAddress
            Do While (y <= x.StopAddress)
                ' Bytes left in the block, counting y itself; only the last chunk of a block can
                ' be shorter than six.
                Dim byte_counter As Int64 = (x.StopAddress - y) + 1
                If byte_counter >= byte_to_program Then
                    byte_counter = byte_to_program
                    For i As Int64 = 0 To byte_counter - 1 Step 1
                        ' The image is indexed by target address, so addresses past its end are
                        ' programmed as zero.
                        If (y + i) >= p.FlashImage.Length Then
                            data_buf(i) = 0
                        Else
                            data_buf(i) = p.FlashImage((y + i))
                        End If
                    Next
                    ' On failure y is not advanced: the MTA is set back to y and the same chunk is
                    ' resent. retry is shared by these attempts and reset to 10 only after a
                    ' success, so a block starts with whatever count the clear-memory loop left.
                    If _ccp.PROGRAM_6(data_buf, byte_counter) = False Then
                        ' Checked before the decrement because retry is a Byte and would wrap
                        ' below zero.
                        If retry = 0 Then
                            Return WorkerError.CMD_PROGRAM_6_ERROR
                        End If
                        retry -= 1
                        success = False
                        While (retry > 0) And (success = False)
                            If _ccp.SET_MTA(y, _lsb_first) Then
                                success = True
                            Else
                                retry -= 1
                            End If
                        End While
                        If retry = 0 Then
                            Return WorkerError.CMD_SET_MTA_ERROR
                        End If
                    Else
                        total_bytes_programmed += byte_counter
                        ' A success restores the full retry budget for the next chunk.
                        retry = 10
                        ' block_counter climbs from 0 to &H59 over successful chunks, so progress
                        ' is reported on every 90th one. For example, after 540 of 4352 bytes, 540
                        ' / 4352 * 100 = 12.4, which rounds to 12.
                        If block_counter >= &H59 Then
                            _worker.ReportProgress(CInt(Math.Round(total_bytes_programmed / total_bytes_flashed * 100)))
                            block_counter = 0
                        Else
                            block_counter += 1
                        End If
                        y += byte_counter
                    End If
                Else
                    For i As Int64 = 0 To byte_counter - 1 Step 1
                        If (y + i) >= p.FlashImage.Length Then
                            data_buf(i) = 0
                        Else
                            data_buf(i) = p.FlashImage((y + i))
                        End If
                    Next
                    ' Same retry and progress handling as the six-byte branch, but the shorter
                    ' tail chunk goes through PROGRAM with its real length.
                    If _ccp.PROGRAM(data_buf, byte_counter) = False Then
                        If retry = 0 Then
                            Return WorkerError.CMD_PROGRAM_ERROR
                        End If
                        retry -= 1
                        success = False
                        While (retry > 0) And (success = False)
                            If _ccp.SET_MTA(y, _lsb_first) Then
                                success = True
                            Else
                                retry -= 1
                            End If
                        End While
                        If retry = 0 Then
                            Return WorkerError.CMD_SET_MTA_ERROR
                        End If
                    Else
                        total_bytes_programmed += byte_counter
                        retry = 10
                        If block_counter >= &H59 Then
                            _worker.ReportProgress(CInt(Math.Round(total_bytes_programmed / total_bytes_flashed * 100)))
                            block_counter = 0
                        Else
                            block_counter += 1
                        End If
                        y += byte_counter
                    End If
                End If
                If (_worker.CancellationPending = True) Then
                    Return WorkerError.CANCELLED
                End If
            Loop
        Next
        ' Reached only after every block is written; an empty map skips the loop and still reports
        ' 100.
        _worker.ReportProgress(100)
        ' A zero-length PROGRAM followed by DISCONNECT from the boot station ends the session;
        ' neither result changes the NONE returned.
        _ccp.PROGRAM(New Byte() {}, 0)
        _ccp.DISCONNECT(p.MyDeviceInfo.BootStationId, 100)
        Return WorkerError.NONE
    End Function

    ''' <summary>
    ''' Raised through the worker's synchronization context, so when Start is called from the UI
    ''' thread the bar is updated on that thread.
    ''' </summary>
    Private Sub _worker_ProgressChanged(ByVal sender As Object, ByVal e As ProgressChangedEventArgs) Handles _worker.ProgressChanged
        If _progress_bar IsNot Nothing Then
            _progress_bar.Value = e.ProgressPercentage
        End If
    End Sub

    ''' <summary>
    ''' e.Result holds the WorkerError from DoFlash and is converted back to it for the callback.
    ''' </summary>
    Private Sub _worker_RunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs) Handles _worker.RunWorkerCompleted
        If _done_callback IsNot Nothing Then
            _done_callback(e.Result)
        End If
    End Sub
#End Region

End Class
