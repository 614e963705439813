Imports max_Crc
Imports CommonLib

''' <summary>
'''	EVSABEX_MessageBuilder - builds an EVSABEX command/response
'''	
'''	Probably should be restructured such that each protocol command has its own class
'''	and this class just enumerates them.
''' </summary>
Public Class EVSABEX_MessageBuilder

	Private _CommandName As Byte
	Private _Mode As EVSABEX_Mode
	Private _BytesToRead As Byte
	Private _Data As New List(Of Byte)

	' We only offer one flavor of CRC16 checksum at the moment: CRC-CCITT
	Private _CRC_CCITT As New Checksum.CRC_16_CCITT
   ''' <summary>
   ''' This affects only APP frames. Boot frames ignore it.
   ''' </summary>
   Private _app_checksum_type As EVSABEX_ChecksumType

   Public Sub New(ByVal app_checksum_type As EVSABEX_ChecksumType)
     ' it is used only by APP checksum. For BOOT it is internally defined to Std one.
     Me._app_checksum_type = app_checksum_type

   End Sub

	''' <summary>
	''' members are reset "manually" when we begin building a new command
	''' </summary>
	Public Sub Reset()
		_CommandName = 0
		_Mode = 0
		_BytesToRead = 0
		_Data.Clear()
	End Sub

	''' <summary>
	''' the EVSABEX command name
	''' </summary>
	Public ReadOnly Property CommandName() As Byte
		Get
			Return _CommandName
		End Get
	End Property

	''' <summary>
	''' the EVSABEX command mode (Write, Read, Read-Response)
	''' </summary>
	Public ReadOnly Property Mode() As EVSABEX_Mode
		Get
			Return _Mode
		End Get
	End Property

	''' <summary>
	'''	the number of bytes read (if and when we get a response)
	''' </summary>
	Public ReadOnly Property BytesToRead() As Byte
		Get
			Return _BytesToRead
		End Get
	End Property

	''' <summary>
	''' the information to send
	''' </summary>
	Public ReadOnly Property Data() As List(Of Byte)
		Get
			Return _Data
		End Get
	End Property

	''' <summary>
	''' constructs a generic EVSABEX command
	''' </summary>
	''' <param name="b"> the command number (aka "COMMAND_NAME")</param>
	''' <param name="num_reads">how many bytes to attempt to read</param>
	''' <param name="num_data">how many bytes of data to send</param>
	''' <param name="data">the data to send</param>
	Private Sub SetCommand(ByVal b As EVSABEX_CommandNames.App, ByVal num_reads As Byte, ByVal num_data As Byte, ByVal data() As Byte, Optional ByVal num_data_without_size_param As Byte = 0)
		_CommandName = b
		_Mode = EVSABEX_Mode.EVSABEX_CMD_NOT_EMPTY_CKS
		_BytesToRead = num_reads

		' build the command message now
		_Data.Clear()
		' The length byte counts num_data plus num_data_without_size_param, so the total must
		' stay at or below 255.
		_Data.Add(num_data + num_data_without_size_param)
		_Data.Add(b)
		' AddRange appends the whole data array. The length byte only matches when data.Length
		' equals the declared count.
		If num_data + num_data_without_size_param > 0 Then _
				_Data.AddRange(data)

		' The checksum covers the length byte, the command byte and the payload, but not
		' itself.
		Dim CRC As UInt16 = 0
     ' Only APP frames follow the checksum type chosen in the constructor. Boot frames always use
     ' CRC-CCITT.
     If (_app_checksum_type = EVSABEX_ChecksumType.CCITT) Then
       CRC = _CRC_CCITT.Compute(_Data.ToArray(), _Data.Count)
     Else
       CRC = Checksum.Checksum_16.Compute(_Data.ToArray(), _Data.Count())
     End If
		' The checksum goes high byte first. For example, &H1234 is sent as &H12 and then
		' &H34.
		_Data.Add(CRC \ 256)
		_Data.Add(CRC Mod 256)

	End Sub

	' 1 - APP TYPE PROTOCOL
	Public Sub APP_enable_proto_comm(ByVal id_message_bytes As Byte())
		' Sends id_message_bytes exactly as given, with no length byte, command byte or
		' checksum added. CommandName stays 0 and nothing is expected back.
		_CommandName = 0
		_Mode = EVSABEX_Mode.EVSABEX_CMD_NOT_EMPTY_CKS
		_BytesToRead = 0
		_Data.Clear()
		_Data.AddRange(id_message_bytes)
	End Sub


	Public Sub APP_info(ByVal version_max_len As UInt16)
		' BytesToRead is a Byte, so 7 + version_max_len must not exceed 255. That means
		' version_max_len can be at most 248.
		SetCommand(EVSABEX_CommandNames.App.Info, 7 + version_max_len, 0, Nothing)
	End Sub


	''' <summary>
	'''	Request the current system status.
	''' </summary>
	Public Sub APP_system_status()
		SetCommand(EVSABEX_CommandNames.App.System_Status, 3, 0, Nothing)
	End Sub

	Public Sub APP_reset()
		SetCommand(EVSABEX_CommandNames.App.Reset, 0, 0, Nothing)
	End Sub

	''' <summary>
	'''	Request that the eeprom be "saved" (read from code memory into ram)
	''' </summary>
	Public Sub APP_save_ee()
		SetCommand(EVSABEX_CommandNames.App.Save_EE, 6, 0, Nothing)
	End Sub

	''' <summary>
	'''	Request that the "calibration" (scaling) values be "saved"
	'''	  (adjusted based on some set of rules)
	''' </summary>
	Public Sub APP_save_calib()
		SetCommand(EVSABEX_CommandNames.App.Save_calib, 6, 0, Nothing)
	End Sub

	''' <summary>
	'''	28 - Isolated or multiple Write 4 byte
	''' </summary>
	''' <param name="b">a byte array of arbitrary length
	'''	(at least 4 is recommended)</param>
	Public Sub APP_4B_multi(ByVal b() As Byte)
		' BytesToRead is 4 + b.Length, so b may hold at most 251 bytes.
		SetCommand(EVSABEX_CommandNames.App.Multi_4B, 4 + b.Length, b.Length, b)
	End Sub

	Public Sub APP_read_multi(ByVal b() As Byte)
		SetCommand(EVSABEX_CommandNames.App.Read_multi, 6 + b.Length, b.Length, b)
	End Sub

	''' <summary>
	'''	attempt to read one to 255 8-bit bytes starting
	'''	at a given address offset (&lt; 256)
	''' </summary>
	''' <param name="b">a byte array of length 5, where
	'''	b(1) = the address
	'''	b(4) = the number of bytes to be read</param>
	''' <remarks> if the offset is such that we have wrapped the
	'''	absolute 8k boundary, then we read to the end of the
	'''	8k dataset only</remarks>
	Public Sub APP_read08(ByVal b() As Byte)
		Dim num_reads As Byte = b(4)
		' The expected reply is 6 bytes plus the requested count. For example, size 10 gives
		' BytesToRead 16. b must be exactly 5 bytes, because the whole array is sent.
		SetCommand(EVSABEX_CommandNames.App.Read08, 6 + num_reads, 5, b)
	End Sub
	Public Sub APP_read08(ByVal id As Byte, ByVal offset As Byte, ByVal size As Byte)
		' Bytes 2 and 3 stay zero. The same two zero bytes sit between the address parts in
		' every addressed command below.
		Dim b() As Byte = {id, offset, 0, 0, size}
		APP_read08(b)
	End Sub

	''' <summary>
	'''	attempt to read one to 255 16-bit words starting
	'''	at a given address offset (>= 256)
	''' </summary>
	''' <param name="b">a byte array of size 6 where
	'''	b(5) = size of bytes to be read</param>
	''' <remarks>if the offset is such that we have wrapped the
	'''	absolute 8k boundary, then we read to the end of the
	'''	8k dataset only </remarks>
	Public Sub APP_read16(ByVal b() As Byte)
		Dim num_reads As Byte = b(5)
		SetCommand(EVSABEX_CommandNames.App.Read16, 6 + num_reads, 6, b)
	End Sub
	Public Sub APP_read16(ByVal id As Byte, ByVal offset As UInt16, ByVal size As Byte)
		' Offset &H0123 gives {id, &H01, 0, 0, &H23, size}, with the high byte at index 1 and
		' the low byte at index 4.
		Dim b() As Byte = {id, offset >> 8, 0, 0, offset And &HFF, size}
		APP_read16(b)
	End Sub
	Public Sub APP_read(ByVal id As Byte, ByVal offset As UInt16, ByVal size As Byte)
		' Offsets below 256 fit the one-byte offset of the 8-bit form. Higher offsets need the
		' split offset of the 16-bit form.
		If offset < 256 Then
			APP_read08(id, offset, size)
		Else
			APP_read16(id, offset, size)
		End If
	End Sub

	''' <summary>
	'''	30 - Isolated or multiple Write 8 bit
	''' </summary>
	''' <param name="b">A byte array where
	'''	b(0) = id
	'''	b(1) = offset
	'''	b(2) = unused, and so on</param>
	Public Sub APP_write08(ByVal b() As Byte, ByVal b_size As Byte)
     ' The length byte is b_size and the whole of b is appended, so b_size should equal b.Length.
     SetCommand(EVSABEX_CommandNames.App.Write08, 6, 0, b, b_size)
   End Sub
	Public Sub APP_write08(ByVal id As Byte, ByVal offset As Byte, ByVal b_write As Byte)
		APP_write08(id, offset, New Byte() {b_write})
	End Sub
	Public Sub APP_write08(ByVal id As Byte, ByVal offset As Byte, ByVal b_write() As Byte)
		' Four header bytes go before the data, so a 3-byte write builds a 7-byte array. Since
		' the length must fit a Byte, at most 251 data bytes fit.
		Dim b(b_write.Length - 1 + 4) As Byte
		b(0) = id
		b(1) = offset
		Array.Copy(b_write, 0, b, 4, b_write.Length)
     APP_write08(b, b.Length)
   End Sub

   ''' <summary>
   '''	31 - Isolated or multiple Write 16 bit
   ''' </summary>
   ''' <param name="b">	A byte array where
   '''	b(0) = id
   '''	b(1), b(4) = offset
   '''	b(5) = unused and so on</param>
   Public Sub APP_write16(ByVal b() As Byte, ByVal b_size As Byte)
     SetCommand(EVSABEX_CommandNames.App.Write16, 6, 0, b, b_size)
   End Sub
	Public Sub APP_write16(ByVal id As Byte, ByVal offset As UInt16, ByVal b_write As Byte)
		APP_write16(id, offset, New Byte() {b_write})
	End Sub
	Public Sub APP_write16(ByVal id As Byte, ByVal offset As UInt16, ByVal b_write() As Byte)
		' Five header bytes go before the data, leaving room for at most 250 data bytes.
		Dim b(b_write.Length - 1 + 5) As Byte
		b(0) = id
		b(1) = offset >> 8
		b(4) = offset And &HFF
		Array.Copy(b_write, 0, b, 5, b_write.Length)
     APP_write16(b, b.Length)
   End Sub
	Public Sub APP_Write(ByVal id As Byte, ByVal offset As UInt16, ByVal b_write As Byte)
		APP_Write(id, offset, New Byte() {b_write})
	End Sub

	Public Sub APP_Write(ByVal id As Byte, ByVal offset As UInt16, ByVal b_write() As Byte)
		If offset < 256 Then
			APP_write08(id, offset, b_write)
		Else
			APP_write16(id, offset, b_write)
		End If
	End Sub


	''' <summary>
	'''	APP - Read memory at a 24-bit address
	''' </summary>
	''' <param name="b">an array of bytes where:
	'''	b(0), b(1), b(4) make the address
	'''	b(5) is the size of information to be retrieved
	'''	all other cells must be 0</param>
	Public Sub APP_3B_address_read(ByVal b() As Byte)
		Dim numRead As Byte = b(5)
		SetCommand(EVSABEX_CommandNames.App.Address_3B, 6 + numRead, 6, b)
	End Sub
   Public Sub APP_3B_address_read(ByVal address As UInt32, ByVal size As Byte)
     ' Only address bits 23..0 are kept. For example, &H123456 gives {&H12, &H34, 0, 0, &H56,
     ' size}.
     Dim b() As Byte = {(address >> 16) And &HFF, (address >> 8) And &HFF, 0, 0, address And &HFF, size}
     APP_3B_address_read(b)
   End Sub
   ''' <summary>
   '''	APP - Read memory at a 32-bit address
   ''' </summary>
   ''' <param name="b">an array of bytes where:
   '''	b(0), b(1), b(4), b(5) make the address
   '''	b(6) is the size of information to be retrieved
   '''	all other cells must be 0</param>
   Public Sub APP_4B_address_read(ByVal b() As Byte)
     Dim numRead As Byte = b(6)
     SetCommand(EVSABEX_CommandNames.App.Address_4B, 6 + numRead, 7, b)
   End Sub
   Public Function APP_4B_address_read(ByVal address As UInt32, ByVal size As Byte) As Boolean
     ' The address goes high byte first, split around the two zero bytes. For example, &H12345678
     ' gives {&H12, &H34, 0, 0, &H56, &H78, size}.
     Dim b() As Byte = {(address >> 24) And &HFF, (address >> 16) And &HFF, 0, 0, (address >> 8) And &HFF, address And &HFF, size}
     APP_4B_address_read(b)
   End Function
   Public Function APP_address_read(ByVal address As UInt32, ByVal size As Byte, ByVal four_byte_address_flag As Boolean) As Boolean
     If four_byte_address_flag Then
       APP_4B_address_read(address, size)
     Else
       APP_3B_address_read(address, size)
     End If
   End Function
   ''' <summary>
   '''	APP - Write memory at a 24-bit address
   ''' </summary>
   ''' <param name="b">an array of bytes where:
   '''	b(0), b(1), b(4) make the address
   '''	b(5 to 5+numwrite - 1) is the stuff to write
   '''	all other cells must be 0</param>
   Public Sub APP_3B_address_write(ByVal b() As Byte, ByVal b_size As Byte)
     SetCommand(EVSABEX_CommandNames.App.Write_3B, 6, 0, b, b_size)
   End Sub
	Public Sub APP_3B_address_write(ByVal address As UInt32, ByVal b_write() As Byte)
		' The length byte becomes 5 + b_write.Length, so b_write may hold at most 250 bytes.
		Dim preamble() As Byte = {(address >> 16) And &HFF, (address >> 8) And &HFF, 0, 0, address And &HFF}
		Dim cmd(preamble.Length + b_write.Length - 1) As Byte
		Dim tmp() As Byte = cmd

		Array.Copy(preamble, tmp, preamble.Length)
		Array.Copy(b_write, 0, tmp, preamble.Length, b_write.Length)
     APP_3B_address_write(tmp, preamble.Length + b_write.Length)
   End Sub

   ''' <summary>
   '''	APP - Write memory at a 32-bit address
   ''' </summary>
   ''' <param name="b">an array of bytes where:
   '''	b(0), b(1), b(4), b(5) make the address
   '''	b(6 to 6+numwrite - 1) is the stuff to write</param>
   Public Sub APP_4B_address_write(ByVal b() As Byte, ByVal b_size As Byte)
     SetCommand(EVSABEX_CommandNames.App.Write_4B, 6, 0, b, b_size)
   End Sub
   Public Sub APP_4B_address_write(ByVal address As UInt32, ByVal b_write() As Byte)
     ' The length byte becomes 6 + b_write.Length, so b_write may hold at most 249 bytes.
     Dim preamble() As Byte = {(address >> 24) And &HFF, (address >> 16) And &HFF, 0, 0, (address >> 8) And &HFF, address And &HFF}
     Dim cmd(preamble.Length + b_write.Length - 1) As Byte
     Dim tmp() As Byte = cmd

     Array.Copy(preamble, tmp, preamble.Length)
     Array.Copy(b_write, 0, tmp, preamble.Length, b_write.Length)
     APP_4B_address_write(tmp, preamble.Length + b_write.Length)
   End Sub
   Public Sub APP_address_write(ByVal address As UInt32, ByVal b_write() As Byte, ByVal four_byte_address_flag As Boolean)
     If four_byte_address_flag Then
       APP_4B_address_write(address, b_write)
     Else
       APP_3B_address_write(address, b_write)
     End If
   End Sub

   ''' <summary>
   '''	APP - Write memory at a 24-bit address, with masking
   '''		(i.e. [original_value_in_mem] XOR [new_value] AND [mask_value]
   ''' )
   ''' </summary>
   ''' <param name="b">an array of bytes where:
   '''	b(0), b(1), b(4) make the address
   '''	b(5) is the value to write
   '''	b(6) is the mask
   '''	all other cells must be 0</param>
   Public Sub APP_3B_address_write_withmask(ByVal b() As Byte, ByVal b_size As Byte)
     SetCommand(EVSABEX_CommandNames.App.Write_3B_withmask, 6, 0, b, b_size)
   End Sub
   Public Sub APP_3B_address_write_withmask(ByVal address As UInt32, ByVal b_write As Byte, ByVal b_mask As Byte)
     Dim preamble() As Byte = {(address >> 16) And &HFF, (address >> 8) And &HFF, 0, 0, address And &HFF}
     ' Only value and mask are filled in. The two bytes after them stay zero but are still sent,
     ' because the length counts all four.
     Dim cmd(preamble.Length + 4 - 1) As Byte
     Dim tmp() As Byte = cmd

     Array.Copy(preamble, tmp, preamble.Length)
     tmp(preamble.Length + 0) = b_write
     tmp(preamble.Length + 1) = b_mask
     APP_3B_address_write_withmask(tmp, preamble.Length + 4)
   End Sub

   ''' <summary>
   '''	APP - Write memory at a 32-bit address, with masking
   '''		(i.e. [original_value_in_mem] XOR [new_value] AND [mask_value]
   ''' )
   ''' </summary>
   ''' <param name="b">an array of bytes where:
   '''	b(0), b(1), b(4), b(5) make the address
   '''	b(6) is the value to write
   '''	b(7) is the mask
   '''	all other cells must be 0</param>
   Public Sub APP_4B_address_write_withmask(ByVal b() As Byte, ByVal b_size As Byte)
     SetCommand(EVSABEX_CommandNames.App.Write_4B_withmask, 6, 0, b, b_size)
   End Sub
   Public Sub APP_4B_address_write_withmask(ByVal address As UInt32, ByVal b_write As Byte, ByVal b_mask As Byte)
     Dim preamble() As Byte = {(address >> 24) And &HFF, (address >> 16) And &HFF, 0, 0, (address >> 8) And &HFF, address And &HFF}
     ' As in the 24-bit form, value and mask are followed by two zero bytes that are included in
     ' the length.
     Dim cmd(preamble.Length + 4 - 1) As Byte
     Dim tmp() As Byte = cmd

     Array.Copy(preamble, tmp, preamble.Length)
     tmp(preamble.Length + 0) = b_write
     tmp(preamble.Length + 1) = b_mask
     APP_4B_address_write_withmask(tmp, preamble.Length + 4)
   End Sub

   Public Sub APP_address_write_withmask(ByVal address As UInt32, ByVal b_write As Byte, ByVal b_mask As Byte, ByVal four_byte_address_flag As Boolean)
     If four_byte_address_flag Then
       APP_4B_address_write_withmask(address, b_write, b_mask)
     Else
       APP_3B_address_write_withmask(address, b_write, b_mask)
     End If
   End Sub

   ''' <summary>
   '''	18 - Set Pointer for read/write operations.
   ''' </summary>
   ''' <remarks> this needs to set addresspointer  as well
   '''  for readwrite data
   ''' </remarks>
   Public Sub APP_pos_set(ByVal b() As Byte)
		SetCommand(EVSABEX_CommandNames.App.Pos_set, 6, 5, b)
	End Sub

	''' <summary>
	'''	21 - Position read
	''' </summary>
	''' <remarks>the first byte represents the number of reads requested. The minimum return
	'''	will of course be four.</remarks>
   Public Sub APP_pos_read(ByVal b() As Byte)
		' b(0) gives the number of bytes to read. Only one data byte is declared, so b must be
		' exactly 1 byte long.
		Dim numRead As Byte = b(0)
		SetCommand(EVSABEX_CommandNames.App.Pos_read, 6 + numRead, 1, b)
	End Sub

	''' <summary>
	'''	22 - Change the baud rate
	''' </summary>
	''' <param name="b"> b(0) = 0, 1, 2, ...
	'''										0x00, 0x01, 0x02 = 9600 bps
	'''										0x03, 0x04 = 14400 bps
	'''										0x05, 0x06, 0x07 = 19200 bps
	'''									etc</param>
	Public Sub APP_change_bps(ByVal b() As Byte)
		SetCommand(EVSABEX_CommandNames.App.Change_bps, 6, 1, b)
	End Sub


	''' <summary>
	'''	25 - Read from flash at a 24-bit address
	''' </summary>
	''' <param name="b">3-byte address and 1-byte of number of bytes to be read</param>
	Public Sub APP_flash_read(ByVal b() As Byte)
		' This uses the same layout as the 24-bit address read, with the size in b(5).
		Dim numreads As Byte = b(5)
		SetCommand(EVSABEX_CommandNames.App.Flash_read, 6 + numreads, 6, b)
	End Sub

	Public Sub APP_flash_read(ByVal address As UInt32, ByVal size As Byte)
		Dim b() As Byte = {(address >> 16) And &HFF, (address >> 8) And &HFF, 0, 0, address And &HFF, size}
		APP_flash_read(b)
	End Sub

   Public Sub APP_flash_write(ByVal b() As Byte, ByVal b_size As Byte)
     SetCommand(EVSABEX_CommandNames.App.Flash_write, 6, 0, b, b_size)
   End Sub

	Public Sub APP_flash_write(ByVal address As UInt32, ByVal b_write() As Byte)
		Dim preamble() As Byte = {(address >> 16) And &HFF, (address >> 8) And &HFF, 0, 0, address And &HFF}
		Dim cmd(preamble.Length + b_write.Length - 1) As Byte
		Dim tmp() As Byte = cmd

		Array.Copy(preamble, tmp, preamble.Length)
		Array.Copy(b_write, 0, tmp, preamble.Length, b_write.Length)
     APP_flash_write(tmp, preamble.Length + b_write.Length)
   End Sub

   Public Sub APP_flash_erase(ByVal b() As Byte)
     SetCommand(EVSABEX_CommandNames.App.Flash_Erase, 6, 4, b)
   End Sub

   Public Sub APP_flash_erase(ByVal banks As List(Of Byte))
     Dim sector As UInt16 = 0

     For i As Integer = 0 To banks.Count - 1
       ' Each nonzero entry adds bit (i And &HF) to the sector mask. For example, banks {1, 0, 1}
       ' give &H0005.
       If banks(i) <> 0 Then sector += 1 << (i And &HF)
     Next

     ' The mask goes high byte first, followed by two zero bytes, to make the 4 declared data
     ' bytes.
     APP_flash_erase(New Byte() {(sector >> 8) And &HFF, sector And &HFF, 0, 0})
   End Sub

	Public Sub APP_getseed()
		SetCommand(EVSABEX_CommandNames.App.Getseed, 8, 0, Nothing)
	End Sub

	Public Sub APP_unlock(ByVal b() As Byte)
     ' The length byte is b.Length, so the key may hold at most 255 bytes.
     SetCommand(EVSABEX_CommandNames.App.Unlock, 6, 0, b, b.Length)
   End Sub
	''' <summary>
	'''	Read Calib info.
	''' </summary>
	''' <param name="mem_num">the memory number</param>
	Public Sub APP_get_calib_info(ByVal mem_num As Byte)
		' The trailing 0 means only the single mem_num byte is counted in the length.
		SetCommand(EVSABEX_CommandNames.App.Get_calib_info, 36, 1, New Byte() {mem_num}, 0)
	End Sub

   ''' <summary>
   ''' Unlike the APP form, this copies exactly num_data + num_data_without_size_param bytes,
   ''' starting at data(data_offset). The rest of the array is ignored. data may be Nothing only
   ''' when that count is zero.
   ''' </summary>
   Private Sub SetCommand(ByVal b As EVSABEX_CommandNames.Boot, ByVal num_reads As Byte, ByVal num_data As Byte, ByVal data() As Byte, Optional ByVal num_data_without_size_param As Byte = 0, Optional ByVal data_offset As UInt32 = 0)
     _CommandName = b
     _Mode = EVSABEX_Mode.EVSABEX_CMD_READ_EMPTY_CKS_DELAY_RES
     _BytesToRead = num_reads
     ' build the command message now
     _Data.Clear()
     _Data.Add(num_data + num_data_without_size_param)
     _Data.Add(b)

     For i As Integer = 0 To num_data + num_data_without_size_param - 1
       _Data.Add(data(i + data_offset))
     Next

     Dim CRC As UInt16 = 0
     'always do CRC-CCITT for boot
     CRC = _CRC_CCITT.Compute(_Data.ToArray(), _Data.Count())
     _Data.Add(CRC \ 256)
     _Data.Add(CRC Mod 256)
   End Sub

   ''' <summary>
	'''	get version of MCU
	''' </summary>
	Public Sub BOOT_get_version()
     SetCommand(EVSABEX_CommandNames.Boot.Boot_get_version, 24, 0, Nothing, 0)
   End Sub

	''' <summary>
	'''	Calls EXT program to get date
	''' </summary>
	Public Sub BOOT_get_prog_date()
     SetCommand(EVSABEX_CommandNames.Boot.Boot_get_prog_date, 8, 0, Nothing, 0)
   End Sub

	''' <param name="flash_info">16 byte of CRC and 1 byte
	'''		of system zone nr</param>
	Public Sub BOOT_start_download(ByVal flash_info() As Byte)
		' Only the first 17 bytes of flash_info are sent, so the array must hold at least that
		' many.
		SetCommand(EVSABEX_CommandNames.Boot.Boot_start_download, 6, 17, flash_info)
	End Sub

	Public Sub BOOT_set_address(ByVal address() As Byte)
		SetCommand(EVSABEX_CommandNames.Boot.Boot_set_address, 7, 4, address)
	End Sub

	Public Sub BOOT_write_buffer(ByVal b() As Byte, ByVal b_size As Byte, ByVal b_offset As UInt32)
		' b_offset picks where this chunk starts in b, so one image array can be sent in
		' pieces. For example, offset 256 with b_size 128 sends b(256) through b(383).
		SetCommand(EVSABEX_CommandNames.Boot.Boot_write_buffer, 7, 0, b, b_size, b_offset)
	End Sub

	Public Sub BOOT_write_user_table(ByVal b() As Byte, ByVal b_size As Byte)
     SetCommand(EVSABEX_CommandNames.Boot.Boot_write_user_table, 7, 0, b, b_size)
	End Sub

	Public Sub BOOT_write_flash_info(ByVal crc() As Byte)
		SetCommand(EVSABEX_CommandNames.Boot.Boot_write_flash_info, 7, 4, crc)
	End Sub

   Public Sub BOOT_set_address_32(ByVal address() As Byte)
     SetCommand(EVSABEX_CommandNames.Boot.CN_Boot_set_address_32, 7, 4, address)
   End Sub

   ''' <summary>
   '''	Get flash info
   ''' </summary>
   Public Sub BOOT_get_flash_info()
		SetCommand(EVSABEX_CommandNames.Boot.Boot_get_flash_info, EVSABEX_command_len_constants.BOOT_G_BUFFER_FLINFO_LEN, 0, Nothing)
	End Sub

	''' <summary>
	'''	Start appl program in flash
	''' </summary>
	Public Sub BOOT_start()
		SetCommand(EVSABEX_CommandNames.Boot.Boot_start, 6, 0, Nothing)
	End Sub

   ''' <summary>
   ''' Stop appl program in flash
   ''' </summary>
   ''' <param name="b">Address where the application is located</param>
   Public Sub BOOT_stop(ByVal b() As Byte, ByVal b_size As Byte)
     SetCommand(EVSABEX_CommandNames.Boot.Boot_stop, 7, 0, b, b_size)
   End Sub

   Public Sub BOOT_stop_2()
     SetCommand(EVSABEX_CommandNames.Boot.CN_Boot_stop_2, 7, 0, Nothing)
   End Sub

 End Class
