''' <summary>
''' Validates reply frames received from a device and extracts their payload. A frame is a length
''' byte, a command byte, that many payload bytes and a two-byte check trailer, so a whole frame is
''' the length plus LEN_OVERHEAD. Bytes are either queued one at a time with RxAdd after RxReset
''' sets the expected count, then checked with CheckBoot or CheckApp into the shared data_buf, or
''' parsed in place from a larger buffer with CheckAppBuffer. Outcome codes are kept in ret_code for
''' ReturnCode.
''' </summary>
Public Class EVSABEX_MessageChecker

	Public Const LEN_OVERHEAD As Integer = 4

	Public Const LEN_HEADER As Integer = 2

	Public Const LEN_CRC As Integer = 2

	Private bytes_to_rx As Byte = 0

	Private ret_code As Integer = -1

	''' <summary>
	''' Holds 27 payload bytes; a longer payload is rejected rather than copied, and a shorter one
	''' leaves earlier trailing bytes in place.
	''' </summary>
	Private data_buf(26) As Byte

	Private rx_que As New List(Of Byte)

	Private app_checksum_type As EVSABEX_ChecksumType

	Public Sub New(ByVal app_checksum_type As EVSABEX_ChecksumType)

		Me.app_checksum_type = app_checksum_type

	End Sub

	ReadOnly Property RxError() As Boolean

		Get

			If rx_que.Count < 2 Then

				Return False

			End If

			' Bit 7 of the command byte flags a device-side error reply.
			If (rx_que(1) And &H80) = &H0 Then

				Return False

			End If

			Return True

		End Get

	End Property

	Public Sub RxReset(ByVal bytes_to_rx As Byte)

		Me.bytes_to_rx = bytes_to_rx

		rx_que.Clear()

		' -1 marks that no frame has been checked since the reset.
		ret_code = -1

	End Sub

	Public Sub ResetBytesToRx()

		bytes_to_rx = 0

	End Sub

	Public Sub ChangeBytesToRx(ByVal n As Byte)

		bytes_to_rx = n

	End Sub

	ReadOnly Property BytesToRx() As Byte

		Get

			Return bytes_to_rx

		End Get

	End Property

	Public Sub RxAdd(ByVal b As Byte)

		rx_que.Add(b)

	End Sub

	ReadOnly Property Rx() As Byte()

		Get

			Return rx_que.ToArray()

		End Get

	End Property

	ReadOnly Property RxCount() As Integer

		Get

			Return rx_que.Count

		End Get

	End Property

	ReadOnly Property RxComplete() As Boolean

		Get

			' Only an exact match counts, so bytes past the expected count also leave this False.
			If RxCount <> BytesToRx Then

				Return False

			End If

			Return True

		End Get

	End Property

	ReadOnly Property RxData() As Byte()

		Get

			Return data_buf

		End Get

	End Property

	ReadOnly Property ReturnCode() As Integer

		Get

			Return ret_code

		End Get

	End Property

	''' <summary>
	''' Returns True despite the name: CheckBoot and CheckApp return True on every path and report
	''' the outcome, success included, only through ReturnCode.
	''' </summary>
	Private Function Fail(ByVal ret_code As Integer) As Boolean

		Me.ret_code = ret_code

		Return True

	End Function

	Private Function Success() As Boolean

		ret_code = 0

		Return True

	End Function

	Private Function CompleteFail(ByVal ret_code As Integer) As Boolean

		Me.ret_code = ret_code

		Return False

	End Function

	Function CheckBoot(ByVal cmd_name As Byte) As Boolean

		' For a 7-byte frame the length byte must be 3; the check covers the first 5 bytes and
		' bytes 2 to 4 become the payload.
		If rx_que.Item(0) = RxCount - LEN_OVERHEAD Then

			If rx_que.Item(1) = cmd_name Then

				If Not New CommonLib.Checksum.CRC_16_CCITT().CheckBuffer(rx_que.ToArray(), RxCount - LEN_CRC, 0, False) Then

					Return Fail(max_RETVAL_CRC_FAIL)

				End If

				Select Case cmd_name

					Case 31 To 36

						If rx_que.Item(2) = max_RETVAL_COMMAND_NOT_RECOGNISED Then

							Return Fail(max_RETVAL_COMMAND_NOT_RECOGNISED)

						End If

				End Select

				If RxCount - LEN_OVERHEAD > data_buf.Length Then

					Return Fail(max_RETVAL_UNKNOWN)

				End If

				System.Array.Copy(rx_que.ToArray(), LEN_HEADER, data_buf, 0, RxCount - LEN_OVERHEAD)

				Return Fail(max_RETVAL_SUCCESS)

			End If

			' A command byte mismatch is reported with the checksum error code.
			Return Fail(max_RETVAL_CHECKSUM_ERR)

		End If

		Return Fail(max_RETVAL_UNKNOWN)

	End Function

	Function CheckApp(ByVal cmd_name As Byte) As Boolean

		If rx_que.Item(0) = RxCount - LEN_OVERHEAD Then

			' The error flag is masked off so an error reply still matches its command.
			If (rx_que.Item(1) And &H7F) = cmd_name Then

				If app_checksum_type = EVSABEX_ChecksumType.CCITT Then

					If Not New CommonLib.Checksum.CRC_16_CCITT().CheckBuffer(rx_que.ToArray(), RxCount - LEN_CRC, 0, False) Then

						Return Fail(max_RETVAL_CRC_FAIL)

					End If

				ElseIf Not CommonLib.Checksum.Checksum_16.CheckBuffer(rx_que.ToArray(), RxCount - LEN_CRC, 0, False) Then

					Return Fail(max_RETVAL_CRC_FAIL)

				End If

				If (rx_que.Item(1) And &H80) > 0 Then

					' An error reply with no payload means the device did not recognise the
					' command; otherwise the first payload byte is added to the application error
					' base.
					If rx_que.Item(0) = 0 Then

						Return Fail(max_RETVAL_COMMAND_NOT_RECOGNISED)

					End If

					Return Fail(max_RETVAL_APP_ERROR_CODE_MIN + rx_que.Item(2))

				End If

				If RxCount - LEN_OVERHEAD > data_buf.Length Then

					Return Fail(max_RETVAL_UNKNOWN)

				End If

				System.Array.Copy(rx_que.ToArray(), LEN_HEADER, data_buf, 0, RxCount - LEN_OVERHEAD)

				Return Fail(max_RETVAL_SUCCESS)

			End If

			Return Fail(max_RETVAL_CHECKSUM_ERR)

		End If

		Return Fail(max_RETVAL_UNKNOWN)

	End Function

	''' <summary>
	''' Returns False on any failure so a caller can stop; on success pos moves past the frame, so
	''' repeated calls walk consecutive frames in b.
	''' </summary>
	Function CheckAppBuffer(ByVal cmd_name As Byte, ByVal b As Byte(), ByRef pos As Integer, ByRef rx_data As Byte()) As Boolean

		If pos < 0 OrElse pos >= b.Length Then

			Return CompleteFail(max_RETVAL_UNKNOWN)

		End If

		Dim rx_data_count As Integer = b(pos) + LEN_OVERHEAD

		If rx_data_count > b.Length - pos Then

			Return CompleteFail(max_RETVAL_UNKNOWN)

		End If

		If rx_data Is Nothing OrElse rx_data_count - LEN_OVERHEAD > rx_data.Length Then

			Return CompleteFail(max_RETVAL_UNKNOWN)

		End If

		' A cmd_name of 0 accepts any command.
		If cmd_name > 0 And cmd_name <> (b(pos + 1) And &H7F) Then

			Return CompleteFail(max_RETVAL_CHECKSUM_ERR)

		End If

		If app_checksum_type = EVSABEX_ChecksumType.CCITT Then

			If Not New CommonLib.Checksum.CRC_16_CCITT().CheckBuffer(b, rx_data_count - LEN_CRC, pos, False) Then

				Return CompleteFail(max_RETVAL_CRC_FAIL)

			End If

		ElseIf Not CommonLib.Checksum.Checksum_16.CheckBuffer(b, rx_data_count - LEN_CRC, pos, False) Then

			Return CompleteFail(max_RETVAL_CRC_FAIL)

		End If

		If (b(pos + 1) And &H80) > 0 Then

			If b(pos) = 0 Then

				Return CompleteFail(max_RETVAL_COMMAND_NOT_RECOGNISED)

			End If

			Return CompleteFail(max_RETVAL_APP_ERROR_CODE_MIN + b(pos + 2))

		End If

		System.Array.Copy(b, pos + LEN_HEADER, rx_data, 0, rx_data_count - LEN_OVERHEAD)

		pos = pos + rx_data_count

		Return Success()

	End Function

End Class
