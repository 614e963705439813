''' <summary>
''' Holds parameter bundles: cVar4 pairs two UShort values given to its constructor, and
''' cWorkerParam carries a worker mode and COM port plus whichever payload its constructor overload
''' takes. Every cWorkerParam constructor assigns the port through the ComPort property, so that
''' property's mapping always applies. Members an overload does not set keep their declared
''' defaults.
''' </summary>
Public Class cVar4
	Public Lsb As UShort
	Public Size As UShort

	Public Sub New(pLsb As UShort, pSize As UShort)
		Lsb = pLsb
		Size = pSize
	End Sub
End Class

Public Class cWorkerParam
	Public CurrentMode As WorkerHelper.Mode

	Public EcuUpdate As CommonLibVB.EcuUpdater = Nothing
	Public UpdateInfo As CommonLibVB.EcuUpdater.Results = Nothing

	Public DiagList As max_Controlli.tag_CONTROLLO_DIAG_List = Nothing

	''' <summary>
	''' Both stay 0 unless the overload taking cal_offset and cal_len supplies them.
	''' </summary>
	Public CalOffset As Short
	Public CalLen As Short

	Public GroupName As String = ""

	Public TestStatus As LC02_test_status

	''' <summary>
	''' Nothing on a UInteger is zero, so both dump addresses read 0 unless the overload taking a
	''' dump range sets them.
	''' </summary>
	Public DumpAddrStart As UInteger = Nothing
	Public DumpAddrStop As UInteger = Nothing

	Private m_comPort As String = ""
	Public Property ComPort As String
		Get
			Return m_comPort
		End Get
		Set(value As String)
			' A value equal to ComboAssAll's current text is stored as an empty string, so the
			' getter then returns "" instead of that text; any other value is kept as given.
			If (value = ComboAssAll.Text) Then
				m_comPort = ""
			Else
				m_comPort = value
			End If
		End Set
	End Property

	Public Sub New(mode As WorkerHelper.Mode, selected_com_port As String)
		Me.CurrentMode = mode
		Me.ComPort = selected_com_port
	End Sub

	Public Sub New(mode As WorkerHelper.Mode, selected_com_port As String, dump_addr_start As UInteger, dump_addr_stop As UInteger)
		Me.CurrentMode = mode
		Me.ComPort = selected_com_port
		Me.DumpAddrStart = dump_addr_start
		Me.DumpAddrStop = dump_addr_stop
	End Sub

	Public Sub New(mode As WorkerHelper.Mode, selected_com_port As String, test_status As LC02_test_status)
		Me.CurrentMode = mode
		Me.ComPort = selected_com_port
		Me.TestStatus = test_status
	End Sub

	Public Sub New(mode As WorkerHelper.Mode, selected_com_port As String, ecu_update As CommonLibVB.EcuUpdater)
		Me.CurrentMode = mode
		Me.ComPort = selected_com_port
		Me.EcuUpdate = ecu_update
	End Sub
	Public Sub New(mode As WorkerHelper.Mode, selected_com_port As String, ecu_update As CommonLibVB.EcuUpdater, group_name As String)
		Me.CurrentMode = mode
		Me.ComPort = selected_com_port
		Me.EcuUpdate = ecu_update
		Me.GroupName = group_name
	End Sub

	Public Sub New(mode As WorkerHelper.Mode, selected_com_port As String, update_info As CommonLibVB.EcuUpdater.Results)
		Me.CurrentMode = mode
		Me.ComPort = selected_com_port
		Me.UpdateInfo = update_info
	End Sub

	Public Sub New(mode As WorkerHelper.Mode, selected_com_port As String, lista_diag As max_Controlli.tag_CONTROLLO_DIAG_List)
		Me.CurrentMode = mode
		Me.ComPort = selected_com_port
        Me.DiagList = lista_diag
	End Sub

	Public Sub New(mode As WorkerHelper.Mode, selected_com_port As String, cal_offset As Short, cal_len As Short)
		Me.CurrentMode = mode
		Me.ComPort = selected_com_port
		Me.CalOffset = cal_offset
		Me.CalLen = cal_len
	End Sub
End Class
