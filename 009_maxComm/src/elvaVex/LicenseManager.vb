Imports max_Comm
Namespace Global.elvaVex
Public Class LicenseManager
    ''' <summary>
    ''' Builds the choices for the user-emulation list from the UserMode names, leaving out Admin
    ''' and Super, so the result is Basic, Standard, Advanced, Power and Chupacabras in declaration
    ''' order.
    ''' </summary>
    Shared Function ListBoxUserEmulationItems() As String()
        Dim items As New List(Of String)
        For Each item As String In [Enum].GetNames(GetType(UserMode))
            If item <> UserMode.Super.ToString _
                And item <> UserMode.Admin.ToString Then
                items.Add(item)
            End If
        Next
        Return items.ToArray
    End Function
    ''' <summary>
    ''' ModoUtente converts a name to a value by its position in this list, and IsControlloUtente
    ''' compares numeric values. The members must therefore keep their default values 0 to 6 in this
    ''' order, or both will give wrong results.
    ''' </summary>
    Enum UserMode
        Basic
        Standard
        Advanced
        Power
        Chupacabras
        Admin
        Super
    End Enum
    ''' <summary>
    ''' Mirrors the order of _attributes_to_check. The parsers select on the numeric index (0 for
    ''' ConfigPcVisibili up to 14 for DataScadenza), not on these names, so any reordering must be
    ''' made in all three places together.
    ''' </summary>
    Private Enum Attributo
        ConfigPcVisibili
        SalvaCalibrazione
        ModificaAzioneRipristino
        SfondoVisibile
        OndeAbilitate
        CodiceSoftware
        CodiceSoftwareTempo
        ModoUtente
        RestoreDefault
        ProgrammazioneFirmware
        CalibraOffline
        Acquisizioni
        GenerazioneBin
        DataAttivazione
        DataScadenza
    End Enum

    ''' <summary>
    ''' Line prefixes recognised in the decrypted license text. A line starting with one of them, in
    ''' any letter case, sets the matching field. "CODICE SOFTWARE:" does not swallow the
    ''' time-license prefix, because the latter has a comma rather than a colon after "CODICE
    ''' SOFTWARE".
    ''' </summary>
    Private Const _attr_config_pc_visibili As String = "CONFIGURAZIONI PC VISIBILI:"
    Private Const _attr_salva_calibrazione As String = "SALVA CALIBRAZIONE:"
    Private Const _attr_modifica_azione_ripristino As String = "MODIFICA AZIONE DI RIPRISTINO:"
    Private Const _attr_sfondo_visibile As String = "SFONDO VISIBILE:"
    Private Const _attr_onde_abilitate As String = "ONDE ABILITATE:"
    Private Const _attr_codice_software As String = "CODICE SOFTWARE:"
    Private Const _attr_codice_software_tempo As String = "CODICE SOFTWARE, LICENZA TEMPO:"
    Private Const _attr_modo_utente As String = "MODO UTENTE:"
    Private Const _attr_restore_default As String = "RESTORE DEFAULT:"
    Private Const _attr_programmazione_firmware As String = "PROGRAMMAZIONE FIRMWARE:"
    Private Const _attr_calibra_offline As String = "CALIBRA OFFLINE:"
    Private Const _attr_acquisizioni As String = "ACQUISIZIONI:"
    Private Const _attr_generazione_bin As String = "GENERAZIONE BIN:"
    Private Const _attr_data_attivazione As String = "DATA ATTIVAZIONE:"
    Private Const _attr_data_scadenza As String = "DATA SCADENZA:"

    ''' <summary>
    ''' Encrypted and compressed built-in license, decoded by CheckLicenseBasic whenever no valid
    ''' user license file is found.
    ''' </summary>
    Private _lic_basic As Byte()
    Private _tool_code_prefix As String = ""

    ''' <summary>
    ''' Joined to _nome_file_user by plain concatenation, so the folder passed to the constructor
    ''' must end with a path separator for the file to land inside it.
    ''' </summary>
    Private _licfolder_user As String = ""
    Public ReadOnly Property IsFileBasic() As Boolean
        Get
            Return _is_file_basic
        End Get
    End Property
    Public ReadOnly Property IsFileUser() As Boolean
        Get
            Return _is_file_user
        End Get
    End Property
    Public ReadOnly Property NomeFileUser() As String
        Get
            Return _licfolder_user & _nome_file_user
        End Get
    End Property
    Public ReadOnly Property IsLicenzaTempo() As Boolean
        Get
            Return _is_licenza_tempo
        End Get
    End Property
    ''' <summary>
    ''' Whole days until the stored end time. It is set only when CheckLicensesTime accepts a time
    ''' license and is 0 otherwise.
    ''' </summary>
    Public ReadOnly Property DaysLeft() As Integer
        Get
            Return _days_left
        End Get
    End Property

    Private _all_config_pc As Boolean = False
    Private _config_pc_visibili As String = ""
    Private _salva_calibrazione As Boolean = False
    Private _ripristina_calibrazione As Boolean = False
    Private _sfondo_visibile As Boolean = False
    Private _onde_abilitate As Boolean = False
    Private _modo_utente As String = ""
    ''' <summary>
    ''' Mode used for feature gating. It only diverges from the licensed mode when the licensed mode
    ''' is a developer mode (see ModoUtenteEmulato).
    ''' </summary>
    Private _modo_utente_emulato As UserMode = UserMode.Basic
    Private _restore_default As Boolean = False
    Private _program_firmware As Boolean = False
    Private _calibra_offline As Boolean = False
    Private _acquisizioni_abilitate As Boolean = False
    Private _gen_bin_abilitate As Boolean = False
    Private _is_licenza_tempo As Boolean = False
    ''' <summary>
    ''' Holds the DATA ATTIVAZIONE value from the user file.
    ''' </summary>
    Private _software_code_lic As String = ""
    ''' <summary>
    ''' Holds the DATA SCADENZA value from the user file. CheckLicensesTime requires it to equal the
    ''' end time stored in user settings.
    ''' </summary>
    Private _software_code_decexplicit As String = ""
    Private _days_left As Integer = 0

    ''' <summary>
    ''' File name of the user license inside _licfolder_user. It is read by InitLicenses, written by
    ''' both LicenseUpload overloads, and exported or removed by LicenseCopyTo and LicenseDelete.
    ''' </summary>
    Private _nome_file_user As String = "thr_lic_file_utente.txt"

    Private _is_file_basic As Boolean = False
    Private _is_file_user As Boolean = False

    ''' <summary>
    ''' Persistent store for the three time-license values, which are keyed by StrDaysLeft(0),
    ''' StrDaysLeft(1) and StrDaysLeft(2).
    ''' </summary>
    Private _usersettings As UserSettings

    ''' <summary>
    ''' Mixed into both unlock-code hashes, so changing it changes every code that LicenseCode and
    ''' LicenseCodeT expect.
    ''' </summary>
    Private _nonce_code As String = "LICENSE_NONCE_PLACEHOLDER"

    ''' <summary>
    ''' Developer modes (Admin, Super, Chupacabras) see every PC configuration regardless of what
    ''' the license says. Most permission properties below follow this same override pattern.
    ''' </summary>
    Public ReadOnly Property AllConfigPc() As Boolean
        Get
            Dim out As Boolean = True
            If IsDeveloper() Then out = True Else out = _all_config_pc
            Return out
        End Get
    End Property
    ''' <summary>
    ''' Splits the license list on semicolons, dropping empty entries, then trims and upper-cases
    ''' each item. For example, "ab; cd;" becomes AB and CD.
    ''' </summary>
    Public ReadOnly Property ConfigPcVisibili() As List(Of String)
        Get
            Dim out As New List(Of String)
            Dim pcs As String() = _config_pc_visibili.Split(New String() {";"}, StringSplitOptions.RemoveEmptyEntries)
            For Each item As String In pcs
                out.Add(item.Trim.ToUpper)
            Next
            Return out
        End Get
    End Property
    ''' <summary>
    ''' Only the first two characters of the trimmed, upper-cased name are checked against
    ''' ConfigPcVisibili. For example, "ab_config" is authorised when AB is listed.
    ''' </summary>
    Public Function IsConfigAuthorized(ByVal nome_config As String) As Boolean
        Dim out As Boolean
        If AllConfigPc Then
            out = True
        Else
            nome_config = nome_config.Trim.ToUpper
            ' Assumes the name has at least two characters after trimming; a shorter name makes
            ' Substring throw.
            Dim pc_name As String = nome_config.Substring(0, 2)
            out = (ConfigPcVisibili.IndexOf(pc_name) >= 0)
        End If
        Return out
    End Function
    Public ReadOnly Property SalvaCalibrazione() As Boolean
        Get
            Dim out As Boolean = False
            If IsDeveloper() Then out = True Else out = _salva_calibrazione
            Return out
        End Get
    End Property
    Public ReadOnly Property GenerazioneBin() As Boolean
        Get
            Dim out As Boolean = False
            If IsDeveloper() Then out = True Else out = _gen_bin_abilitate
            Return out
        End Get
    End Property
    Public ReadOnly Property ModificaAzioneRipristino() As Boolean
        Get
            Dim out As Boolean = False
            If IsDeveloper() Then out = True Else out = _ripristina_calibrazione
            Return out
        End Get
    End Property
    ''' <summary>
    ''' Unlike most permissions here, this one and OndeAbilitate come straight from the license,
    ''' with no developer override.
    ''' </summary>
    Public ReadOnly Property SfondoVisibile() As Boolean
        Get
            Return _sfondo_visibile
        End Get
    End Property
    Public ReadOnly Property OndeAbilitate() As Boolean
        Get
            Return _onde_abilitate
        End Get
    End Property
    ''' <summary>
    ''' Matches the stored text against the enum names ignoring case and casts the position to
    ''' UserMode. Blank or unknown text yields Basic. For example, "power" matches index 3, which is
    ''' Power.
    ''' </summary>
    Public ReadOnly Property ModoUtente() As UserMode
        Get
            If _modo_utente.Trim = "" Then Return UserMode.Basic
            Dim names As String() = [Enum].GetNames(GetType(UserMode))
            For i As Integer = 0 To names.Length - 1
                If names(i).ToUpper = _modo_utente.ToUpper Then Return CType(i, UserMode)
            Next
            Return UserMode.Basic
        End Get
    End Property
    ''' <summary>
    ''' Remembers the current licensed and emulated modes, then forces both to Chupacabras. Because
    ''' Chupacabras counts as a developer mode, every developer-gated permission becomes True until
    ''' SwitchToLicensedMode runs.
    ''' </summary>
    Public Sub SwitchToChupacabrasMode()
        _saved_mode_utente = _modo_utente
        _saved_modo_utente_emulato = ModoUtenteEmulato
        _modo_utente = UserMode.Chupacabras.ToString
        _modo_utente_emulato = UserMode.Chupacabras
    End Sub
    ''' <summary>
    ''' An empty saved mode means nothing was saved, so this does nothing unless
    ''' SwitchToChupacabrasMode ran first. After restoring, it clears the saved pair.
    ''' </summary>
    Public Sub SwitchToLicensedMode()
        If _saved_mode_utente <> "" Then
            _modo_utente = _saved_mode_utente
            _modo_utente_emulato = _saved_modo_utente_emulato
            _saved_mode_utente = ""
            _saved_modo_utente_emulato = UserMode.Basic
        End If
    End Sub
    ''' <summary>
    ''' Non-developers always get their licensed mode back from the getter, and their assignments
    ''' are silently ignored. Only Admin, Super and Chupacabras can emulate a lower mode.
    ''' </summary>
    Public Property ModoUtenteEmulato() As UserMode
        Get
            If IsDeveloper() Then Return _modo_utente_emulato Else Return ModoUtente
        End Get
        Set(ByVal value As UserMode)
            If IsDeveloper() Then _modo_utente_emulato = value
        End Set
    End Property
    ''' <summary>
    ''' A control is available when its user_id does not exceed the numeric value of the emulated
    ''' mode. For example, with Advanced (2), ids 0 to 2 return True and 3 returns False.
    ''' </summary>
    Public Function IsControlloUtente(ByVal user_id As Byte) As Boolean
        Select Case user_id
            Case Is <= CInt(ModoUtenteEmulato) : Return True
            Case Else : Return False
        End Select
    End Function
    Public ReadOnly Property RestoreDefault() As Boolean
        Get
            If IsDeveloper() Then Return True Else Return _restore_default
        End Get
    End Property
    Public ReadOnly Property ProgramFirmware() As Boolean
        Get
            If IsDeveloper() Then Return True Else Return _program_firmware
        End Get
    End Property
    Public ReadOnly Property CalibraOffline() As Boolean
        Get
            If IsDeveloper() Then Return True Else Return _calibra_offline
        End Get
    End Property
    Public ReadOnly Property AcquisizioniAbilitate() As Boolean
        Get
            If IsDeveloper() Then Return True Else Return _acquisizioni_abilitate
        End Get
    End Property

    ''' <summary>
    ''' Uses the emulated mode, so a developer emulating Power gets the limits. IsPowerOrMore and
    ''' the checks below use the licensed mode instead.
    ''' </summary>
    Public Function HasPowerLimits() As Boolean
        Select Case ModoUtenteEmulato
            Case UserMode.Power : Return True
            Case UserMode.Chupacabras : Return True
            Case Else : Return False
        End Select
    End Function

    Public Function IsPowerOrMore() As Boolean
        Select Case ModoUtente
            Case UserMode.Power : Return True
            Case UserMode.Admin : Return True
            Case UserMode.Super : Return True
            Case UserMode.Chupacabras : Return True
            Case Else : Return False
        End Select
    End Function
    Public Function IsDeveloper() As Boolean
        Select Case ModoUtente
            Case UserMode.Admin : Return True
            Case UserMode.Super : Return True
            Case UserMode.Chupacabras : Return True
            Case Else : Return False
        End Select
    End Function
    Public Function IsAdmin() As Boolean
        Select Case ModoUtente
            Case UserMode.Admin : Return True
            Case UserMode.Super : Return True
            Case Else : Return False
        End Select
    End Function
    Public Function IsSuper() As Boolean
        Select Case ModoUtente
            Case UserMode.Super : Return True
            Case Else : Return False
        End Select
    End Function

    ''' <summary>
    ''' Parses the license first, because CheckLicensesTime reads _is_licenza_tempo and the DATA
    ''' SCADENZA value that InitLicenses fills in. Only after that is expiry decided. The user
    ''' license folder is created here if needed.
    ''' </summary>
    Public Sub New(ByVal lic_basic As Byte(), ByVal lic_folder_user As String, ByVal user_settings As UserSettings, Optional ByVal tool_code_prefix As String = "")
        _usersettings = user_settings
        CommonLibVB.Utils.CreateAndCheckDirectory(lic_folder_user)
        _tool_code_prefix = tool_code_prefix
        _lic_basic = lic_basic
        _licfolder_user = lic_folder_user
        InitLicenses()
        _license_expired = Not CheckLicensesTime()
    End Sub
    Private _license_expired As Boolean = False
    Public ReadOnly Property LicenseExpired() As Boolean
        Get
            Return _license_expired
        End Get
    End Property

    ''' <summary>
    ''' Position in this array is the case number in every parser Select. Only the first prefix that
    ''' matches a line is applied.
    ''' </summary>
    Private _attributes_to_check As String() = New String() { _
        _attr_config_pc_visibili, _
        _attr_salva_calibrazione, _
        _attr_modifica_azione_ripristino, _
        _attr_sfondo_visibile, _
        _attr_onde_abilitate, _
        _attr_codice_software, _
        _attr_codice_software_tempo, _
        _attr_modo_utente, _
        _attr_restore_default, _
        _attr_programmazione_firmware, _
        _attr_calibra_offline, _
        _attr_acquisizioni, _
        _attr_generazione_bin, _
        _attr_data_attivazione, _
        _attr_data_scadenza}
    ''' <summary>
    ''' An empty string means no mode is saved by SwitchToChupacabrasMode.
    ''' </summary>
    Private _saved_mode_utente As String = ""
    Private _saved_modo_utente_emulato As UserMode = UserMode.Basic

    ''' <summary>
    ''' A user file that decrypts and names this machine's software code wins, and the method stops
    ''' there. Otherwise it falls back to the built-in license, and defaults apply if that is
    ''' rejected.
    ''' </summary>
    Private Sub InitLicenses()
        If System.IO.File.Exists(NomeFileUser) Then
            If LicenseCheck(NomeFileUser) Then
                _is_file_user = True
                Return
            Else
                ' Clears the values that the rejected user file may already have set during
                ' parsing, before the built-in license is applied.
                LicenseDefault()
            End If
        End If
        If CheckLicenseBasic() Then
            _is_file_basic = True
        Else
            LicenseDefault()
        End If
    End Sub
    ''' <summary>
    ''' Returns the parsed values to their no-license state, with Basic as the emulated mode.
    ''' </summary>
    Private Sub LicenseDefault()
        _all_config_pc = False
        _config_pc_visibili = ""
        _salva_calibrazione = False
        _ripristina_calibrazione = False
        _sfondo_visibile = False
        _onde_abilitate = False
        _modo_utente = ""
        _modo_utente_emulato = UserMode.Basic
        _restore_default = False
        _program_firmware = False
        _gen_bin_abilitate = False
        _is_licenza_tempo = False
        _software_code_lic = ""
        _software_code_decexplicit = ""
    End Sub
    ''' <summary>
    ''' Deletes the user file and re-runs InitLicenses, which then finds no file and loads the
    ''' built-in license. It returns False in both branches, so the constructor marks the license as
    ''' expired.
    ''' </summary>
    Private Function LicenseReset_CheckTime() As Boolean
        If LicenseDelete() Then
            InitLicenses()
            Return False
        Else
            LicenseDefault()
            Return False
        End If
    End Function
    ''' <summary>
    ''' Builds the user-settings key for a time-license value: 0 is the last seen time, 1 is the end
    ''' time, and 2 is the list of used time codes. The tool prefix, when present, keeps each tool's
    ''' values separate.
    ''' </summary>
    Private Function StrDaysLeft(ByVal tc As Integer) As String
        If _tool_code_prefix.Trim <> "" Then
            Return "thr_tl_0_NATSNOC_tfos_redoc" & CStr(tc) & _comment & _tool_code_prefix
        Else
            Return "thr_tl_0_NATSNOC_tfos_redoc" & CStr(tc)
        End If
    End Function
    ''' <summary>
    ''' Permanent licenses pass immediately. A time license must match the stored end time, must not
    ''' see the clock earlier than the last recorded run, and must not be past its end. Any failure
    ''' drops back to the built-in license.
    ''' </summary>
    Private Function CheckLicensesTime() As Boolean
        _days_left = 0
        If Not _is_licenza_tempo Then Return True
        Dim lic_info As String = _usersettings.Load_Crypted_TimeLicInfo(StrDaysLeft(0))
        Dim str_days_left_rest As String = _usersettings.Load_Crypted_TimeLicInfo(StrDaysLeft(1))
        ' The DATA SCADENZA value in the file must equal the end time that LicenseUpload stored,
        ' which ties the file to this machine's settings.
        If _software_code_decexplicit <> str_days_left_rest Then Return LicenseReset_CheckTime()
        If lic_info = "" Or str_days_left_rest = "" Then Return LicenseReset_CheckTime()
        Dim time_span As TimeSpan = DateTime.UtcNow - New DateTime(1970, 1, 1)
        ' The current time is earlier than the last recorded check or start time, so the clock has
        ' gone backwards.
        If Math.Round(time_span.TotalSeconds) < Val(lic_info) Then Return LicenseReset_CheckTime()
        ' The current time is beyond the stored end in seconds, so the time license has expired.
        If Math.Round(time_span.TotalSeconds) > Val(str_days_left_rest) Then Return LicenseReset_CheckTime()
        ' Saves the current time as the new lower bound for the next startup's check.
        _usersettings.Save_Crypted_TimeLicInfo(StrDaysLeft(0), Math.Round(time_span.TotalSeconds).ToString)
        ' Converts the remaining seconds to days using CInt's round-half-to-even rule. For
        ' example, 1,296,000 seconds gives 15 days and 1,339,200 (15.5 days) gives 16.
        _days_left = CInt((Val(str_days_left_rest) - Math.Round(time_span.TotalSeconds)) / (24 * 60 * 60))
        Return True
    End Function
    ''' <summary>
    ''' Applies the built-in license and reports success after parsing. Software-code and date lines
    ''' are ignored here (Case Else), so the built-in license never turns on a time license.
    ''' </summary>
    Private Function CheckLicenseBasic() As Boolean
        Dim literal_string As String = CommonLibVB.CryptEngine.Decrypt_Decompress_ByteArray_To_Text(_lic_basic)

        ' licenza preaggiornata
        Dim lines As String() = literal_string.Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
        ' Each line is trimmed and cut before the _comment marker. It is then matched against the
        ' prefixes, and the value after the prefix is trimmed before use.
        For Each line As String In lines
            line = line.Trim
            Dim idx_comment As Integer = line.IndexOf(_comment)
            If idx_comment >= 0 Then
                line = line.Substring(0, idx_comment - 1)
            End If
            For m As Integer = 0 To _attributes_to_check.Length - 1
                If line.StartsWith(_attributes_to_check(m), StringComparison.OrdinalIgnoreCase) Then
                    line = line.Remove(0, _attributes_to_check(m).Length)
                    line = line.Trim
                    ' Boolean options are True only when the value equals _is_option_true exactly
                    ' (case-sensitive). Any other text leaves the option False.
                    Select Case m
                        Case 0
                            If line.ToUpper = _tutti_i_pc Then
                                _all_config_pc = True
                                _config_pc_visibili = ""
                            Else
                                _all_config_pc = False
                                _config_pc_visibili = line
                            End If
                        Case 1 : _salva_calibrazione = (line = _is_option_true)
                        Case 2 : _ripristina_calibrazione = (line = _is_option_true)
                        Case 3 : _sfondo_visibile = (line = _is_option_true)
                        Case 4 : _onde_abilitate = (line = _is_option_true)
                        Case 8 : _restore_default = (line = _is_option_true)
                        Case 9 : _program_firmware = (line = _is_option_true)
                        Case 10 : _calibra_offline = (line = _is_option_true)
                        Case 11 : _acquisizioni_abilitate = (line = _is_option_true)
                        Case 12 : _gen_bin_abilitate = (line = _is_option_true)
                        Case 7
                            _modo_utente = line
                            _modo_utente_emulato = ModoUtente
                        Case Else
                    End Select
                    Exit For
                End If
            Next
        Next
        Return True
    End Function
    ''' <summary>
    ''' Parses the user file into the fields and returns True only when a CODICE SOFTWARE or
    ''' time-license line carries this machine's code. Options are still applied when it returns
    ''' False, which is why InitLicenses clears them afterwards.
    ''' </summary>
    Private Function LicenseCheck(ByVal nome_file As String) As Boolean
        Dim out As Boolean = False
        Dim plain_text As String = CommonLibVB.CryptEngine.Decrypt_Decompress_File_To_Text(nome_file)
        Dim lines As String() = plain_text.Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
        For Each line As String In lines
            line = line.Trim
            Dim idx_comment As Integer = line.IndexOf(_comment)
            If idx_comment >= 0 Then
                line = line.Substring(0, idx_comment - 1)
            End If
            For m As Integer = 0 To _attributes_to_check.Length - 1
                If line.StartsWith(_attributes_to_check(m), StringComparison.OrdinalIgnoreCase) Then
                    line = line.Remove(0, _attributes_to_check(m).Length)
                    line = line.Trim
                    Select Case m
                        Case 0
                            If line.ToUpper = _tutti_i_pc Then
                                _all_config_pc = True
                                _config_pc_visibili = ""
                            Else
                                _all_config_pc = False
                                _config_pc_visibili = line
                            End If
                        Case 1 : _salva_calibrazione = (line = _is_option_true)
                        Case 2 : _ripristina_calibrazione = (line = _is_option_true)
                        Case 3 : _sfondo_visibile = (line = _is_option_true)
                        Case 4 : _onde_abilitate = (line = _is_option_true)
                        Case 8 : _restore_default = (line = _is_option_true)
                        Case 9 : _program_firmware = (line = _is_option_true)
                        Case 10 : _calibra_offline = (line = _is_option_true)
                        Case 11 : _acquisizioni_abilitate = (line = _is_option_true)
                        Case 12 : _gen_bin_abilitate = (line = _is_option_true)
                        Case 7
                            _modo_utente = line
                            _modo_utente_emulato = ModoUtente
                        Case 13 : _software_code_lic = line
                        Case 14 : _software_code_decexplicit = line
                        ' With several code lines, out stays True once any line matches, and the
                        ' last matching line decides whether this is a time license.
                        Case 5
                            If line = CurSoftwareCode() Then
                                out = True
                                _is_licenza_tempo = False
                            ElseIf _tool_code_prefix = "thr" AndAlso line = CommonLibVB.CryptEngine.SoftwareCode Then
                                out = True
                                _is_licenza_tempo = False
                            Else
                            End If
                        ' A match on the time-license line marks the license as time-limited, so
                        ' CheckLicensesTime will validate it against the stored times.
                        Case 6
                            If line = CurSoftwareCode() Then
                                out = True
                                _is_licenza_tempo = True
                            Else
                            End If
                        Case Else
                    End Select
                    Exit For
                End If
            Next
        Next
        Return out
    End Function
    ''' <summary>
    ''' Same matching as LicenseCheck, but it only reports whether the file carries this machine's
    ''' code and leaves every field untouched. This makes it suitable for vetting a file before it
    ''' is installed.
    ''' </summary>
    Private Function LicenseUserCheck(ByVal nome_file As String) As Boolean
        Dim out As Boolean = False
        Dim plain_text As String = CommonLibVB.CryptEngine.Decrypt_Decompress_File_To_Text(nome_file)
        Dim lines As String() = plain_text.Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
        For Each line As String In lines
            line = line.Trim
            Dim idx_comment As Integer = line.IndexOf(_comment)
            If idx_comment >= 0 Then
                line = line.Substring(0, idx_comment - 1)
            End If
            For m As Integer = 0 To _attributes_to_check.Length - 1
                If line.StartsWith(_attributes_to_check(m), StringComparison.OrdinalIgnoreCase) Then
                    line = line.Remove(0, _attributes_to_check(m).Length)
                    line = line.Trim
                    Select Case m
                        Case 5
                            If CurSoftwareCode() = line Then
                                out = True
                            ElseIf _tool_code_prefix = "thr" AndAlso line = CommonLibVB.CryptEngine.SoftwareCode Then
                                out = True
                            Else
                            End If
                        Case 6
                            If CurSoftwareCode() = line Then
                                out = True
                            End If
                        Case Else
                    End Select
                    Exit For
                End If
            Next
        Next
        Return out
    End Function


    ''' <summary>
    ''' Without a prefix, this is the library's software code as is. With one, _comment, the prefix
    ''' and _comment are inserted after the first length/13 characters. For example, a 26-character
    ''' code is split after 2 characters.
    ''' </summary>
    Private Function CurSoftwareCode() As String
        Dim code As String = CommonLibVB.CryptEngine.SoftwareCode
        If _tool_code_prefix.Trim <> "" Then
            Dim code_length As Integer = code.Length
            ' CInt rounds half to even, so a 20-character code (20/13 ≈ 1.54) splits after 2
            ' characters and a 32-character code (≈ 2.46) also after 2.
            Dim th1 As String = code.Substring(0, CInt(code_length / 13))
            Dim th2 As String = code.Substring(CInt(code_length / 13))
            code = th1 & _comment & _tool_code_prefix & _comment & th2
        End If
        Return code
    End Function
    ''' <summary>
    ''' Any hashing failure yields a fixed text instead of an exception, so callers always receive a
    ''' string.
    ''' </summary>
    Public Function ShortSoftwareCode() As String
        Try
            Return CommonLibVB.MD5Helper.GenerateShortHashCode(CurSoftwareCode)
        Catch ex As Exception
        End Try
        Return "short_software_code_generation_error"
    End Function
    ''' <summary>
    ''' Prepends the tool prefix and _comment to the short code when a prefix is set.
    ''' </summary>
    Public Function ShortSoftwareCodeWithToolPrefix() As String
        Dim out As String = ShortSoftwareCode()
        If _tool_code_prefix.Trim <> "" Then
            out = _tool_code_prefix & _comment & out
        End If
        Return out
    End Function
    ''' <summary>
    ''' Unlock code for a permanent license, built by hashing the short code, the nonce and the tool
    ''' prefix. It is upper-cased to match LicenseUpload's upper-cased input.
    ''' </summary>
    Private Function LicenseCode() As String
        Dim str_licence_code As String = ShortSoftwareCode() & _nonce_code
        Return CommonLibVB.MD5Helper.GenerateShortHashCode(CommonLibVB.MD5Helper.GenerateHashCodeHEX(str_licence_code & _tool_code_prefix)).ToUpper
    End Function
    ''' <summary>
    ''' Unlock code for a time license. It also mixes in a week number and a month count, so each
    ''' week and duration pair gets a different code.
    ''' </summary>
    Private Function LicenseCodeT(ByVal days As Integer, ByVal nr_months As Integer) As String
        Dim str_licence_code As String = ShortSoftwareCode() & _nonce_code
        Return CommonLibVB.MD5Helper.GenerateShortHashCode10(CommonLibVB.MD5Helper.GenerateHashCodeHEX(str_licence_code _
            & _comment & CStr(days) & _comment & CStr(nr_months) & _tool_code_prefix)).ToUpper
    End Function
    ''' <summary>
    ''' Installs an external license file over the user file only when it carries this machine's
    ''' code. The current fields are not reloaded here.
    ''' </summary>
    Public Function LicenseUpload(ByVal nome_file As String) As Boolean
        If System.IO.File.Exists(nome_file) Then
            If LicenseUserCheck(nome_file) Then
                Try
                    ' Overwrites any existing user file. A copy failure returns False instead of
                    ' throwing.
                    System.IO.File.Copy(nome_file, NomeFileUser, True)
                    Return True
                Catch ex As Exception
                    Return False
                End Try
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Accepts either the permanent code or a time code. Either way it writes a new encrypted user
    ''' file from the decrypted b_standard template with a header line added. A wrong code returns
    ''' False without touching anything.
    ''' </summary>
    Public Function LicenseUpload(ByVal b_standard As Byte(), ByVal user_code_entered As String) As Boolean
        user_code_entered = user_code_entered.ToUpper
        ' The permanent path writes the file and returns the write result without recording
        ' anything in user settings.
        If user_code_entered = LicenseCode() Then
            Dim s_licenza As String = CommonLibVB.CryptEngine.Decrypt_Decompress_ByteArray_To_Text(b_standard)
            ' imposto prodotto corrente
            s_licenza = _tutti_i_pc & CurSoftwareCode() & vbCrLf & s_licenza
            Dim res As Boolean
            Try
                res = CommonLibVB.CryptEngine.Compress_Encrypt_Text_To_File(s_licenza, NomeFileUser)
            Catch ex As Exception
                res = False
            End Try
            Return res
        End If
        ' Whole days since the Unix epoch in UTC, used as the basis for the week number that time
        ' codes are built on.
        Dim time_span As TimeSpan = DateTime.UtcNow - New DateTime(1970, 1, 1)
        Dim cur_days_tooadmin As Integer = time_span.Days
        If cur_days_tooadmin <= 0 Then Return False
        ' Week index. When the day is not the first of a week, the previous week is tried as well.
        ' For example, on day 19725 (19725 \ 7 = 2817, remainder 6) weeks 2816 and 2817 are tried,
        ' while on day 19719 (remainder 0) only 2817 is tried.
        Dim base_month As Integer = cur_days_tooadmin \ 7

        Dim lst_base_month As New List(Of Integer)
        If cur_days_tooadmin Mod 7 = 0 Then
            lst_base_month.Add(base_month)
        Else
            lst_base_month.Add(base_month - 1)
            lst_base_month.Add(base_month)
        End If

        ' Allowed time-license durations in months. Every week and duration pair is hashed and
        ' compared with the entered code.
        Dim lic_config_list As New List(Of Integer)
        lic_config_list.Add(3)
        lic_config_list.Add(6)
        lic_config_list.Add(12)

        Dim n_p As Integer = lst_base_month.Count - 1
        Dim k As Integer
        For i As Integer = 0 To n_p
            For k = 0 To lic_config_list.Count - 1
                ' A match fixes the duration from lic_config_list(k), which then sets the end time
                ' below.
                Dim str_u As String = LicenseCodeT(lst_base_month(i), lic_config_list(k))
                If user_code_entered = str_u Then
                    Dim str_lic_start_end As String = _usersettings.Load_Crypted_TimeLicInfo(StrDaysLeft(2))
                    ' A code already recorded under StrDaysLeft(2) cannot be reused. Otherwise it
                    ' is appended to that list with _separator.
                    If str_lic_start_end.Contains(user_code_entered) Then Return False
                    str_lic_start_end &= _separator & user_code_entered

                    ' The end time is the current UTC time plus the matched number of calendar
                    ' months, converted to rounded seconds since the epoch, like the start time.
                    Dim new_licence_end_span As TimeSpan = DateTime.UtcNow.AddMonths(lic_config_list(k)) - New DateTime(1970, 1, 1)
                    Dim new_licence_begin_time_str As String = Math.Round(time_span.TotalSeconds).ToString
                    Dim new_licence_end_time_str As String = Math.Round(new_licence_end_span.TotalSeconds).ToString
                    Dim ss As String = CommonLibVB.CryptEngine.Decrypt_Decompress_ByteArray_To_Text(b_standard)
                    ' Header line carrying the code and the start and end seconds, followed by the
                    ' template text.
                    ss = _lic_header & CurSoftwareCode() _
                        & _lic_time_check & new_licence_begin_time_str _
                        & _lic_time_end & new_licence_end_time_str _
                        & vbCrLf & ss
                    Try
                        ' The file is written first, so a failed write leaves the stored times and
                        ' used-code list unchanged.
                        If Not CommonLibVB.CryptEngine.Compress_Encrypt_Text_To_File(ss, NomeFileUser) Then Return False
                        ' Start time becomes the first lower bound for CheckLicensesTime, the end
                        ' time becomes the expiry, and the used-code list is saved last.
                        _usersettings.Save_Crypted_TimeLicInfo(StrDaysLeft(0), new_licence_begin_time_str)
                        _usersettings.Save_Crypted_TimeLicInfo(StrDaysLeft(1), new_licence_end_time_str)
                        _usersettings.Save_Crypted_TimeLicInfo(StrDaysLeft(2), str_lic_start_end)
                        Return True
                    Catch ex As Exception
                        Return False
                    End Try
                End If
            Next
        Next
        Return False
    End Function
    ''' <summary>
    ''' Exports the installed user license. It returns False when there is none or the copy fails.
    ''' </summary>
    Public Function LicenseCopyTo(ByVal nome_file As String) As Boolean
        If System.IO.File.Exists(NomeFileUser) Then
            Try
                System.IO.File.Copy(NomeFileUser, nome_file, True)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End If
        Return False
    End Function
    ''' <summary>
    ''' Returns True only when the user file existed and was removed. LicenseReset_CheckTime relies
    ''' on this to choose between reloading the licenses and applying defaults.
    ''' </summary>
    Public Function LicenseDelete() As Boolean
        If System.IO.File.Exists(NomeFileUser) Then
            Try
                System.IO.File.Delete(NomeFileUser)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End If
        Return False
    End Function
End Class
End Namespace
