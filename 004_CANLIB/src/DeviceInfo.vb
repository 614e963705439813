''' <summary>
''' Holds the CRO and DTO values CCP_Flasher loads onto its CCP object, plus both station ids it
''' connects to; the empty constructor leaves them zero.
''' </summary>
<Serializable()> _
Public Class DeviceInfo
    Public CRO As UInt16
    Public DTO As UInt16
    Public BootStationId As UInt16
    Public AppStationId As UInt16

    Public Sub New()
    End Sub
    Public Sub New(ByVal p_cro As UInt16, ByVal p_dto As UInt16, ByVal p_boot_station_id As UInt16, ByVal p_app_station_id As UInt16)
        CRO = p_cro
        DTO = p_dto
        BootStationId = p_boot_station_id
        AppStationId = p_app_station_id
    End Sub
End Class
