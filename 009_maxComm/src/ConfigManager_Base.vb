' Loads, creates, copies, moves and deletes named configuration files, each held in memory as a
' DataSet with one table per Section value, and turns their tables into control lists and
' bit-packed frame layouts. Every file operation first passes the name through the LicenseManager
' authorization check, then Open_DsOnly or Add rebuilds _ds and calls MakeDefaultSections so that
' every expected table exists. After that the Setup default property and FixedPanel read and write
' single fields in row 0 of their tables, and the Setup* properties parse option tokens out of
' Option1 and Option2. The shared folder and release fields are overwritten by each constructor
' call, so every instance uses the values passed last.
Imports System.IO
Imports max_Controlli
Imports CommonLibVB

Public Class ConfigManager_Base

#Region " ENUM "
    ''' <summary>
    ''' List of frame fields in the order they were parsed, so the last item holds the highest byte
    ''' offset.
    ''' </summary>
    Public Class FrameItemCollection
        Inherits List(Of FrameItem)

        ''' <summary>
        ''' Frame length in bytes is the last item's Offset plus its Size; an empty list gives 0.
        ''' With items at offsets 0, 1 and 2 where the last is a 2-byte field, the result is 2 + 2 =
        ''' 4.
        ''' </summary>
        Public Function CalcNumBytes() As Integer
            Dim ret As Integer = 0
            If Me.Count Then
                ret = Me.Item(Me.Count - 1).Offset + Me.Item(Me.Count - 1).Size
            End If
            Return ret
        End Function
    End Class
    ''' <summary>
    ''' One field of a diagnostic frame: its byte position, its width in bytes and, for bit fields,
    ''' the mask that picks its bits out of that byte.
    ''' </summary>
    Public Class FrameItem

        Public Nome As String = ""
        Public Unit As String = ""
        Public Offset As Integer = 0
        Public Size As Integer = 1
        Public Signed As Boolean = False
        Public Mask As Byte = &HFF
        Public Visible As Boolean = True

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Recognised type tokens decide directly; any other token counts as unsigned only when it
        ''' starts with "U".
        ''' </summary>
        Private Function IsUnsigned(ByVal temp As String) As Boolean
            Select Case temp.ToUpper()
                Case "S8BIT", "S16BIT", "S32BIT"
                    Return False
                Case "U8BIT", "U16BIT", "U32BIT"
                    Return True
                Case Else
                    If temp.StartsWith("U") Then
                        Return True
                    Else
                        Return False
                    End If
            End Select
        End Function
        ''' <summary>
        ''' Width in bytes for a type token; an unrecognised token ending in "BIT" gives 1, one
        ''' ending in "BYTE" gives 4, anything else gives 0.
        ''' </summary>
        Private Function CalcSize(ByVal temp As String) As Byte
            Select Case temp.ToUpper()
                Case "S8BIT", "U8BIT"
                    Return 1
                Case "S16BIT", "U16BIT"
                    Return 2
                Case "S32BIT", "U32BIT"
                    Return 4
                Case Else
                    If temp.EndsWith("BIT") Then
                        Return 1
                    ElseIf temp.EndsWith("BYTE") Then
                        Return 4
                    Else
                        Return 0
                    End If
            End Select
        End Function
        ''' <summary>
        ''' Builds a field from tokens where parts(0) is the type, parts(1) the name and parts(4),
        ''' when present, the unit; the two ByRef cursors are advanced so consecutive calls lay
        ''' fields out one after another in the frame.
        ''' </summary>
        Public Sub New(ByVal parts() As String, ByRef p_current_offset As Integer, ByRef p_current_bit As Integer)
            Me.Nome = parts(1)
            If Me.Nome.Trim.ToUpper = "RESERVED" Then
                Me.Visible = False
            End If
            If parts.Length >= 5 Then
                Me.Unit = parts(4)
            End If
            ' The type token is matched in upper case, so "bit3" and "BIT3" behave the same.
            Dim temp As String = parts(0).Trim.ToUpper

            ' A "BITn" token packs n bits into the current byte; for example "BIT3" gives Val("3")
            ' = 3.
            If temp.StartsWith("BIT") Then
                Me.Size = 1
                Me.Signed = False
                Dim bit_len As Integer = Val(temp.Remove(0, 3))
                ' Only 1 to 7 bits are accepted, so one bit field never fills a whole byte on its
                ' own.
                If Not (bit_len >= 1 And bit_len <= 7) Then
                    Throw New Exception("Bit length under 1 and over 16")
                End If
                ' A field that would cross a byte boundary moves to bit 0 of the next byte: with 3
                ' bits already used, a 6-bit field needs 3 + 6 = 9 > 8, so the offset goes up by
                ' one.
                If p_current_bit + bit_len > 8 Then
                    p_current_bit = 0
                    p_current_offset += 1
                End If
                ' Sets bits current_bit through current_bit + bit_len - 1; a 3-bit field at bit 0
                ' gives &H07, a 6-bit field at bit 0 gives &H3F.
                Dim mask As Byte = 0
                For i As Integer = p_current_bit To p_current_bit + bit_len - 1
                    mask = mask Or (1 << i)
                Next
                Me.Mask = mask
                p_current_bit += bit_len
                Me.Offset = p_current_offset

            Else
                Me.Size = CalcSize(temp)
                Me.Signed = Not (IsUnsigned(temp))
                Me.Mask = &HFF
                ' A byte-sized field after bit fields starts on the next whole byte, because the
                ' partly used byte counts as consumed.
                If p_current_bit > 0 Then
                    p_current_bit = 0
                    p_current_offset += 1
                End If

                Me.Offset = p_current_offset
                ' Only byte-sized fields move the byte cursor past themselves; bit fields leave it
                ' on the byte they occupy.
                p_current_offset += Me.Size
            End If
        End Sub

    End Class
    ''' <summary>
    ''' Each name is also the DataSet table name, and MakeDefaultSections walks these values by
    ''' casting 0 to count - 1, so they must stay contiguous from zero.
    ''' </summary>
    Public Enum Section As Integer
        SETUP
        TABLE
        BUTTONBAR
        LAYOUT
        WINDOWS
        DIAG
        FIXEDPANEL
    End Enum
    ''' <summary>
    ''' Campi utilizzabili nella sezione setup
    ''' </summary>
    Public Enum FieldsSectionSetup As Integer
        ''' <summary>
        ''' Member names become column names in the SETUP table, and the order must match
        ''' SectionSetup_Default because MakeDefaultSection and CheckFields pair them by index.
        ''' </summary>
        ConfigName
        UtcDateCreation
        UtcDateModification
        ProgramRelease
        Bps
        Comment
        Option1
        Option2
        EnumDiagLista
        EnumDiagFrameContent
    End Enum
    ''' <summary>
    ''' Campi utilizzabili nella sezione fixed panel
    ''' </summary>
    Public Enum FieldsSectionFixedPanel As Integer
        ''' <summary>
        ''' Names become FIXEDPANEL column names and are paired by index with
        ''' SectionFixedPanel_Default, so both must keep the same order and length.
        ''' </summary>
        HEIGHT
        BGCOLOR1
        BGCOLOR2
        GRADIENTE
    End Enum
    ''' <summary>
    ''' Campi utilizzabili nella sezione windows
    ''' </summary>
    Public Enum FieldsSectionWindows As Integer
        ''' <summary>
        ''' Names are used as the WINDOWS table's column names when that table is created or
        ''' checked.
        ''' </summary>
        NAME
        TEXT
        X
        Y
        WIDTH
        HEIGHT
        PANELBACKCOLOR
        SIZEABLEBORDER
        FORMONTOP
        MOVEONMOUSEPASS
    End Enum
    ''' <summary>
    ''' Campi utilizzabili nella sezione Tabella
    ''' </summary>
    Public Enum FieldsSectionTabella As Integer
        NOME
        VALUE
        MIN
        MAX
        STEP_NUM
        STEP_DEN
        R_NUM
        R_DEN
        LSB_INT
        HEXTOENG
        ENGTOHEX
        FLAG_ABSOLUTE
        DESCR_LISTA
        UNITA_MISURA
        FLAG_SHOW
        FLAG_SHOW_END
    End Enum

    ''' <summary>
    ''' Campi utilizzabili nella sezione buttonbar
    ''' </summary>
    Public Enum FieldsSectionButtonBar As Integer
        ''' <summary>
        ''' Names are used as the BUTTONBAR table's column names when that table is created or
        ''' checked.
        ''' </summary>
        ID
        NAME
        TEXT
        IMAGE
        BGCOLOR1
        BGCOLOR2
        GRADIENTE
        UTENTE
    End Enum
#End Region

#Region " STATIC "
    ''' <summary>
    ''' When True, CheckSection only confirms that a table exists and has rows and skips the
    ''' per-field repair done by CheckFields.
    ''' </summary>
    Public Shared _enable_quick_check As Boolean = True
    ''' <summary>
    ''' Shared across all instances and replaced by each constructor call.
    ''' </summary>
    Public Shared _program_release As String = ""
    ''' <summary>
    ''' Prepended directly to file names by MakeFileName, so it has to end with a path separator.
    ''' </summary>
    Public Shared _config_folder_dat As String = ""
    ''' <summary>
    ''' Values are paired by index with FieldsSectionSetup. Because shared fields are initialized
    ''' before the constructor runs, the ProgramRelease slot holds the value _program_release had
    ''' then, and both dates are the moment the type was initialized; Set_SetupProgramRelease and
    ''' the date setters fill in current values later.
    ''' </summary>
    Public Shared SectionSetup_Default() As String = New String() {"", Date.UtcNow.ToString(Literals.DatePattern_CfgFile), Date.UtcNow.ToString(Literals.DatePattern_CfgFile), _program_release, "57600", "", "", "", "", ""}
    Public Shared SectionFixedPanel_Default() As String = New String() {"60", "Black", "Black", "FFTopBottom"}
    Public Const ENUM_DIAG_STR As String = "ENUM_DIAG"
#End Region

    ''' <summary>
    ''' Produces the text form that String2Color can read back through the same TypeDescriptor
    ''' converter.
    ''' </summary>
    Public Function Color2String(ByVal c As System.Drawing.Color) As String
        Return System.ComponentModel.TypeDescriptor.GetConverter(GetType(System.Drawing.Color)).ConvertToString(c)
    End Function
    ''' <summary>
    ''' Never throws: any parse failure gives Black.
    ''' </summary>
    Public Function String2Color(ByVal s As String) As System.Drawing.Color
        Try
            ' Text containing a period is split on commas, and exactly three parts are used as
            ' red, green and blue; any other count gives Black.
            If s.Contains(".") Then
                Dim splitted() As String = s.Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
                If splitted.Length = 3 Then
                    Dim col As System.Drawing.Color = System.Drawing.Color.FromArgb(CInt(splitted(0)), CInt(splitted(1)), CInt(splitted(2)))
                    Return col
                Else
                    Return Drawing.Color.Black
                End If
            Else
                ' Other text goes through the Color type converter, and a Nothing result becomes
                ' an empty default Color.
                Dim o As Object = System.ComponentModel.TypeDescriptor.GetConverter(GetType(System.Drawing.Color)).ConvertFromString(s)
                Dim col As System.Drawing.Color = If(o Is Nothing, New System.Drawing.Color, CType(o, System.Drawing.Color))
                Return col
            End If
        Catch ex As Exception
            Return Drawing.Color.Black
        End Try
    End Function

