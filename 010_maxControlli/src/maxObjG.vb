' Describes one generated UI object and converts between that description and its encoded object
' name. A name consists of an 8-character prefix (control, label or panel label), then the type
' padded with underscores to CONTROL_NAME_LEN + 1 characters, then a 4-character PAR_/VAR_/LBL_
' suffix, then the id. The string constructor decodes such a name with ParseNome. The other
' constructors set NomeID and TipoComponente, and that setter derives the mode from
' SysVarCtrl.IsParametro. The name, suffix and type-test properties all read the resulting m_tipo
' and m_mode, and Reset puts the object into the invalid Errore state.
Option Explicit On
Option Strict On
Option Infer On
Imports CommonLibVB

Public Class maxObjG
    ''' <summary>
    ''' Errore is both the default of m_mode and the value Reset sets, and IsValid rejects it.
    ''' </summary>
    Public Enum ModeList
        Variabile = 0
        Parametro = 1
        PanelLabel = 2
        Errore = -1
    End Enum

#Region "puro, OGGETTI"
    Public Const PREFIX__CNAME As String = "MaxCtrl_" '+ctrl type
    Public Const PREFIX__LABEL As String = "MaxLbel_"
    Public Const PREFIX__PALBL As String = "MaxPlbl_"
    Public Const PREFIX__PANEL As String = "MaxPnel_"
    Public Const PREFIX__ICONA As String = "MaxIcon_"
    Public Const PREFIX__WNDOW As String = "MaxWndw_"
    Public Const PANNELLO_TOP_NAME As String = PREFIX__PANEL + "pannello_top"

    ''' <summary>
    ''' ParseNome reads every suffix with SUFFIX_PAR.Length, so all three suffixes must keep the
    ''' same length.
    ''' </summary>
    Public Const SUFFIX_LBL As String = "LBL_"
    Public Const SUFFIX_PAR As String = "PAR_"
    Public Const SUFFIX_VAR As String = "VAR_"
#End Region

#Region " CONTROL NAME LEN "
    ''' <summary>
    ''' The type field of a name is CONTROL_NAME_LEN + 1 characters wide, both when a name is built
    ''' and when it is parsed.
    ''' </summary>
    Public Const CONTROL_NAME_LEN As Integer = 16
#End Region

#Region "INNER"
    ''' <summary>
    ''' IsStretchAllowed matches these types exactly, letter case included, and ignores the mode.
    ''' </summary>
    Private Shared TipiStretch() As String = {
        StringTable.fd(25322),
        StringTable.fd(25340),
        StringTable.fd(25223),
        StringTable.fd(25229),
        "table",
        StringTable.fd(25232),
        StringTable.fd(25244),
        StringTable.fd(25240),
        StringTable.fd(25253),
        StringTable.fd(25260),
        StringTable.fd(25258),
        StringTable.fd(25264)
    }

    ''' <summary>
    ''' Read by CanHaveDep, and by the TipoComponente setter, which forces these types to Parametro.
    ''' </summary>
    Private Shared TipiConDipendenze() As String = {
        "combobox",
        "checkbox"
    }

    Private m_nomeID As String
#End Region

    Public Sub New()
        Reset()
    End Sub

#Region "accetta, nome_oggetto"
    ''' <summary>
    ''' Only names with the control, label or panel-label prefix are decoded. Any other prefix,
    ''' including the panel, icon and window prefixes, leaves the object reset and invalid. The mode
    ''' then comes from the encoded suffix, not from SysVarCtrl.
    ''' </summary>
    Public Sub New(nome_oggetto As String)
        If nome_oggetto.StartsWith(PREFIX__CNAME) Then
            m_isEtichetta = False
            m_isPanelLabel = False
            ParseNome(nome_oggetto, PREFIX__CNAME)
        ElseIf nome_oggetto.StartsWith(PREFIX__LABEL) Then
            m_isEtichetta = True
            m_isPanelLabel = False
            ParseNome(nome_oggetto, PREFIX__LABEL)
        ElseIf nome_oggetto.StartsWith(PREFIX__PALBL) Then
            m_isEtichetta = False
            m_isPanelLabel = True
            ParseNome(nome_oggetto, PREFIX__PALBL)
        Else
            Reset()
        End If
    End Sub
