Namespace Global.elvaVex
    Partial Class LicenseManager
        ''' <summary>Starts a comment in a licence line; also the separator inside codes and keys.</summary>
        Private Const _comment As String = "#"
        Private Const _separator As String = ";"
        ''' <summary>Value of "CONFIGURAZIONI PC VISIBILI:" that makes every configuration visible.</summary>
        Private Const _tutti_i_pc As String = "TUTTI"
        Private Const _is_option_true As String = "SI"
        ''' <summary>A time licence starts with its code line, then its activation and expiry lines.</summary>
        Private Const _lic_header As String = _attr_codice_software_tempo & " "
        Private Const _lic_time_check As String = vbCrLf & _attr_data_attivazione & " "
        Private Const _lic_time_end As String = vbCrLf & _attr_data_scadenza & " "
    End Class
End Namespace