#Region " GENERIC "

    ''' <summary>
    ''' The release and folder are written into shared fields, so they apply to every instance;
    ''' InitVars then leaves this instance with no configuration open.
    ''' </summary>
    Public Sub New(ByVal program_release As String, ByVal config_folder_dat As String, ByRef lic As LicenseManager)
        _program_release = program_release
        _config_folder_dat = config_folder_dat
        _CurrentLicense = lic
        InitVars()
    End Sub
#End Region

#Region " GESTIONE TABELLE "
    ''' <summary>
    ''' In-memory configuration, one table per Section; the field accessors assume row 0 exists in
    ''' SETUP and FIXEDPANEL, which MakeDefaultSections guarantees.
    ''' </summary>
    Public _ds As DataSet
    Public _NomeConfig As String
    Public _IsOpen As Boolean
    Private _edit As Boolean
    Private _convertlist As tag_ConverterList
    Private _CurrentLicense As LicenseManager
    ''' <summary>
    ''' Converter list given to each control in ToControlloMaxList and ToControlloDiagList; it is
    ''' only stored here and has to be assigned before those calls.
    ''' </summary>
    Public Property Convertitori() As tag_ConverterList
        Get
            Return _convertlist
        End Get
        Set(ByVal value As tag_ConverterList)
            _convertlist = value
        End Set
    End Property
    Public ReadOnly Property CurrentLicense() As LicenseManager
        Get
            Return _CurrentLicense
        End Get
    End Property
    ''' <summary>
    ''' Clears the open state: an empty DataSet, no name, not open and not editing. Field accessors
    ''' on the empty DataSet throw until a configuration is opened or added.
    ''' </summary>
    Public Sub InitVars()
        _ds = New DataSet
        Me._NomeConfig = ""
        Me._IsOpen = False
        _edit = False
    End Sub
    ''' <summary>
    ''' Checks the file derived from the current _NomeConfig, so the name must be set before
    ''' calling.
    ''' </summary>
    Private Function ExistsConfig() As Boolean
        Dim ret As Boolean
        ret = File.Exists(Me.NomeFile)
        Return ret
    End Function
    ''' <summary>
    ''' Builds folder + name + ".dat" by plain concatenation, with no separator added.
    ''' </summary>
    Private Function MakeFileName(ByVal b As String) As String
        Return _config_folder_dat & b & ".dat"
    End Function
    ''' <summary>
    ''' Flag kept only for callers; InitVars resets it.
    ''' </summary>
    Public Property IsEditing() As Boolean
        Get
            Return _edit
        End Get
        Set(ByVal value As Boolean)
            _edit = value
        End Set
    End Property
    ''' <summary>
    ''' Restituisce <b>True</b> se la configurazione è stata trovata e caricata
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ConfigFound() As Boolean
        Get
            ' Only _NomeConfig is checked, so this is True as soon as Open_DsOnly or Add has set a
            ' name, even when the file then failed to load.
            Return Me._NomeConfig <> ""
        End Get
    End Property
    ''' <summary>
    ''' Restituisce il nome della configurazione caricata nel DataSet
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property NomeConfig() As String
        Get
            Return Me._NomeConfig
        End Get
    End Property

    ''' <summary>
    ''' Restituisce il nome del file della configurazione caricata
    ''' </summary>
    Public ReadOnly Property NomeFile() As String
        Get
            ' Follows _NomeConfig, so it changes whenever a new configuration name is set.
            Return MakeFileName(Me._NomeConfig)
        End Get
    End Property
    ''' <summary>
    ''' Lists authorized configurations in the folder, sorted by full path.
    ''' </summary>
    Public ReadOnly Property ConfigAvailable() As List(Of String)
        Get
            Dim ris() As String = IO.Directory.GetFiles(_config_folder_dat, "*.dat", SearchOption.TopDirectoryOnly)
            Array.Sort(ris)
            Dim out As New List(Of String)
            For Each s As String In ris
                Dim nome As String = IO.Path.GetFileNameWithoutExtension(s)
                ' Only base names exactly 32 characters long are considered configuration names.
                If nome.Length = 32 Then
                    If _CurrentLicense.IsConfigAuthorized(nome) Then
                        out.Add(nome)
                    End If
                End If
            Next
            Return out
        End Get
    End Property
    ''' <summary>
    ''' Opens the newest-sorting authorized configuration whose name starts with characters 0-6 of
    ''' the firmware name and ends with its characters 8-10. The firmware name needs at least 11
    ''' characters or Substring throws.
    ''' </summary>
    Public Function Search(ByVal nome_firmware As String) As Boolean
        ' State is cleared first, so a failed search leaves nothing open.
        InitVars()
        Dim ris() As String = IO.Directory.GetFiles(_config_folder_dat, "*.dat", SearchOption.TopDirectoryOnly)
        Array.Sort(ris)
        ' Files are pushed in sorted order, so Peek returns the match that sorts last.
        Dim last_maxbox_configurations As New Stack(72)
        Dim vers_fw As String = nome_firmware.Substring(0, 7)
        Dim data_fw As String = nome_firmware.Substring(8, 3)
        For Each s As String In ris
            Dim nome As String = IO.Path.GetFileNameWithoutExtension(s)
            If nome.StartsWith(vers_fw) And nome.EndsWith(data_fw) Then
                If _CurrentLicense.IsConfigAuthorized(nome) Then
                    last_maxbox_configurations.Push(s)
                End If
            End If
        Next
        ' Opening goes through Open, so the chosen file must also carry a matching ConfigName
        ' inside it to count as found.
        If last_maxbox_configurations.Count = 0 Then
            'nessun firmware compatibile trovato
            Return False
        Else
            'esistono delle configurazioni compatibili
            Return Open(Path.GetFileNameWithoutExtension(last_maxbox_configurations.Peek))
        End If
    End Function
    ''' <summary>
    ''' Funzione per il controllo di compatibilità tra una configurazione e il firmware
    ''' </summary>
    ''' <param name="fw_name"></param>
    ''' <param name="config_name"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CheckFirmwareAndConfigCompatibility(ByVal fw_name As String, ByVal config_name As String) As ConfigCompatibilityStatus
        ' Needs a configuration name of at least 11 characters. Full compatibility needs the
        ' firmware name to start with the configuration's first 7 characters and end with its
        ' characters 8-10; sharing only the first 2 characters gives the same-baseline result.
        Dim vers_fw As String = config_name.Substring(0, 2)
        Dim vers_base As String = config_name.Substring(0, 7)
        Dim data_base As String = config_name.Substring(8, 3)
        If fw_name.StartsWith(vers_base) And fw_name.EndsWith(data_base) Then
            Return ConfigCompatibilityStatus.FullyCompatible
        ElseIf fw_name.StartsWith(vers_fw) Then
            Return ConfigCompatibilityStatus.SameBaseLineButDifferentConfig
        Else
            Return ConfigCompatibilityStatus.NotCompatibleAtAll
        End If
    End Function
    ''' <summary>
    ''' Controlla la compatibilità tra la configurazione caricata e il firmware
    ''' </summary>
    ''' <param name="nome_config"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsCompatibleWith(ByVal nome_config As String) As ConfigCompatibilityStatus
        ' The argument is passed as the firmware name and the loaded configuration's name as the
        ' configuration, matching the parameter order of CheckFirmwareAndConfigCompatibility.
        If _IsOpen Then
            Return CheckFirmwareAndConfigCompatibility(nome_config, _NomeConfig)
        Else
            Return ConfigCompatibilityStatus.ConfigNotOpen
        End If

    End Function
    ''' <summary>
    ''' ConfigNotOpen is returned only by IsCompatibleWith, when nothing is loaded.
    ''' </summary>
    Public Enum ConfigCompatibilityStatus As Integer
        NotCompatibleAtAll
        SameBaseLineButDifferentConfig
        FullyCompatible
        ConfigNotOpen
    End Enum
    ''' <summary>
    ''' Loads the file, then accepts it only if the ConfigName stored inside equals the requested
    ''' name; a mismatch resets all state and returns False.
    ''' </summary>
    Public Function Open(ByVal nome_config As String) As Boolean
        If Open_DsOnly(nome_config) Then
            ' SetupConfigName reads the freshly loaded SETUP table, so this compares file content
            ' with the file name.
            If nome_config = SetupConfigName Then
                Return True
            End If
            InitVars()
            Return False
        End If
        ' When loading itself fails, state is not reset here and _NomeConfig keeps the requested
        ' name.
        Return False
    End Function
    ''' <summary>
    ''' Loads a file without checking its stored ConfigName, which lets CopyTo and MoveTo open a
    ''' copy that still carries the old name.
    ''' </summary>
    Private Function Open_DsOnly(ByVal nome_config As String) As Boolean
        ' An unauthorized name returns False and leaves the current DataSet untouched.
        If _CurrentLicense.IsConfigAuthorized(nome_config) Then
            Me._ds = New DataSet
            ' The name is set before the existence check because NomeFile and ExistsConfig are
            ' derived from it.
            Me._NomeConfig = nome_config
            Me._IsOpen = True
            ' A missing file or a read error leaves _IsOpen False, and Exit Function then returns
            ' the default False.
            If Me.ExistsConfig Then

                Try
                    DataSetManager.Read(Me._ds, Me.NomeFile)

                Catch ex As Exception
                    Me._IsOpen = False
                End Try
            Else
                Me._IsOpen = False
                Exit Function
            End If
            If Not _IsOpen Then
                Exit Function
            End If
            ' Adds any missing tables (and, with the quick check off, missing fields) so later
            ' accessors can rely on them.
            MakeDefaultSections()
            Return _IsOpen
        End If

        Return False
    End Function
    ''' <summary>
    ''' Creates an in-memory configuration with default sections for a name that has no file yet;
    ''' nothing is written to disk here.
    ''' </summary>
    Public Function Add(ByVal nome_config As String) As Boolean
        If _CurrentLicense.IsConfigAuthorized(nome_config) Then
            Me._ds = New DataSet
            Me._NomeConfig = nome_config
            'Vuol dire che esiste già una configurazione
            If Me.ExistsConfig Then
                ' An existing file makes Add fail and return the default False, but _ds has
                ' already been emptied and _NomeConfig set to the new name.
                Me._IsOpen = False
                Exit Function
            Else
                ' On an empty DataSet every section check fails, so all tables are built from
                ' scratch before the SETUP fields are written.
                Me.MakeDefaultSections()
                Me(FieldsSectionSetup.ConfigName) = nome_config
                Me(FieldsSectionSetup.Bps) = "57600"
                Me(FieldsSectionSetup.Comment) = ""
            End If

            Me._IsOpen = True
            Return Me._IsOpen
        End If
        Return False
    End Function
    Public ReadOnly Property IsOpen() As Boolean
        Get
            Return _IsOpen
        End Get
    End Property
    ''' <summary>
    ''' Copies the current file to a new authorized name and opens the copy in place of the current
    ''' configuration, renaming it only in memory. An unauthorized name falls through and returns
    ''' the default False.
    ''' </summary>
    Public Function CopyTo(ByVal nome_nuova_config As String) As Boolean
        If _CurrentLicense.IsConfigAuthorized(nome_nuova_config) Then
            Dim targetPath As String = MakeFileName(nome_nuova_config)
            'Controllo l'esistenza del file di destinazione
            If File.Exists(targetPath) Then
                'Vuol dire che esiste già una configurazione con quel nome: interrompo la copia
                Return False
            Else
                'copio il file
                Try
                    ' Overwrite is allowed but never happens, because the target was just checked
                    ' to be absent.
                    File.Copy(NomeFile, targetPath, True)
                Catch ex As Exception
                    Return False
                End Try
                'Apro la nuova configurazione
                If Not Open_DsOnly(nome_nuova_config) Then
                    ' If the copy can't be loaded, the file stays on disk and this instance is
                    ' left in the failed state Open_DsOnly leaves behind.
                    Return False
                End If
                'Aggiorno il nome della configurazione nel DataSet
                Me(FieldsSectionSetup.ConfigName) = nome_nuova_config
                ' Only the in-memory ConfigName changes; the copied file still holds the source
                ' name until it is saved elsewhere.
                Return True
            End If
        End If
    End Function
    ''' <summary>
    ''' Like CopyTo, but the source file is deleted after copying; a failed delete is ignored, so
    ''' both files can remain.
    ''' </summary>
    Public Function MoveTo(ByVal nome_nuova_config As String) As Boolean
        If _CurrentLicense.IsConfigAuthorized(nome_nuova_config) Then
            Dim targetPath As String = MakeFileName(nome_nuova_config)
            'Controllo l'esistenza del file di destinazione
            If File.Exists(targetPath) Then
                'Vuol dire che esiste già una configurazione con quel nome: interrompo la copia
                Return False
            Else
                'copio il file
                Try
                    ' NomeFile still refers to the source here because _NomeConfig changes only in
                    ' Open_DsOnly below.
                    File.Copy(NomeFile, targetPath, True)
                Catch ex As Exception
                    Return False
                End Try
                Try
                    ' Delete errors are swallowed so the move still proceeds to open the new file.
                    File.Delete(NomeFile)
                Catch ex As Exception

                End Try
                'Apro la nuova configurazione
                If Not Open_DsOnly(nome_nuova_config) Then
                    Return False
                End If
                'Aggiorno il nome della configurazione nel DataSet
                Me(FieldsSectionSetup.ConfigName) = nome_nuova_config
                Return True
            End If
        End If
    End Function
    ''' <summary>
    ''' Removes the current file and clears state; File.Delete does not throw for a missing file, so
    ''' an absent file still returns True.
    ''' </summary>
    Public Function Delete() As Boolean
        Try
            File.Delete(NomeFile)
        Catch ex As Exception
            Return False
        End Try
        InitVars()
        Return True
    End Function

    ''' <summary>
    ''' Restituisce il nome della configurazione (uguale al nome del file)
    ''' </summary>
    Public ReadOnly Property SetupConfigName() As String
        Get
            ' Reads the ConfigName stored inside the file, which Open compares with the file name.
            Return Me(FieldsSectionSetup.ConfigName)
        End Get
    End Property
    ''' <summary>
    ''' Restituisce il BPS della porta seriale in esame
    ''' </summary>
    Public ReadOnly Property SetupBps() As String
        Get
            Return Me(FieldsSectionSetup.Bps)
        End Get
    End Property
    ''' <summary>
    ''' Restituisce la prima opzione della Porta seriale in esame
    ''' </summary>
    Public ReadOnly Property SetupOption1() As String
        Get
            Return Me(FieldsSectionSetup.Option1)
        End Get
    End Property
    Public ReadOnly Property SetupOption2() As String
        Get
            Return Me(FieldsSectionSetup.Option2)
        End Get
    End Property
    ''' <summary>
    ''' Restituisce vero se è possibile effettuare il test degli iniettori
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property InjectorsTestActivated() As Boolean
        Get
            ' True whenever the "INIETTORI n" token in Option2 gives a number above zero.
            Return SetupNumInjectors > 0
        End Get
    End Property
    ''' <summary>
    ''' Indica la presenza della variabile Multisysvar nella tabella
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property SetupIsMultiSysVar() As Boolean
        Get
            ' Option flags like this one are tokens from Utils.XmlSplit on Option1 or Option2,
            ' compared after trimming and upper-casing, so matching ignores case and surrounding
            ' spaces.
            Dim ris As Boolean
            ' MULTISYSVAR is looked up in Option1; an empty field yields no tokens and so False.
            Dim spl() As String = Utils.XmlSplit(Me(ConfigManager_Base.FieldsSectionSetup.Option1))
            Dim i As Integer
            For i = 0 To spl.Length - 1
                Select Case spl(i).Trim.ToUpper
                    Case "MULTISYSVAR"
                        'Ho trovato l' opzione che mi serve
                        ris = True
                        Exit For
                End Select
            Next
            Return ris
        End Get
    End Property
    ''' <summary>
    ''' Indica la presenza della barra orizzontale
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property SetupHasHorizontalBar() As Boolean
        Get
            ' HORIZ_BAR is looked up in Option1.
            Dim ris As Boolean
            Dim spl() As String = Utils.XmlSplit(Me(ConfigManager_Base.FieldsSectionSetup.Option1))
            Dim i As Integer
            For i = 0 To spl.Length - 1
                Select Case spl(i).Trim.ToUpper
                    Case "HORIZ_BAR"
                        'Ho trovato l' opzione che mi serve
                        ris = True
                        Exit For
                End Select
            Next
            Return ris
        End Get
    End Property
    ''' <summary>
    ''' Restituisce la definizione della componete degli iniettori. Il valore di ritorno è 0 se non esiste la gestione degli iniettori
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property SetupNumInjectors() As Integer
        Get
            ' The first Option2 token starting with "INIETTORI " gives the count via Val of the
            ' rest, so "iniettori 4" gives 4; no token or a non-numeric rest gives 0.
            Dim ris As Integer
            Dim spl() As String = Utils.XmlSplit(Me(ConfigManager_Base.FieldsSectionSetup.Option2))
            For Each s As String In spl
                If s.Trim.ToUpper.StartsWith("INIETTORI ") Then
                    'Ho trovato l' opzione che mi serve
                    ris = Val(s.Trim.ToUpper.Replace("INIETTORI ", ""))
                    Exit For
                End If
            Next
            Return ris
        End Get
    End Property
    Public ReadOnly Property SetupCalibMgmDisable() As Boolean
        Get
            ' CALIB_MGM_DISABLE is looked up in Option2.
            Dim ris As Boolean
            Dim spl() As String = Utils.XmlSplit(Me(ConfigManager_Base.FieldsSectionSetup.Option2))
            Dim i As Integer
            For i = 0 To spl.Length - 1
                Select Case spl(i).Trim.ToUpper
                    Case "CALIB_MGM_DISABLE"
                        'Ho trovato l' opzione che mi serve
                        ris = True
                        Exit For
                End Select
            Next
            Return ris
        End Get
    End Property
    Public ReadOnly Property SetupHasTracDataMessage() As Boolean
        Get
            ' TRAC_DATA_MESSAGE is looked up in Option1, not Option2.
            Dim ris As Boolean
            Dim spl() As String = Utils.XmlSplit(Me(ConfigManager_Base.FieldsSectionSetup.Option1))
            Dim i As Integer
            For i = 0 To spl.Length - 1
                Select Case spl(i).Trim.ToUpper
                    Case "TRAC_DATA_MESSAGE"
                        'Ho trovato l' opzione che mi serve
                        ris = True
                        Exit For
                End Select
            Next
            Return ris
        End Get
    End Property
    Public ReadOnly Property SetupFirstParamReadDisable() As Boolean
        Get
            ' FIRST_PARAM_READ_DISABLE is looked up in Option2.
            Dim ris As Boolean
            Dim spl() As String = Utils.XmlSplit(Me(ConfigManager_Base.FieldsSectionSetup.Option2))
            Dim i As Integer
            For i = 0 To spl.Length - 1
                Select Case spl(i).Trim.ToUpper
                    Case "FIRST_PARAM_READ_DISABLE"
                        'Ho trovato l' opzione che mi serve
                        ris = True
                        Exit For
                End Select
            Next
            Return ris
        End Get
    End Property
    Public ReadOnly Property SetupFullParamInfo() As Boolean
        Get
            ' FULL_PARAM_INFO is looked up in Option2.
            Dim ris As Boolean
            Dim spl() As String = Utils.XmlSplit(Me(ConfigManager_Base.FieldsSectionSetup.Option2))
            Dim i As Integer
            For i = 0 To spl.Length - 1
                Select Case spl(i).Trim.ToUpper
                    Case "FULL_PARAM_INFO"
                        'Ho trovato l' opzione che mi serve
                        ris = True
                        Exit For
                End Select
            Next
            Return ris
        End Get
    End Property
    Public ReadOnly Property SetupHasEnumDiag() As Boolean
        Get
            ' A prefix match, because the ENUM_DIAG token carries a number after the space.
            Dim ris As Boolean
            Dim spl() As String = Utils.XmlSplit(Me(ConfigManager_Base.FieldsSectionSetup.Option2))
            For Each s As String In spl

                If s.Trim.ToUpper.StartsWith("ENUM_DIAG ") Then
                    'Ho trovato l' opzione che mi serve
                    ris = True
                    Exit For
                End If
            Next
            Return ris
        End Get
    End Property
    Public ReadOnly Property GetEnumDiagFreezeFrameNum() As Integer
        Get
            ' The number after "ENUM_DIAG " is read with Val, so "ENUM_DIAG 5" gives 5; without
            ' the token the result is 0.
            Dim ris As Integer
            Dim spl() As String = Utils.XmlSplit(Me(ConfigManager_Base.FieldsSectionSetup.Option2))
            For Each s As String In spl
                If s.Trim.ToUpper.StartsWith("ENUM_DIAG ") Then
                    'Ho trovato l' opzione che mi serve
                    Dim str As String = s.Trim.ToUpper.Replace("ENUM_DIAG ", "").Trim
                    If str = "" Then
                        ris = 2
                    Else
                        ris = Val(str)
                    End If

                    Exit For
                End If
            Next
            Return ris
        End Get
    End Property
    ''' <summary>
    ''' Parses EnumDiagFrameContent into frame fields. Entries are separated by '&amp;', text after
    ''' "//" is a comment, and each entry splits on tabs or '=' into type, name and optional further
    ''' tokens. Example "BIT3=A &amp; BIT6=B &amp; U16BIT=C": A is byte 0 mask &amp;H07, B moves to
    ''' byte 1 mask &amp;H3F, C starts at byte 2 with size 2, so CalcNumBytes gives 4.
    ''' </summary>
    Public Function GetEnumDiagFrameItems() As FrameItemCollection
        Dim items As New FrameItemCollection
        Dim content As String = Me.SetupEnumDiagFrameContent.Trim
        Dim byte_offset As Integer = 0
        Dim bit_offset As Integer = 0

        ' Empty entries between consecutive '&' are dropped by RemoveEmptyEntries.
        For Each x As String In content.Split(New Char() {"&"c}, StringSplitOptions.RemoveEmptyEntries)
            Dim temp As String = x.Trim
            Dim pos As Integer = temp.IndexOf("//")
            If pos >= 0 Then
                temp = temp.Substring(0, pos).Trim
            End If
            ' Tabs and '=' both separate tokens, and empty tokens are dropped, so runs of
            ' separators act as one.
            Dim bits() As String = temp.Split(New Char() {ControlChars.Tab, "="c}, StringSplitOptions.RemoveEmptyEntries)
            If bits.Length >= 2 Then

                ' The shared byte and bit cursors are passed ByRef so each FrameItem starts where
                ' the previous one ended.
                Dim item As New FrameItem(bits, byte_offset, bit_offset)
                items.Add(item)

            Else
                ' Any entry with fewer than two tokens aborts the whole parse, including one that
                ' is only a comment.
                Throw New Exception("ENUM_DIAG parameters not formatted correctly")
            End If
        Next

        Return items
    End Function
    ''' <summary>
    ''' Restituisce il commento della configurazione della maxbox
    ''' </summary>
    Public ReadOnly Property SetupComment() As String
        Get
            Return Me(FieldsSectionSetup.Comment)
        End Get
    End Property
    Public ReadOnly Property SetupCommentFirstLine() As String
        Get
            ' '&' separates comment lines; an empty comment gives "".
            Return Me(FieldsSectionSetup.Comment).Split("&"c)(0)
        End Get
    End Property
    ''' <summary>
    ''' Restituisce uno stringa contenente la data d creazione della configurazione
    ''' </summary>
    Public ReadOnly Property SetupUtcDateCreation() As String
        Get
            Return Me(FieldsSectionSetup.UtcDateCreation)
        End Get
    End Property
    Public ReadOnly Property SetupUtcDateModification() As String
        Get
            Return Me(FieldsSectionSetup.UtcDateModification)
        End Get
    End Property
    Public ReadOnly Property SetupEnumDiagLista() As String
        Get
            Return Me(ConfigManager_Base.FieldsSectionSetup.EnumDiagLista)
        End Get
    End Property
    Public ReadOnly Property SetupEnumDiagFrameContent() As String
        Get
            Return Me(ConfigManager_Base.FieldsSectionSetup.EnumDiagFrameContent)
        End Get
    End Property
    ''' <summary>
    ''' Restituisce il valore associato ad un campo della sezione setup.
    ''' </summary>
    ''' <param name="nome_param"></param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Default Public Property Setup(ByVal nome_param As FieldsSectionSetup) As String
        Get
            ' Default indexer over row 0 of the SETUP table: a missing column, or a value that
            ' can't become a String such as DBNull, reads as "".
            Dim ris As String
            Dim sect As String = Section.SETUP.ToString
            ' Outside the Try: a missing SETUP table or an empty one throws, so a configuration
            ' must be opened or added first.
            Dim dr As DataRow = _ds.Tables(sect).Rows(0)
            Dim nome_field As String = nome_param.ToString
            Try
                ris = dr(nome_field)
            Catch ex As Exception
                ris = ""
            End Try
            Return ris
        End Get
        Set(ByVal value As String)
            ' Writing a field that has no column creates the column and retries, so older files
            ' gain new fields when written.
            Dim sect As String = Section.SETUP.ToString
            Dim nome_field As String = nome_param.ToString
            Try
                _ds.Tables(sect).Rows(0).Item(nome_field) = value
            Catch ex As Exception
                'Aggiungo la colonna per il futuro
                _ds.Tables(sect).Columns.Add(nome_field, GetType(System.String))
                _ds.Tables(sect).Rows(0).Item(nome_field) = value
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Stamps the current release only when the field is blank, so files keep the release they were
    ''' created with.
    ''' </summary>
    Public Sub Set_SetupProgramRelease()
        If Me(FieldsSectionSetup.ProgramRelease).Trim = "" Then
            Me(FieldsSectionSetup.ProgramRelease) = _program_release
        End If

    End Sub
    ''' <summary>
    ''' Fills the creation date only once; an existing value is kept.
    ''' </summary>
    Public Sub Set_SetupUtcDateCreation()
        If Me(FieldsSectionSetup.UtcDateCreation).Trim = "" Then
            Me(FieldsSectionSetup.UtcDateCreation) = Date.UtcNow.ToString(Literals.DatePattern_CfgFile)
        End If

    End Sub
    ''' <summary>
    ''' Always overwritten with the current UTC time in the configuration file date pattern.
    ''' </summary>
    Public Sub Set_SetupUtcDateModification()
        Me(FieldsSectionSetup.UtcDateModification) = Date.UtcNow.ToString(Literals.DatePattern_CfgFile)

    End Sub
    ''' <summary>
    ''' Restituisce il valore associato ad un campo della sezione fixed panel.
    ''' </summary>
    ''' <param name="nome_param"></param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property FixedPanel(ByVal nome_param As FieldsSectionFixedPanel) As String
        Get
            ' Same rules as the Setup indexer, applied to row 0 of FIXEDPANEL.
            Dim ris As String
            Dim sect As String = Section.FIXEDPANEL.ToString
            Dim dr As DataRow = _ds.Tables(sect).Rows(0)
            Dim nome_field As String = nome_param.ToString
            Try
                ris = dr(nome_field)
            Catch ex As Exception
                ris = ""
            End Try
            Return ris
        End Get
        Set(ByVal value As String)
            Dim sect As String = Section.FIXEDPANEL.ToString
            Dim nome_field As String = nome_param.ToString
            Try
                _ds.Tables(sect).Rows(0).Item(nome_field) = value
            Catch ex As Exception
                'Aggiungo la colonna per il futuro
                _ds.Tables(sect).Columns.Add(nome_field, GetType(System.String))
                _ds.Tables(sect).Rows(0).Item(nome_field) = value
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Builds one control per TABLE row; columns missing from the row give "" for that value.
    ''' </summary>
    Public Function ToControlloMaxList() As tag_CONTROLLO_MAX_List
        Dim ctrlist As New tag_CONTROLLO_MAX_List
        Dim sect As String = Section.TABLE.ToString
        For Each dr As DataRow In _ds.Tables(sect).Rows
            ' Constructed with the license's power-limit setting, the same way as in
            ' MakeDefaultSection and CheckSection.
            Dim ctrl As New tag_CONTROLLO_MAX(_CurrentLicense.HasPowerLimits)
            For i As Integer = 0 To ctrl.CTRL_NAME.Length - 1
                Try
                    ctrl.value(i) = dr(ctrl.CTRL_NAME(i))
                Catch ex As Exception
                    ctrl.value(i) = ""
                End Try
            Next
            ctrlist.Add(ctrl)
        Next
        ' Runs only after every row is in the list, because TakeTableExtInfo receives the complete
        ' list.
        For n As Integer = 0 To ctrlist.Count - 1
            ctrlist.Items(n).TakeTableExtInfo(ctrlist)
            ctrlist.Items(n).TakeConverter(Me.Convertitori)
        Next
        ' Sorting comes last so the per-item setup above works on the list in table order.
        ctrlist.Sort()
        Return ctrlist
    End Function
    ''' <summary>
    ''' Finds a TABLE row by its NOME column and returns Nothing when no row matches.
    ''' </summary>
    Public Function SearchTableRow(ByVal nome As String) As DataRow
        Dim sect As String = Section.TABLE.ToString
        Dim pk(0) As DataColumn
        pk(0) = _ds.Tables(sect).Columns(tag_CONTROLLO_MAX.FieldsControlloMax.NOME.ToString)
        ' The key is set on every call; setting it fails if the column holds duplicate or null
        ' names.
        _ds.Tables(sect).PrimaryKey = pk
        Return _ds.Tables(sect).Rows.Find(nome)
    End Function
    ''' <summary>
    ''' Same as ToControlloMaxList for the DIAG table, without the table-wide info step.
    ''' </summary>
    Public Function ToControlloDiagList() As tag_CONTROLLO_DIAG_List
        Dim ctrlist As New tag_CONTROLLO_DIAG_List
        Dim sect As String = Section.DIAG.ToString
        For Each dr As DataRow In _ds.Tables(sect).Rows
            Dim ctrl As New tag_CONTROLLO_DIAG
            For i As Integer = 0 To ctrl.CTRL_NAME.Length - 1
                Try
                    ctrl.value(i) = dr(ctrl.CTRL_NAME(i))
                Catch ex As Exception
                    ctrl.value(i) = ""
                End Try
            Next
            ctrlist.Add(ctrl)
        Next
        For n As Integer = 0 To ctrlist.Count - 1
            ctrlist.Items(n).TakeConverter(Me.Convertitori)
        Next
        ctrlist.Sort()
        Return ctrlist
    End Function
    ''' <summary>
    ''' The DIAG table is keyed on the same column name as TABLE, taken from
    ''' FieldsControlloMax.NOME.
    ''' </summary>
    Public Function SearchDiagRow(ByVal nome As String) As DataRow
        Dim sect As String = Section.DIAG.ToString
        Dim pk(0) As DataColumn
        pk(0) = _ds.Tables(sect).Columns(tag_CONTROLLO_MAX.FieldsControlloMax.NOME.ToString)
        _ds.Tables(sect).PrimaryKey = pk
        Return _ds.Tables(sect).Rows.Find(nome)
    End Function
    ''' <summary>
    ''' Crea/Ricrea delle sezioni vuote nella configurazione senza uscire dal loop principale
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub MakeDefaultSection(ByVal s As Section)
        ' Replaces one section table with a fresh one, dropping any existing data in it.
        Dim sn As String = s.ToString
        Try
            ' Removing a table that doesn't exist throws, which is ignored so the same call also
            ' creates new tables.
            Me._ds.Tables.Remove(sn)
        Catch ex As Exception

        End Try
        Me._ds.Tables.Add(sn)
        ' Only SETUP and FIXEDPANEL get a single row filled with defaults; the other sections get
        ' columns only.
        Select Case s
            Case Section.SETUP
                Me._ds.Tables(sn).Rows.Add()
                Dim list() As String = System.Enum.GetNames(GetType(FieldsSectionSetup))
                ' Walks the defaults array and takes the enum name at the same index as the
                ' column.
                For i As Integer = 0 To SectionSetup_Default.Length - 1
                    Dim nome_field As String = list(i)
                    Me._ds.Tables(sn).Columns.Add(nome_field, GetType(System.String))
                    Me._ds.Tables(sn).Rows(0).Item(nome_field) = SectionSetup_Default(i)
                Next
            Case Section.FIXEDPANEL
                Me._ds.Tables(sn).Rows.Add()
                Dim list() As String = System.Enum.GetNames(GetType(FieldsSectionFixedPanel))
                For i As Integer = 0 To list.Length - 1
                    Dim nome_field As String = list(i)
                    Me._ds.Tables(sn).Columns.Add(nome_field, GetType(System.String))
                    Me._ds.Tables(sn).Rows(0).Item(nome_field) = SectionFixedPanel_Default(i)
                Next
            Case Section.TABLE
                ' Column names come from the control class itself, so the table always matches
                ' what ToControlloMaxList reads.
                Dim ctrl As New tag_CONTROLLO_MAX(_CurrentLicense.HasPowerLimits)
                For i As Integer = 0 To ctrl.CTRL_NAME.Length - 1
                    Dim nome_field As String = ctrl.CTRL_NAME(i)
                    Me._ds.Tables(sn).Columns.Add(nome_field, GetType(System.String))
                Next
            Case Section.DIAG
                Dim ctrl As New tag_CONTROLLO_DIAG
                For i As Integer = 0 To ctrl.CTRL_NAME.Length - 1
                    Dim nome_field As String = ctrl.CTRL_NAME(i)
                    Me._ds.Tables(sn).Columns.Add(nome_field, GetType(System.String))
                Next
            Case Section.BUTTONBAR
                Dim list() As String = System.Enum.GetNames(GetType(FieldsSectionButtonBar))
                For Each nome_field As String In list
                    Me._ds.Tables(sn).Columns.Add(nome_field, GetType(System.String))
                Next
            Case Section.WINDOWS
                Dim list() As String = System.Enum.GetNames(GetType(FieldsSectionWindows))
                For Each nome_field As String In list
                    Me._ds.Tables(sn).Columns.Add(nome_field, GetType(System.String))
                Next

            Case Section.LAYOUT
                Dim list() As String = System.Enum.GetNames(GetType(FieldsSectionLayout))
                For Each nome_field As String In list
                    Me._ds.Tables(sn).Columns.Add(nome_field, GetType(System.String))
                Next


        End Select

    End Sub
    ''' <summary>
    ''' Rebuilds every section that CheckSection reports as missing or empty, leaving valid ones
    ''' untouched.
    ''' </summary>
    Private Sub MakeDefaultSections()
        ' Relies on Section values running from 0 to count - 1.
        For i As Integer = 0 To System.Enum.GetNames(GetType(Section)).Length - 1
            Dim ok As Boolean = CheckSection(CType(i, Section))
            If Not ok Then
                MakeDefaultSection(CType(i, Section))
            End If
        Next
    End Sub
    ''' <summary>
    ''' Returns False when the table is missing or has no rows; an empty table is removed first so
    ''' MakeDefaultSection can rebuild it.
    ''' </summary>
    Private Function CheckSection(ByVal b As Section) As Boolean
        Dim sn As String = b.ToString
        'Controllo la presenza della tabelle relative alla configurazione
        Try
            ' Reading Columns.Count is a probe: the indexer throws when no table has this name.
            Dim count As Integer = _ds.Tables(sn).Columns.Count
        Catch ex As Exception
            'Vuol dire che la Tabella non esiste oppure non ha le colonne
            Return False
        End Try
        'Controllo le righe SE ESISTONO presenti nelle tabelle SETUP e LAYOUT
        Dim rows_count As Integer = _ds.Tables(sn).Rows.Count
        ' TABLE, DIAG, BUTTONBAR, WINDOWS and LAYOUT are created without rows, so if saved empty
        ' they are rebuilt each time a file is opened.
        If rows_count = 0 Then
            'Non esistono righe quindi ri entro nella fuznione riscrivendo le colonne
            _ds.Tables.Remove(_ds.Tables(sn))
            Return False
        End If
        ' With the quick check on, a table that has rows is accepted without checking its columns.
        If _enable_quick_check Then
            Return True
        End If
        'Controllo tutti i campi previsti e non presenti li aggiungo
        Select Case b
            ' The setup and fixed panel checks pass default values; the others fill missing fields
            ' with "".
            Case Section.SETUP
                CheckFields(sn, System.Enum.GetNames(GetType(FieldsSectionSetup)), SectionSetup_Default)
            Case Section.FIXEDPANEL
                CheckFields(sn, System.Enum.GetNames(GetType(FieldsSectionFixedPanel)), SectionFixedPanel_Default)
            Case Section.TABLE
                Dim c As New tag_CONTROLLO_MAX(_CurrentLicense.HasPowerLimits)
                CheckFields(sn, c.CTRL_NAME)
            Case Section.DIAG
                Dim c As New tag_CONTROLLO_DIAG
                CheckFields(sn, c.CTRL_NAME)
            Case Section.BUTTONBAR
                CheckFields(sn, System.Enum.GetNames(GetType(FieldsSectionButtonBar)))
            Case Section.WINDOWS
                CheckFields(sn, System.Enum.GetNames(GetType(FieldsSectionWindows)))
            Case Section.LAYOUT
                CheckFields(sn, System.Enum.GetNames(GetType(FieldsSectionLayout)))
        End Select
        Return True
    End Function
    ''' <summary>
    ''' Repairs row 0 only, for each expected field; v and the optional vv defaults are paired by
    ''' index.
    ''' </summary>
    Private Sub CheckFields(ByVal b As String, ByRef v() As String, Optional ByRef vv() As String = Nothing)
        For pos As Integer = 0 To v.Length - 1
            Dim cn As String = v(pos)
            Try
                ' Throws when the column is missing or its value can't become a String such as
                ' DBNull, and either case leads to repair.
                Dim temp As String = _ds.Tables(b).Rows(0).Item(cn)
            Catch ex As Exception
                Try
                    ' The column may already exist, as with a DBNull value, so a failed add is
                    ' ignored.
                    _ds.Tables(b).Columns.Add(cn, GetType(System.String))
                Catch exx As Exception

                End Try

                ' Any existing DBNull in row 0 is overwritten with the default here as well.
                If vv IsNot Nothing Then
                    _ds.Tables(b).Rows(0).Item(cn) = vv(pos)
                Else
                    _ds.Tables(b).Rows(0).Item(cn) = ""
                End If
            End Try
        Next
    End Sub
#End Region


End Class