#End Region
#Region "accetta, nome_id, tipo_componente_from_file, is_etichetta, is_panel_label:=false"
    ''' <summary>
    ''' When is_panel_label is set, the type text is ignored and the mode becomes PanelLabel.
    ''' Otherwise the type text must be numeric, because CShort turns it into the code passed to
    ''' SysVarCtrl.FindText.
    ''' </summary>
    Public Sub New(
                   nome_id As String,
                   tipo_componente_from_file As String,
                   is_etichetta As Boolean,
                   Optional is_panel_label As Boolean = False
                  )
        If is_panel_label Then
            NomeID = nome_id
            TipoComponente = "PanelLabel"
            IsEtichetta = False
            IsPanelLabel = True

        Else
            ' NomeID is set before TipoComponente. If the setter resets on an unrecognised type,
            ' the id just assigned is cleared too and the object becomes invalid, while the flags
            ' assigned afterwards still apply.
            NomeID = nome_id

            '1) ottieni nome preciso tipo componente - se esiste
            Dim tipo_componente As String = SysVarCtrl.FindText(CShort(tipo_componente_from_file))

            '2) crea / imposta componente
            TipoComponente = tipo_componente '"table" '"combobox"
            IsEtichetta = is_etichetta
            IsPanelLabel = False
        End If

    End Sub
#End Region
#Region "accetta, nome_id, tipo_componente"
    Public Sub New(
                   nome_id As String,
                   tipo_componente As String
                  )
        ' Uses the same order as the constructor above, so an unrecognised type also wipes this
        ' id.
        NomeID = nome_id
        TipoComponente = tipo_componente
        IsEtichetta = False
        IsPanelLabel = False
    End Sub

#End Region

    Public Property NomeID As String
        Get
            Return m_nomeID
        End Get
        Set(value As String)
            m_nomeID = value
        End Set
    End Property

    Public Property TipoComponente As String
        Get
            Return m_tipo
        End Get
        Set(value As String)
            ' The stored type has its commas removed, but the checks below compare the unmodified
            ' value.
            m_tipo = value.Replace(",", "")

            ' A PanelLabel type skips the SysVarCtrl lookup entirely.
            If value = "PanelLabel" Then
                m_mode = ModeList.PanelLabel
                Exit Property
            End If

            ' "table", "combobox" and "checkbox" are parameter types that SysVarCtrl does not list.
            Dim parametro As Short = SysVarCtrl.IsParametro(value)
            If value = "table" OrElse TipiConDipendenze.Contains(value) Then parametro = 1
            ' A result of 0 gives Variabile and 1 gives Parametro. Any other result calls Reset,
            ' which clears NomeID and both flags as well as the mode.
            Select Case parametro
                Case 0
                    m_mode = ModeList.Variabile '"max_par_var()"
                Case 1
                    m_mode = ModeList.Parametro '"max_par_par()"
                Case Else
                    'errore parser
                    Reset()
            End Select
        End Set
    End Property

    Public ReadOnly Property TipoComponenteId As IdControl
        Get
            ' Converts the SysVarCtrl.FindId result for the current type into an IdControl value.
            Return CType(SysVarCtrl.FindId(TipoComponente), IdControl)
        End Get
    End Property

    Public Property IsEtichetta As Boolean
        Get
            Return m_isEtichetta
        End Get
        Set(value As Boolean)
            m_isEtichetta = value
        End Set
    End Property

    Public Property IsPanelLabel As Boolean
        Get
            Return m_isPanelLabel
        End Get
        Set(value As Boolean)
            m_isPanelLabel = value
        End Set
    End Property

    Public ReadOnly Property IsValid As Boolean
        Get
            ' VB string equality treats Nothing as "", so an id or type that was never set also
            ' counts as missing.
            If m_nomeID = "" Then Return False
            If m_tipo = "" Then Return False
            If m_mode = ModeList.Errore Then Return False
            Return True
        End Get
    End Property

    Public ReadOnly Property NomeOggetto As String
        Get
            ' A panel label takes precedence over a label, and a label over the plain control
            ' name.
            If IsPanelLabel Then Return NomePanelLabel
            If IsEtichetta Then Return NomeEtichetta
            Return NomeComponente
        End Get
    End Property

    Public ReadOnly Property NomeComponente As String
        Get
            If IsValid Then
                ' The result must have the layout ParseNome decodes, so AddTrailingChar has to
                ' yield exactly CONTROL_NAME_LEN + 1 characters here. Every mode other than
                ' Parametro, PanelLabel included, gets VAR_. An invalid object yields "".
                Dim ris As String = PREFIX__CNAME +
                                    Utils.AddTrailingChar(m_tipo, "_"c, CONTROL_NAME_LEN + 1)
                'aggiunge il suffisso par / var
                If IsParametro Then
                    ris += SUFFIX_PAR
                Else
                    ris += SUFFIX_VAR
                End If

                Return ris + m_nomeID
            End If

            Return ""
        End Get
    End Property

    Public ReadOnly Property NomeEtichetta As String
        Get
            If IsValid Then
                ' Uses the same layout as NomeComponente but with the label prefix.
                Dim ris As String = PREFIX__LABEL +
                                    Utils.AddTrailingChar(m_tipo, "_"c, CONTROL_NAME_LEN + 1)

                'aggiunge il suffisso par / var
                If IsParametro Then
                    ris += SUFFIX_PAR
                Else
                    ris += SUFFIX_VAR
                End If

                Return ris + m_nomeID
            End If

            Return ""
        End Get
    End Property

    Public ReadOnly Property NomePanelLabel As String
        Get
            If IsValid Then
                ' Always uses the LBL_ suffix, whatever the mode.
                Return PREFIX__PALBL +
                       Utils.AddTrailingChar(m_tipo, "_"c, CONTROL_NAME_LEN + 1) + SUFFIX_LBL + m_nomeID
            End If

            Return ""
        End Get
    End Property

    Public ReadOnly Property Mode As ModeList
        Get
            Return m_mode
        End Get
    End Property

    Public ReadOnly Property GetSuffix As String
        Get
            Dim ris As String = ""
            Select Case m_mode
                Case ModeList.PanelLabel
                    ris = SUFFIX_LBL

                Case ModeList.Parametro
                    ris = SUFFIX_PAR

                Case ModeList.Variabile
                    ris = SUFFIX_VAR

            End Select

            ' Drops the trailing underscore, so "PAR_" becomes "PAR". Errore yields "".
            Return ris.TrimEnd("_"c)
        End Get
    End Property

    Public ReadOnly Property GetSuffixDescription As String
        Get
            ' Each description starts with a space; Errore yields "".
            Dim ris As String = ""
            Select Case m_mode
                Case ModeList.PanelLabel
                    ris = " Etichetta"

                Case ModeList.Parametro
                    ris = " Parametro"

                Case ModeList.Variabile
                    ris = " Variabile"

            End Select

            Return ris
        End Get
    End Property

    Public ReadOnly Property GetSuffixColor As Drawing.Color
        Get
            Select Case m_mode
                Case ModeList.PanelLabel
                    Return Drawing.Color.Blue

                Case ModeList.Parametro
                    Return Drawing.Color.Red

                Case ModeList.Variabile
                    Return Drawing.Color.Green

                Case Else
                    ' Black marks the Errore state.
                    Return Drawing.Color.Black
            End Select
        End Get
    End Property

    Public ReadOnly Property IsParametro As Boolean
        Get
            Return m_mode = ModeList.Parametro
        End Get
    End Property

    Public ReadOnly Property IsVariabile As Boolean
        Get
            Return m_mode = ModeList.Variabile
        End Get
    End Property

    Public ReadOnly Property IsTable As Boolean
        Get
            ' Returns True only in Parametro mode, so a parsed name with VAR_ and type "table"
            ' reports False. The setter forces table, combobox and checkbox to Parametro, so
            ' assigning any of them through TipoComponente makes the matching test true.
            Select Case m_mode
                Case ModeList.Parametro
                    Return m_tipo = "table"

                Case Else
                    Return False
            End Select
        End Get
    End Property

    Public ReadOnly Property IsComboBox As Boolean
        Get
            Select Case m_mode
                Case ModeList.Parametro
                    Return m_tipo = "combobox"

                Case Else
                    Return False
            End Select
        End Get
    End Property

    Public ReadOnly Property IsCheckBox As Boolean
        Get
            Select Case m_mode
                Case ModeList.Parametro
                    Return m_tipo = "checkbox"

                Case Else
                    Return False
            End Select
        End Get
    End Property

    Public ReadOnly Property IsStretchAllowed As Boolean
        Get
            Dim x As Integer
            ' Unlike IsTable, this test ignores the mode.
            For x = 0 To TipiStretch.Length - 1
                If m_tipo = TipiStretch(x) Then Return True
            Next

            Return False
        End Get
    End Property

    Public ReadOnly Property CanHaveDep As Boolean
        Get
            Dim x As Integer
            ' Unlike IsComboBox and IsCheckBox, this matches combobox or checkbox in any mode.
            For x = 0 To TipiConDipendenze.Length - 1
                If m_tipo = TipiConDipendenze(x) Then Return True
            Next

            Return False
        End Get
    End Property

#Region "INNER"
    ''' <summary>
    ''' For example, "MaxCtrl_combobox_________PAR_speed" gives the 17 characters after the
    ''' 8-character prefix, which trim to "combobox". It then reads "PAR_" at offset 25 as Parametro
    ''' and removes the first 29 characters, leaving the id "speed". A name too short for these
    ''' offsets throws inside the Try and ends in Reset.
    ''' </summary>
    Private Sub ParseNome(nome As String, prefix As String)
        Try
            'UNA VOLTA RIMOSSO IL PREFISSO SIAMO CERTI
            'DI ALMENO 16 CARATTERI +1 (ovvero =17)
            Dim ris As String = nome.Substring(prefix.Length, CONTROL_NAME_LEN + 1)
            ' Trim removes underscores at both ends, so a type that starts with '_' loses it.
            m_tipo = ris.Trim("_"c)

            'controlla par / var
            Dim suffix As String = nome.Substring(prefix.Length + CONTROL_NAME_LEN + 1,
                                                  SUFFIX_PAR.Length
                                                 )
            ' An unknown suffix leaves the type and id filled but sets Errore, so IsValid is
            ' False.
            If suffix = SUFFIX_PAR Then
                m_mode = ModeList.Parametro
            ElseIf suffix = SUFFIX_VAR Then
                m_mode = ModeList.Variabile
            ElseIf suffix = SUFFIX_LBL Then
                m_mode = ModeList.PanelLabel
            Else
                m_mode = ModeList.Errore
            End If

            m_nomeID = nome.Remove(0, prefix.Length +
                               CONTROL_NAME_LEN + 1 +
                               SUFFIX_PAR.Length
                            )
        Catch ex As Exception
            ' Reset also clears the flags the constructor set before calling ParseNome, so a
            ' malformed label name ends up not flagged as a label.
            Reset()
        End Try
    End Sub

    Private Sub Reset()
        m_nomeID = ""
        m_isEtichetta = False
        m_isPanelLabel = False

        m_tipo = ""
        m_mode = ModeList.Errore
    End Sub

    Private m_tipo As String
    Private m_isEtichetta As Boolean = False
    Private m_isPanelLabel As Boolean = False
    Private m_mode As ModeList = ModeList.Errore
#End Region
End Class
