''' <summary>
''' Records flash programming details with a timestamp taken at construction, as whole seconds since
''' 1970-01-01 by the local clock, and packs them into an 18-byte array through the outprint and
''' outshort helpers.
''' </summary>
Public Class EVSABEX_flash_info

	Public ProgrammingDate As UInt32 = 0
	Public StartCode As UInt16 = 0
	Public StopCode As UInt16 = 0
	Public ProgramCounter As UInt16 = 0

	Public Sub New(ByVal p_start_code As UInt16, ByVal p_stop_code As UInt16, ByVal p_prog_counter As UInt16)

		ProgrammingDate = CUInt(DateTime.Now.Subtract(New DateTime(1970, 1, 1)).TotalSeconds)
		StartCode = p_start_code
		StopCode = p_stop_code
		ProgramCounter = p_prog_counter

	End Sub

	Public Function ToByteArray() As Byte()

		Dim data(17) As Byte

		outprint(ProgrammingDate, data, 0)

		outshort(StartCode, data, 4)
		outshort(StopCode, data, 3)

		outshort(ProgramCounter, data, 9)

		Return data

	End Function

End Class
