Imports System.Drawing.Drawing2D
Imports max_Controlli
Imports CommonLibVB

Public Class CustomGrid
    Inherits DataGridView

#Region "Variabili esterne"
    ''' <summary>
    ''' OpenNewForm copies this into the edit dialog's HelpInterpolaText just before showing each
    ''' dialog, so a change affects the next dialog opened, not one already open.
    ''' </summary>
    Public Property GridModHelpInterpolaText As String = "INTERPOLA SELEZIONE" ' Testo del bottone di interpolazione aggiuntivo nel form di modifica
#End Region

#Region "Variabili interne / properties"
    ''' <summary>
    ''' Drives the fading of touched cells. MainInit creates it with Interval = _touched_timeout *
    ''' _touched_step, which is 50 * 2 = 100 ms by default. GridStartTimer starts it, and
    ''' LocalTimer_Tick stops it once DecreaseTouched reports that no level changed.
    ''' </summary>
    Private WithEvents _LocalTimerF As Timer    ' timer loop

    ''' <summary>
    ''' Arms the timer: GridStartTimer starts it only while this is True. It is set by
    ''' CellTouchedEnabled = True and by BuildMatrix when both headers and the dot are on.
    ''' </summary>
    Dim LocalTimer_active As Boolean = False    ' is local timer active?

    ''' <summary>
    ''' Read only by OpenNewForm when the user targets a header area. NotEditable refuses to open
    ''' the dialog, OnlyPowerUserCanEdit opens it only if lic_manager.HasPowerLimits() returns True,
    ''' and AlwaysEditable opens it without a check.
    ''' </summary>
    Public Enum EditableHeadersMode
        NotEditable = 0
        AlwaysEditable = 1
        OnlyPowerUserCanEdit = 2
    End Enum

    ''' <summary>
    ''' Kind of a grid cell as reported by GetCellType. WhatIsIt picks its Limits and format string
    ''' from it, and ChangeSelectedValues picks the limits index and the event to raise.
    ''' </summary>
    Public Enum CellType
        StandardCell = 0
        HeaderRowCell = 1
        HeaderColCell = 2
        None = 3
        ' names the callers use: 001 (Row, Column) and Form_GridMod
        Row = HeaderRowCell
        Column = HeaderColCell
        RowsHeader = HeaderRowCell
        ColsHeader = HeaderColCell
        ''' <summary>
        ''' The aliases share the numeric values of the first four members, so a Select Case on
        ''' CellType matches an alias and its original alike. SelectedHeader equals None, which
        ''' ChangeHeaderValues takes as "decide from the current selection".
        ''' </summary>
        SelectedHeader = None
    End Enum

    ''' <summary>
    ''' Operation that ChangeSelectedValues applies to each target cell. SetTo, Add and AddPerc
    ''' compute from the typed value. The paste and undo modes read values from parsed text laid out
    ''' from the first target cell.
    ''' </summary>
    Public Enum GridCellChangeMode
        SetTo = 0
        Add = 1
        AddPerc = 2
        Paste = 3
        PasteAll = 4
        FromCanapeMap = 5
        Undo = 6
        ' Form_GridMod's names: set, offset, percent (-100..100) and "del" (no value, so 0)
        SetEqualToValue = SetTo
        OffsetAddValue = Add
        ''' <summary>
        ''' LinearValue maps to AddPerc, which computes w1 * v / 100 + w1. A cell holding 200 with v
        ''' = 10 becomes 220, and v = -100 gives 0.
        ''' </summary>
        LinearValue = AddPerc
        PasteClipboardData = Paste
        ''' <summary>
        ''' UserIngranaggio maps to SetTo, so it writes the typed value into every target cell.
        ''' </summary>
        UserIngranaggio = SetTo
    End Enum

    ''' <summary>
    ''' Bit flags that CalcDotX_Perc and CalcDotY_Perc OR into _dot_pos_mode. When both headers are
    ''' on, CalcDot_ShowPos waits for the sum 3, meaning both axes have a fresh value.
    ''' </summary>
    Private Const DOTPOS_IN_DOTXPERC As Byte = 1
    Private Const DOTPOS_IN_DOTYPERC As Byte = 2

    ''' <summary>
    ''' Stack of GetStateTxt snapshots. SaveUndoList pushes one before each edit, and UndoValues
    ''' pops the newest and replays it, so NumeroModifiche equals the number of snapshots still
    ''' held.
    ''' </summary>
    Dim _changelist As New List(Of String) ' Lista dei valori undo
    Dim _row_var_name As String = "" ' Nome della variabile di riga
    Dim _col_var_name As String = "" ' Nome della variabile di colonna
    Dim _row_par_name As String = "" ' Nome del parametro con gli assi delle righe
    Dim _col_par_name As String = "" ' Nome del parametro con gli assi delle colonne
    Dim _dot_color_var As String = "" ' Nome della variabile che definisce il colore del pallino
    Dim _is_licensed As Boolean = False ' Stato della certificazione della griglia
    Dim _rows_header_title As String = "" ' Titolo dell'header delle righe
    Dim _rows_header_unit As String = "" ' Unita di misura delle righe
    Dim _cols_header_title As String = "" ' Titolo dell'header delle colonne
    Dim _cols_header_unit As String = "" ' Unita di misura delle colonne
    Dim _is_editing As Boolean = False ' Stato della modifica
    Dim _dot_width As Integer = 15 ' Dimensione del pallino dell'operatore
    Dim _dot_gradient As LinearGradientMode = LinearGradientMode.ForwardDiagonal ' Modalita sfumatura del pallino
    Dim _dot_border_width As Integer = 1 ' Dimensione del bordo del pallino
    Dim _dot_border_color As Color = Color.Blue ' Colore del bordo del pallino dell'operatore
    Dim _dot_pos_perc As New PointF(0.0F, 0.0F) ' Posizione del punto in percentuale
    Dim _dot_value As Integer = 0 ' Indica il valore attuale del pallino se il colore è abilitato
    Dim _dot_color As Color = Color.SandyBrown ' Colore secondario del pallino
    Dim _dot_colors As Color() = New Color(-1) {} ' Array dei colori del pallino dell'operatore
    Dim _rows_header_fore_color As Color = Color.White
    Dim _rows_header_back_color As Color = Color.DarkGreen
    Dim _rows_header_font As New Font("Arial", 9.0F, FontStyle.Regular, GraphicsUnit.Point) ' Font dell'header delle righe
    Dim _cols_header_fore_color As Color = Color.White
    Dim _cols_header_back_color As Color = Color.DarkBlue
    Dim _cols_header_font As New Font("Arial", 9.0F, FontStyle.Regular, GraphicsUnit.Point) ' Font dell'header delle colonne
    Dim _cell_touched_color As Color = Color.Aqua ' Colore delle celle toccate dal pallino
    Dim _touched_timeout As Integer = 50 ' Base dei tempi del timer delle celle toccate
    Dim _cells_format As String = "0" ' Formato del testo delle celle
    Dim _cells_fore_color As Color = Color.Black
    Dim _cells_back_color As Color = Color.White
    Dim _cells_back_color_alt As Color = Color.White
    Dim _cells_font As New Font("Arial", 9.0F, FontStyle.Regular, GraphicsUnit.Point)
    ''' <summary>
    ''' Index i is axis point i, not grid row i; the grid shows it in column 1 of row i +
    ''' _grid_first_row. The GridNumRows and GridNumCols setters reallocate these arrays.
    ''' </summary>
    Dim _rows_header_values As String() = New String(0) {} ' Valori degli header delle righe. SONO A INDICI 0-based
    Dim _cols_header_values As String() = New String(0) {} ' Valori degli header delle colonne. SONO A INDICI 0-based
    Dim _grid_num_rows As Integer = 0 ' Numero di righe della matrice
    Dim _grid_num_cols As Integer = 0 ' Numero di colonne della matrice
    ''' <summary>
    ''' Indexed (row, column) in grid coordinates including header rows and columns, so
    ''' cell_values(r, c) matches Rows(r).Cells(c). InitCellValues sizes it to the whole grid.
    ''' </summary>
    Dim cell_values As TouchedCell(,) = New TouchedCell(0, 0) {} ' Stato delle celle toccate dal pallino
    Dim _cells_ready As Boolean = False ' Le celle toccate sono state inizializzate?
    Dim _cell_touched_enabled As Boolean = True
    ''' <summary>
    ''' X is the column and Y the row of the cell the dot was last in. (-1, -1) means no cell has
    ''' been touched yet, and then DotPosPerc touches only the current cell instead of tracing a
    ''' line.
    ''' </summary>
    Dim _last_touched As New Point(-1, -1)
    Dim _header_col_bounds As New Limits()
    Dim _header_row_bounds As New Limits()
    Dim _cell_bounds As New Limits()
    ''' <summary>
    ''' Offset between matrix indices and grid indices. BuildMatrix sets _grid_first_col to 2 when
    ''' row headers are on (title column 0 plus axis column 1) and _grid_first_row to 2 when column
    ''' headers are on; otherwise each is 0.
    ''' </summary>
    Dim _grid_first_col As Integer = 0 ' Prima colonna della matrice
    Dim _grid_first_row As Integer = 0 ' Prima riga della matrice
    Dim _cells_sfumato_enabled As Boolean = True
    Dim _cells_sfumato_color As Color = Color.Gray
    ''' <summary>
    ''' Brightness percentages for the value shading in SetCellsColor. The setters clamp both to
    ''' 0..100 and keep the minimum no greater than the maximum.
    ''' </summary>
    Dim _cellssfumatomin As Integer = 0
    Dim _cellssfumatomax As Integer = 60
    Dim _aux_text As String = ""
    Dim _auto_setup_mode As GridAutoSetupMode
    Dim _points_collection_mode As GridPointsCollectionMode
    ''' <summary>
    ''' OnPaint writes the dot's axis values into the title bands only when this is False. It starts
    ''' True.
    ''' </summary>
    Dim _hide_dot_values As Boolean = True
    ''' <summary>
    ''' Amount subtracted from each touched level on every tick. It also multiplies _touched_timeout
    ''' to give the timer interval.
    ''' </summary>
    Dim _touched_step As Integer = 2
    ''' <summary>
    ''' Set by ActivateSlowMode. While it is True, OnPaint draws no interpolated value and no axis
    ''' value texts.
    ''' </summary>
    Dim _slow_mode As Boolean = False
    ''' <summary>
    ''' X is the column and Y the row of the current cell. OnCellEnter keeps it and OnCellLeave
    ''' resets it to -1. Enter opens the dialog for this cell, and -1 makes OpenNewForm return at
    ''' once.
    ''' </summary>
    Dim last_key As New Point(-1, -1) ' Saves last key inserted
    ''' <summary>
    ''' Dot position in percent, computed from axis values but not yet shown. CalcDot_ShowPos or
    ''' UpdateDotPos copies it into DotPosPerc.
    ''' </summary>
    Dim _dot_pos_calc As New PointF(0.0F, 0.0F)
    Dim _dot_pos_mode As Byte = 0
    ''' <summary>
    ''' True while BuildMatrix adds rows and columns, so OnCellEnter does not clear selections for
    ''' cells entered during the rebuild.
    ''' </summary>
    Dim _is_building As Boolean = False
    ''' <summary>
    ''' Last axis values passed to CalcDotX_Perc and CalcDotY_Perc. OnPaint writes the interpolated
    ''' value in the corner only when both are non-blank.
    ''' </summary>
    Dim _dot_col_value As String = ""
    Dim _dot_row_value As String = ""
    ''' <summary>
    ''' Keeps LocalTimer_Tick from running again while a previous tick is still inside it.
    ''' </summary>
    Dim _timer_busy As Boolean = False
    Dim _editableheaders As EditableHeadersMode = EditableHeadersMode.AlwaysEditable    ' Gli header sono editabili?
    ''' <summary>
    ''' Raw strings last given to SetDotPos or RefreshDotPos. GetDotPosValue returns them unchanged.
    ''' </summary>
    Dim dot_pos_row As String = ""
    Dim dot_pos_col As String = ""

    Dim lic_manager As LicenseManager   ' Gestore licenze del prodotto
    Dim user_lang As UserLanguageXls
    Dim user_settings As UserSettings
    Dim cm As tag_CONTROLLO_MAX
    ''' <summary>
    ''' Construction arguments for the edit dialog. OpenNewForm uses them only when cm is Nothing,
    ''' and when both are Nothing the dialog is not opened.
    ''' </summary>
    Dim _grid_mod_args As IGridModArgs
    Dim _selected_bar_key As String

    Public Property EditableHeaders As EditableHeadersMode    ' Gli header sono editabili? Quest'opzione influisce su quanto viene visualizzato nel form di modifica
        Get
            Return _editableheaders
        End Get
        Set(value As EditableHeadersMode)
            _editableheaders = value
        End Set
    End Property

    ''' <summary>
    ''' Counts undo snapshots, one per call to SaveUndoList, not individual cells changed.
    ''' </summary>
    Public ReadOnly Property NumeroModifiche As Integer ' Numero delle modifiche effettuate sulla griglia
        Get
            Return _changelist.Count
        End Get
    End Property

    Public Property AutoSetupMode As GridAutoSetupMode
        Get
            Return _auto_setup_mode
        End Get
        Set(value As GridAutoSetupMode)
            _auto_setup_mode = value
        End Set
    End Property

    Public Property PointsCollectionMode As GridPointsCollectionMode
        Get
            Return _points_collection_mode
        End Get
        Set(value As GridPointsCollectionMode)
            _points_collection_mode = value
        End Set
    End Property

    Public Property IsLicensed As Boolean ' La griglia è certificata?
        Get
            Return _is_licensed
        End Get
        Set(value As Boolean)
            _is_licensed = value
        End Set
    End Property

    Public Property IsEditing As Boolean ' Stato della modifica
        Get
            Return _is_editing
        End Get
        Set(value As Boolean)
            _is_editing = value
        End Set
    End Property

    Public Property GridNumRows As Integer ' Numero di righe della matrice
        Get
            Return _grid_num_rows
        End Get
        Set(value As Integer)
            _grid_num_rows = value
            ' ReDim without Preserve discards every row axis value, so set GridNumRows before
            ' filling RowsHeaderValues and before BuildMatrix. A value of 0 gives ReDim(-1), an
            ' empty array.
            ReDim _rows_header_values(_grid_num_rows - 1)
            GridStartTimer()
        End Set
    End Property

    Public Property GridNumCols As Integer ' Numero di colonne della matrice
        Get
            Return _grid_num_cols
        End Get
        Set(value As Integer)
            _grid_num_cols = value
            ' Same rule as GridNumRows: set the column count first, then fill the column axis
            ' values.
            ReDim _cols_header_values(_grid_num_cols - 1)
            GridStartTimer()
        End Set
    End Property

    Public ReadOnly Property MultiSelection As Boolean ' Sono selezionate piu celle?
        Get
            Dim count As Integer = 0
            ' Scans from grid index 0, so selected header cells count too. It returns as soon as a
            ' second selected cell is found.
            For r As Integer = 0 To _grid_num_rows - 1 + _grid_first_row
                For c As Integer = 0 To _grid_num_cols - 1 + _grid_first_col
                    If Rows(r).Cells(c).Selected Then
                        count += 1
                        If count > 1 Then Return True
                    End If
                Next
            Next
            Return False
        End Get
    End Property

    Public ReadOnly Property SelectedValue As String ' Valore della prima cella selezionata
        Get
            ' Row-major scan from grid index 0, header cells included. The first selected cell
            ' found wins, and "" is returned when nothing is selected.
            For r As Integer = 0 To _grid_num_rows - 1 + _grid_first_row
                For c As Integer = 0 To _grid_num_cols - 1 + _grid_first_col
                    If Rows(r).Cells(c).Selected Then
                        Return CStr(Rows(r).Cells(c).Value)
                    End If
                Next
            Next
            Return ""
        End Get
    End Property

    Public ReadOnly Property SelectedCellType As CellType ' Tipo della prima cella selezionata
        Get
            ' Same scan order as SelectedValue. The type comes from GetCellType, and CellType.None
            ' is returned when nothing is selected.
            For r As Integer = 0 To _grid_num_rows - 1 + _grid_first_row
                For c As Integer = 0 To _grid_num_cols - 1 + _grid_first_col
                    If Rows(r).Cells(c).Selected Then
                        Return GetCellType(r, c)
                    End If
                Next
            Next
            Return CellType.None
        End Get
    End Property

    Public Property HeaderColBounds As Limits
        Get
            ' Limits that WhatIsIt reads for column axis values. The default Limits() is disabled,
            ' so values pass unclamped until a Limits built with the array or pair constructor is
            ' assigned.
            Return _header_col_bounds
        End Get
        Set(value As Limits)
            _header_col_bounds = value
        End Set
    End Property

    Public Property HeaderRowBounds As Limits
        Get
            Return _header_row_bounds
        End Get
        Set(value As Limits)
            _header_row_bounds = value
        End Set
    End Property

    Public Property CellBuonds As Limits
        Get
            Return _cell_bounds
        End Get
        Set(value As Limits)
            _cell_bounds = value
        End Set
    End Property

    Public Property CellsFormat As String
        Get
            Return _cells_format
        End Get
        Set(value As String)
            _cells_format = value
        End Set
    End Property

    Public Property CellsSfumatoEnabled As Boolean
        Get
            Return _cells_sfumato_enabled
        End Get
        Set(value As Boolean)
            _cells_sfumato_enabled = value
            SetCellsFont()
        End Set
    End Property

    Public Property CellsSfumatoColor As Color
        Get
            Return _cells_sfumato_color
        End Get
        Set(value As Color)
            _cells_sfumato_color = value
            SetCellsFont()
        End Set
    End Property

    Public Property CellsSfumatoMinGrad As Integer
        Get
            Return _cellssfumatomin
        End Get
        Set(value As Integer)
            ' Clamped to 0..100 and then to the current maximum: with the maximum at 60, setting
            ' 80 stores 60. To move both, raise the maximum before the minimum, or lower the
            ' minimum before the maximum.
            If value < 0 Then value = 0
            If value > 100 Then value = 100
            If value > _cellssfumatomax Then value = _cellssfumatomax
            _cellssfumatomin = value
            SetCellsFont()
        End Set
    End Property

    Public Property CellsSfumatoMaxGrad As Integer
        Get
            Return _cellssfumatomax
        End Get
        Set(value As Integer)
            ' Clamped to 0..100 and then raised to at least the current minimum. Each change
            ' restyles all matrix cells through SetCellsFont.
            If value < 0 Then value = 0
            If value > 100 Then value = 100
            If value < _cellssfumatomin Then value = _cellssfumatomin
            _cellssfumatomax = value
            SetCellsFont()
        End Set
    End Property

    Public Property CellsFont As Font
        Get
            Return _cells_font
        End Get
        Set(value As Font)
            ' Every cell style setter here reapplies fonts, colors and shading to all matrix cells
            ' through SetCellsFont. SetCellsFont returns early while the grid has no rows or
            ' columns.
            _cells_font = value
            SetCellsFont()
        End Set
    End Property

    Public Property CellsForeColor As Color
        Get
            Return _cells_fore_color
        End Get
        Set(value As Color)
            _cells_fore_color = value
            SetCellsFont()
        End Set
    End Property

    Public Property CellsBackColor As Color
        Get
            Return _cells_back_color
        End Get
        Set(value As Color)
            _cells_back_color = value
            SetCellsFont()
        End Set
    End Property

    Public Property CellsBackColorAlt As Color
        Get
            Return _cells_back_color_alt
        End Get
        Set(value As Color)
            _cells_back_color_alt = value
            SetCellsFont()
        End Set
    End Property

    Public Property CellTouchedColor As Color
        Get
            Return _cell_touched_color
        End Get
        Set(value As Color)
            _cell_touched_color = value
            SetCellTouchedColor()
        End Set
    End Property

    Public Property CellTouchedEnabled As Boolean
        Get
            Return _cell_touched_enabled
        End Get
        Set(value As Boolean)
            ' Only enabling arms the timer. Turning it off stops DotPosPerc from marking cells and
            ' OnCellPainting from filling them; levels already set are left as they are.
            _cell_touched_enabled = value
            If value Then
                LocalTimer_active = True
            End If
        End Set
    End Property

    Public Property CellTouchedTimeout As Boolean
        Get
            ' Reports whether the base fade interval is non-zero.
            Return _touched_timeout <> 0
        End Get
        Set(value As Boolean)
        End Set
    End Property

    Public ReadOnly Property CurrentColVarValue As String
        Get
            Return _dot_col_value
        End Get
    End Property

    Public ReadOnly Property CurrentRowVarValue As String
        Get
            Return _dot_row_value
        End Get
    End Property

    Public Property RowVarName As String ' Ritorna il nome della variabile alle righe
        Get
            Return _row_var_name
        End Get
        Set(value As String)
            _row_var_name = value
        End Set
    End Property

    Public ReadOnly Property RowVarNameWithUnit As String ' Ritorna il nome della variabile alle righe con l'unita di misura
        Get
            ' Joins name and unit as "name [unit]": RowVarName "speed" with RowsHeaderUnit "rpm"
            ' gives "speed [rpm]". With no unit, the name alone is returned.
            Dim ris As String = RowVarName
            If Not String.IsNullOrEmpty(RowsHeaderUnit) Then
                ris += " [" & RowsHeaderUnit & "]"
            End If
            Return ris
        End Get
    End Property

    Public Property ColVarName As String ' Restituisce il nome della variabile delle colonne
        Get
            Return _col_var_name
        End Get
        Set(value As String)
            _col_var_name = value
        End Set
    End Property

    Public ReadOnly Property ColVarNameWithUnit As String ' Ritorna il nome della variabile alle colonne con l'unita di misura
        Get
            Dim ris As String = ColVarName
            If Not String.IsNullOrEmpty(ColsHeaderUnit) Then
                ris += " [" & ColsHeaderUnit & "]"
            End If
            Return ris
        End Get
    End Property

    Public Property RowParName As String ' Ritorna il nome del parametro con gli assi delle righe
        Get
            Return _row_par_name
        End Get
        Set(value As String)
            _row_par_name = value
        End Set
    End Property

    Public Property ColParName As String ' Ritorna il nome del parametro con gli assi delle colonne
        Get
            Return _col_par_name
        End Get
        Set(value As String)
            _col_par_name = value
        End Set
    End Property

    Public Property RowsHeaderOn As Boolean = True ' Indica se visualizzare gli header per la riga
    Public Property RowsHeaderFormat As String = "0" ' Formato del testo degli header delle righe

    Public Property RowsHeaderValues As String() ' Valori degli header delle righe. SONO A INDICI 0-based
        Get
            Return _rows_header_values
        End Get
        Set(value As String())
            ' The array is stored as given, without resizing. BuildMatrix and ReBuildHeaders read
            ' indices 0 to GridNumRows - 1, so it must hold at least that many entries.
            _rows_header_values = value
        End Set
    End Property

    Public Property RowsHeaderFont As Font ' Font dell'header delle righe
        Get
            Return _rows_header_font
        End Get
        Set(value As Font)
            ' A font change also re-measures the header band sizes through AutoAdjustHeaders,
            ' because those sizes come from the height of "0" in the header fonts.
            _rows_header_font = value
            SetHeaderCellsColor()
            AutoAdjustHeaders()
        End Set
    End Property

    Public Property RowsHeaderForeColor As Color ' Colore del testo dell'header per le righe
        Get
            Return _rows_header_fore_color
        End Get
        Set(value As Color)
            _rows_header_fore_color = value
            SetHeaderCellsColor()
        End Set
    End Property

    Public Property RowsHeaderBackColor As Color ' Colore del background dell'header per le righe
        Get
            Return _rows_header_back_color
        End Get
        Set(value As Color)
            _rows_header_back_color = value
            SetHeaderCellsColor()
        End Set
    End Property

    ''' <summary>
    ''' Titolo da mostrare nell'header delle righe
    ''' </summary>
    Public Property RowsHeaderTitle As String
        Get
            Return _rows_header_title
        End Get
        Set(value As String)
            _rows_header_title = value
        End Set
    End Property

    ''' <summary>
    ''' Unita di misura da mostrare
    ''' </summary>
    Public Property RowsHeaderUnit As String
        Get
            Return _rows_header_unit
        End Get
        Set(value As String)
            _rows_header_unit = value
        End Set
    End Property

    Public Property ColsHeaderOn As Boolean = True ' Indica se visualizzare gli header per la colonne
    Public Property ColsHeaderFormat As String = "0" ' Formato del testo degli header delle colonne

    Public Property ColsHeaderValues As String() ' Valori degli header delle colonne. SONO TUTTI A INDICI 0-based
        Get
            Return _cols_header_values
        End Get
        Set(value As String())
            _cols_header_values = value
        End Set
    End Property

    Public Property ColsHeaderFont As Font ' Font dell'header delle colonne
        Get
            Return _cols_header_font
        End Get
        Set(value As Font)
            _cols_header_font = value
            SetHeaderCellsColor()
            AutoAdjustHeaders()
        End Set
    End Property

    Public Property ColsHeaderForeColor As Color ' Colore del testo dell'header per le colonne
        Get
            Return _cols_header_fore_color
        End Get
        Set(value As Color)
            _cols_header_fore_color = value
            SetHeaderCellsColor()
        End Set
    End Property

    Public Property ColsHeaderBackColor As Color ' Colore del background dell'header per le colonne
        Get
            Return _cols_header_back_color
        End Get
        Set(value As Color)
            _cols_header_back_color = value
            SetHeaderCellsColor()
        End Set
    End Property

    ''' <summary>
    ''' Titolo da mostrare nell'header delle colonne
    ''' </summary>
    Public Property ColsHeaderTitle As String
        Get
            Return _cols_header_title
        End Get
        Set(value As String)
            _cols_header_title = value
        End Set
    End Property

    ''' <summary>
    ''' Unita di misura da mostrare
    ''' </summary>
    Public Property ColsHeaderUnit As String
        Get
            Return _cols_header_unit
        End Get
        Set(value As String)
            _cols_header_unit = value
        End Set
    End Property

    Public Property DotColorVarName As String   ' Nome della variabile che definisce il colore del pallino
        Get
            Return _dot_color_var
        End Get
        Set(value As String)
            _dot_color_var = value
        End Set
    End Property

    ''' <summary>
    ''' When True, DrawDotArea fills the dot with DotColor(DotValue) instead of DotColor(0).
    ''' </summary>
    Public Property DotColorOn As Boolean = False ' Indica se la visualizzazione del colore del pallino è attiva
    Public Property DotEnabled As Boolean = True ' Indica se la visualizzazione del pallino dell'operatore è attiva

    Public Property DotValue As Integer ' Indica il valore del pallino se il colore è abilitato
        Get
            Return _dot_value
        End Get
        Set(value As Integer)
            ' GridIsTimerEnabled repaints only when the grid is visible, licensed and the timer is
            ' idle; a running timer repaints on its next tick.
            _dot_value = value
            GridIsTimerEnabled()
        End Set
    End Property

    ''' <summary>
    ''' Colore secondario del pallino
    ''' </summary>
    Public Property DotColorSecondary As Color
        Get
            Return _dot_color
        End Get
        Set(value As Color)
            _dot_color = value
            GridStartTimer()
        End Set
    End Property

    Default Public Property DotColor(ByVal color_num As Integer) As Color  ' Indica i colori del pallino
        Get
            ' Reading past the end of the array returns White, so an unset color does not throw
            ' for non-negative indices.
            If color_num <= _dot_colors.Length - 1 Then Return _dot_colors(color_num)
            Return Color.White
        End Get
        Set(value As Color)
            ' Writing past the end grows the array with ReDim Preserve. Setting DotColor(3) on an
            ' empty array gives four entries, with 0 to 2 left as the default Color.
            If _dot_colors.Length <= color_num Then
                ReDim Preserve _dot_colors(color_num)
            End If
            _dot_colors(color_num) = value
            GridStartTimer()
        End Set
    End Property

    Public Property DotBorderColor As Color ' Colore del bordo del pallino dell'operatore
        Get
            Return _dot_border_color
        End Get
        Set(value As Color)
            _dot_border_color = value
            GridStartTimer()
        End Set
    End Property

    Public Property DotWidth As Integer ' Dimensione del pallino dell'operatore
        Get
            Return _dot_width
        End Get
        Set(value As Integer)
            ' Clamped to 2..100 pixels. DotX and DotY subtract half of it so the dot centers on
            ' the computed point.
            If value < 2 Then value = 2
            If value > 100 Then value = 100
            _dot_width = value
            GridStartTimer()
        End Set
    End Property

    Public Property DotBorderWidth As Integer ' Dimensione del bordo del pallino
        Get
            Return _dot_border_width
        End Get
        Set(value As Integer)
            _dot_border_width = value
            GridStartTimer()
        End Set
    End Property

    Public Property DotGradientMode As LinearGradientMode ' Modalita sfumature del dot
        Get
            Return _dot_gradient
        End Get
        Set(value As LinearGradientMode)
            _dot_gradient = value
            GridStartTimer()
        End Set
    End Property

    ''' <summary>
    ''' Posizione del punto in percentuale
    ''' </summary>
    Public Property DotPosPerc As PointF
        Get
            Return _dot_pos_perc
        End Get
        Set(value As PointF)
            ' Each axis is clamped to 0..100 percent, so mouse positions over the headers or
            ' outside the grid map to the nearest edge.
            If value.X < 0 Then value.X = 0
            If value.Y < 0 Then value.Y = 0
            If value.X > 100 Then value.X = 100
            If value.Y > 100 Then value.Y = 100
            _dot_pos_perc = value
            ' Touch tracking runs only after InitCellValues has built cell_values. Before the
            ' first BuildMatrix, only the repaint below happens.
            If _cells_ready And _cell_touched_enabled Then
                Dim cella As Point = DotCell
                ' First position: only the current cell is touched, since there is no previous
                ' cell to draw a line from.
                If _last_touched.X = -1 And _last_touched.Y = -1 Then
                    cell_values(cella.Y, cella.X).Touch()
                ElseIf _last_touched = cella Then
                    cella_touch(cella)
                Else
                    ' The dot jumped across cells, so every cell on the straight line between the
                    ' previous and the current cell is touched too. Stepping along the axis with
                    ' the larger difference gives one touched cell per step, and the destination
                    ' cell is touched afterwards.
                    Dim s As Point = _last_touched, f As Point = cella
                    Dim line As New CellLine(s, f)
                    Dim dx As Integer = Math.Abs(f.X - s.X), dy As Integer = Math.Abs(f.Y - s.Y)
                    If dx > dy Then
                        TouchLineX(s, f, line)
                    Else
                        TouchLineY(s, f, line)
                    End If
                    cell_values(cella.Y, cella.X).Touch()
                End If
                _last_touched = cella
            End If
            ' Repaints so the dot, the crosshair and the touched colors follow the new position.
            GridIsTimerEnabled()
        End Set
    End Property

    Private Sub cella_touch(ByVal cella As Point)
        cell_values(cella.Y, cella.X).Touch()
    End Sub

    ''' <summary>
    ''' Pixel X of the dot's left edge. The percentage spans the client width to the right of the
    ''' two row header columns. With width 400, header columns totalling 60, 50 percent and dot
    ''' width 15, the result is 340 * 0.5 + 60 - 7.5 = 222.5.
    ''' </summary>
    Public ReadOnly Property DotX As Single   ' coordinata X del pallino sullo schermo
        Get
            Dim w1 As Single, w2 As Single
            If RowsHeaderOn Then
                ' With two or fewer columns there is no matrix column, so the result is 0. With
                ' exactly three, the dot stays at the left edge of the single matrix column.
                Select Case Columns.Count
                    Case 0 To 2
                        Return 0.0F
                    Case 3
                        Return Me.Columns(0).Width + Me.Columns(1).Width
                    Case Else
                        w1 = Me.ClientRectangle.Width - (Me.Columns(0).Width + Me.Columns(1).Width)
                        w2 = Me.Columns(0).Width + Me.Columns(1).Width
                End Select
            Else
                Select Case Columns.Count
                    Case 0, 1
                        Return 0.0F
                    Case Else
                        w1 = Me.ClientRectangle.Width
                        w2 = 0.0F
                End Select
            End If
            Return CSng(CSng(w1 * _dot_pos_perc.X / 100.0 + w2) - _dot_width / 2)
        End Get
    End Property

    Public ReadOnly Property DotY As Single   ' coordinata Y del pallino sullo schermo
        Get
            ' Same mapping as DotX on the vertical axis, below the two column header rows.
            Dim w1 As Single, w2 As Single
            If ColsHeaderOn Then
                Select Case Rows.Count
                    Case 0 To 2
                        Return 0.0F
                    Case 3
                        Return Me.Rows(0).Height + Me.Rows(1).Height
                    Case Else
                        w1 = Me.ClientRectangle.Height - (Me.Rows(0).Height + Me.Rows(1).Height)
                        w2 = Me.Rows(0).Height + Me.Rows(1).Height
                End Select
            Else
                Select Case Rows.Count
                    Case 0, 1
                        Return 0.0F
                    Case Else
                        w1 = Me.ClientRectangle.Height
                        w2 = 0.0F
                End Select
            End If
            Return CSng(CSng(w1 * _dot_pos_perc.Y / 100.0 + w2) - _dot_width / 2)
        End Get
    End Property

    ''' <summary>
    ''' Ritorna la posizione del pallino
    ''' </summary>
    Public ReadOnly Property DotPos As PointF
        Get
            Return New PointF(DotX, DotY)
        End Get
    End Property

    ''' <summary>
    ''' Ritorna la cella in cui si trova il pallino.
    ''' </summary>
    Public ReadOnly Property DotCell As Point
        Get
            ' Returns the cell under the dot center as Point(column, row). The row comes from
            ' integer division of the offset below the two header rows by the height of row 2.
            ' With header rows of 20 and 20, matrix rows of 30 and the center at y 100, the row is
            ' (100 - 40) \ 30 + 2 = 4. Results are clamped to the last row and column.
            If Rows.Count = 0 Then Return New Point(0, 0)
            If Columns.Count = 0 Then Return New Point(0, 0)
            Dim py As Single = CSng(DotY + _dot_width / 2), row As Integer, col As Integer
            If Not RowsHeaderOn OrElse py < (Rows(0).Height + Rows(1).Height) Then
                row = _grid_first_row
            Else
                row = CInt(CLng(py - Rows(0).Height - Rows(1).Height) \ Rows(2).Height + 2)
            End If
            Dim px As Single = CSng(DotX + _dot_width / 2)
            If Not ColsHeaderOn OrElse px < (Columns(0).Width + Columns(1).Width) Then
                col = _grid_first_col
            Else
                col = CInt(CLng(px - Columns(0).Width - Columns(1).Width) \ Columns(2).Width + 2)
            End If
            If row > Rows.Count - 1 Then row = Rows.Count - 1
            If col > Columns.Count - 1 Then col = Columns.Count - 1
            Return New Point(col, row)
        End Get
    End Property

    ''' <summary>
    ''' Ritorna le celle che circondano il pallino e la sua posizione relativa
    ''' </summary>
    Public Function DotBounder() As Bounder
        ' Finds the two neighbouring rows and columns whose centers bracket the dot, and the dot's
        ' fractional position between them, for the bilinear interpolation in Bounder.Calc. An
        ' empty grid gives an all-zero Bounder.
        If Rows.Count = 0 Then Return New Bounder(0, 0, 0, 0)
        If Columns.Count = 0 Then Return New Bounder(0, 0, 0, 0)

        Dim py As Single = CSng(DotY + _dot_width / 2)
        Dim row As Single, col As Single
        If Not RowsHeaderOn OrElse (ColsHeaderOn And py < (Rows(0).Height + Rows(1).Height)) Then
            row = _grid_first_row
        ElseIf ColsHeaderOn Then
            ' Fractional grid row of the dot; the center of grid row k sits at k + 0.5.
            row = (py - Rows(0).Height - Rows(1).Height) / Rows(2).Height + 2.0F
        Else
            row = py / Rows(1).Height
        End If

        Dim px As Single = CSng(DotX + _dot_width / 2)
        If Not ColsHeaderOn OrElse (RowsHeaderOn And px < (Columns(0).Width + Columns(1).Width)) Then
            col = _grid_first_col
        ElseIf RowsHeaderOn Then
            col = (px - Columns(0).Width - Columns(1).Width) / Columns(2).Width + 2.0F
        Else
            col = px / Columns(1).Width
        End If
        ' Clamped to the center of the last row or column, so the interpolation never reaches past
        ' it.
        If row > Rows.Count - 0.5F Then row = Rows.Count - 0.5F
        If col > Columns.Count - 0.5F Then col = Columns.Count - 0.5F
        Dim risult As New Bounder()

        Dim r As Integer = CInt(Fix(row))
        ' Without row headers, a single row is used with position 0.
        If Not RowsHeaderOn Then
            risult.StartRow = r
            risult.EndRow = r
            risult.PosRow = 0.0
        ElseIf r = _grid_first_row Then
            risult.StartRow = r
            risult.EndRow = r + 1
            risult.PosRow = EdgeCellPos(row - r, True)
        ElseIf r = Rows.Count - 1 Then
            risult.StartRow = r - 1
            risult.EndRow = r
            risult.PosRow = EdgeCellPos(row - r, False)
        Else
            ' Interior row: below the center it is paired with the previous row, otherwise with
            ' the next. For row = 4.3, r = 4 and prow = 0.3, which gives rows 3 and 4 with
            ' position 0.8, the distance from row 3's center at 3.5.
            Dim prow As Single = row - r
            If prow < 0.5F Then
                risult.StartRow = r - 1
                risult.EndRow = r
                risult.PosRow = 0.5F + prow
            Else
                risult.StartRow = r
                risult.EndRow = r + 1
                risult.PosRow = prow - 0.5F
            End If
        End If

        Dim c As Integer = CInt(Fix(col))
        ' Same pairing rules, applied to the columns.
        If Not ColsHeaderOn Then
            risult.StartCol = c
            risult.EndCol = c
            risult.PosCol = 0.0
        ElseIf c = _grid_first_col Then
            risult.StartCol = c
            risult.EndCol = c + 1
            risult.PosCol = EdgeCellPos(col - c, True)
        ElseIf c = Columns.Count - 1 Then
            risult.StartCol = c - 1
            risult.EndCol = c
            risult.PosCol = EdgeCellPos(col - c, False)
        Else
            Dim pcol As Single = col - c
            If pcol < 0.5F Then
                risult.StartCol = c - 1
                risult.EndCol = c
                risult.PosCol = 0.5F + pcol
            Else
                risult.StartCol = c
                risult.EndCol = c + 1
                risult.PosCol = pcol - 0.5F
            End If
        End If
        Return risult
    End Function

    Public Property DefaultRowHeaderValues As String() ' Contiene i valori di default che verranno assegnati in ReBuildHeaders nella parte della riga
    Public Property DefaultColHeaderValues As String() ' Contiene i valori di default che verranno assegnati in ReBuildHeaders nella parte della colonna
    Public Property DefaultMatrixValues As String() ' Contiene i valori di default della matrice
#End Region

#Region "Subroutines"
    Private Sub SaveUndoList()    ' Salva lo stato attuale della griglia nell'undo list
        ' Snapshot taken before a change. UndoValues later feeds it back through
        ' ChangeSelectedValues in Undo mode.
        _changelist.Add(GetStateTxt())
    End Sub

    Private Function GetStateTxt() As String  ' Ritorna lo stato attuale della griglia in un campo di testo
        ' Writes the grid from row 1 and column 1 when the headers are on, so the axis values are
        ' included and the title row and column are skipped. Cells are tab-separated, rows end
        ' with CRLF, and empty cells are written as "0". Undo mode reads it back starting at the
        ' same row and column.
        Dim txt_status As String = ""
        Dim int_row As Integer = 0, int_col As Integer = 0
        If RowsHeaderOn Then int_col += 1
        If ColsHeaderOn Then int_row += 1
        For Q As Integer = int_row To RowCount - 1
            For W As Integer = int_col To ColumnCount - 1
                If Rows(Q).Cells(W).Value.ToString = "" Then
                    txt_status = txt_status & "0"
                Else
                    txt_status = txt_status & Rows(Q).Cells(W).Value.ToString
                End If
                txt_status = txt_status & vbTab
            Next
            txt_status = txt_status & vbCrLf
        Next
        Return txt_status
    End Function

    Private Sub GridStartTimer() ' Pianifica l'aggiornamento grafico
        ' Always repaints. The timer is started only when it is armed and idle, so repeated calls
        ' do not restart a running timer.
        Invalidate()
        If LocalTimer_active And _LocalTimerF.Enabled = False Then
            _LocalTimerF.Start()
        End If
    End Sub

    Private Function GridIsTimerEnabled() As Boolean ' Avvia l'aggiornamento se il timer non è gia attivo
        ' Returns False without repainting when the timer is already running, because its tick
        ' repaints. A hidden or unlicensed grid is not repainted here either.
        If _LocalTimerF.Enabled Then Return False
        If Me.Visible Then
            If Not IsLicensed Then Return False
            GridStartTimer()
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Position inside an edge cell, where value runs 0..1 across the cell. In the first cell the
    ''' result is 0 up to the center, then value - 0.5, so 0.8 gives 0.3. In the last cell it is 0.5
    ''' + value up to the center, then 1, so 0.2 gives 0.7.
    ''' </summary>
    Private Function EdgeCellPos(ByVal value As Single, ByVal is_first As Boolean) As Single ' Posizione relativa del pallino nelle celle di bordo
        Dim clamp As Boolean = True
        If is_first Then
            If clamp Then
                If value < 0.5 Then Return 0.0F
                Return value - 0.5F
            Else
                Return value - 0.5F
            End If
        Else
            If clamp Then
                If value > 0.5 Then Return 1.0F
                Return 0.5F + value
            Else
                Return 0.5F + value
            End If
        End If
    End Function

    Private Sub AutoAdjustColumnHeaders()   ' Adjust columns dimension in respect with the headers rows
        ' Column 0 gets the height of "0" in the row header font plus 5, enough for the vertical
        ' title. The remaining width is split evenly over the other columns, axis column 1
        ' included. With width 400, start width 20 and nine other columns, the average is 380 \ 9
        ' = 42 with remainder 2, and column 1 gets 42 + 2 - 1 = 43.
        If Columns.Count = 0 Then Exit Sub
        Dim start_width As Integer = 0, col_start As Integer = 0    ' Column start; start width (in caso di presenza della colonna di header)
        If RowsHeaderOn Then
            Dim sz As SizeF
            Using mg As Graphics = CreateGraphics(), msf As New StringFormat
                sz = mg.MeasureString("0", RowsHeaderFont, ClientRectangle.Width, msf)
            End Using
            start_width = CInt(sz.Height + 5.0F)
            col_start = 1
        End If
        Dim col_avg_width As Integer = (ClientRectangle.Width - start_width) \ (Columns.Count - col_start)    ' Average columns dimension
        Dim residuo As Integer = ClientRectangle.Width - start_width - (Columns.Count - col_start) * col_avg_width ' recupero il residuo
        If col_start > 0 Then Columns(0).Width = start_width    ' Imposto la prima colonna alla width definita
        For col_f As Integer = col_start To Columns.Count - 1
            If col_f = col_start Then
                Columns(col_f).Width = col_avg_width + residuo - 1
            Else
                Columns(col_f).Width = col_avg_width
            End If
        Next
    End Sub

    Private Sub AutoAdjustRowHeaders()  ' Adjust rows dimension in respect with the headers columns
        ' Same split on the vertical axis: row 0 fits the column header font, and row 1, the first
        ' row after it, takes the remainder less one pixel.
        If Rows.Count = 0 Then Exit Sub
        Dim start_height As Integer = 0, row_start As Integer = 0
        If ColsHeaderOn Then
            Dim sz As SizeF
            Using mg As Graphics = CreateGraphics(), msf As New StringFormat
                sz = mg.MeasureString("0", ColsHeaderFont, ClientRectangle.Width, msf)
            End Using
            start_height = CInt(sz.Height + 5.0F)
            row_start = 1
        End If
        Dim row_avg_height As Integer = (ClientRectangle.Height - start_height) \ (Rows.Count - row_start)
        Dim residuo As Integer = ClientRectangle.Height - start_height - (Rows.Count - row_start) * row_avg_height ' recupero il residuo
        If row_start > 0 Then Rows(0).Height = start_height    ' Imposto la prima riga alla height definita
        For row_f As Integer = row_start To Rows.Count - 1
            If row_f = row_start Then
                Rows(row_f).Height = row_avg_height + residuo - 1
            Else
                Rows(row_f).Height = row_avg_height
            End If
        Next
    End Sub

    Private Sub AutoAdjustHeaders()   ' Adjust headers rows
        AutoAdjustColumnHeaders()
        AutoAdjustRowHeaders()
    End Sub

    Private Sub SetHeaderCellsColor()  ' Imposta il colore di tutti gli headers
        SetColumnHeaderCellsColor()
        SetRowsHeaderCellsColor()
    End Sub

    Private Sub SetColumnHeaderCellsColor()  ' Imposta il colore delle colonne di header delle righe
        ' Styles row header columns 0 and 1 and makes them read-only. It starts at _grid_first_row
        ' so the corner cells keep their own styling.
        If Columns.Count = 0 Then Exit Sub
        If Not RowsHeaderOn Then Exit Sub
        For nr As Integer = _grid_first_row To Rows.Count - 1
            With Rows(nr).Cells(0).Style
                .Alignment = DataGridViewContentAlignment.MiddleCenter
            End With
            Rows(nr).Cells(0).Style.BackColor = _rows_header_back_color
            Rows(nr).Cells(0).Style.ForeColor = _rows_header_fore_color
            Rows(nr).Cells(0).Style.Font = _rows_header_font
            Rows(nr).Cells(0).Style.SelectionForeColor = _rows_header_fore_color
            Rows(nr).Cells(0).ReadOnly = True

            Rows(nr).Cells(1).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            Rows(nr).Cells(1).Style.BackColor = _rows_header_back_color
            Rows(nr).Cells(1).Style.ForeColor = _rows_header_fore_color
            Rows(nr).Cells(1).Style.Font = _rows_header_font
            Rows(nr).Cells(1).Style.SelectionForeColor = _rows_header_fore_color
            Rows(nr).Cells(1).ReadOnly = True
        Next
    End Sub

    Private Sub SetRowsHeaderCellsColor() ' Imposta il colore delle righe di header delle colonne
        ' Styles column header rows 0 and 1 from _grid_first_col onward and makes them read-only.
        If Rows.Count = 0 Then Exit Sub
        If Not ColsHeaderOn Then Exit Sub
        For nc As Integer = _grid_first_col To Columns.Count - 1
            With Rows(0).Cells(nc).Style
                .Alignment = DataGridViewContentAlignment.MiddleCenter
            End With
            Rows(0).Cells(nc).Style.BackColor = _cols_header_back_color
            Rows(0).Cells(nc).Style.ForeColor = _cols_header_fore_color
            Rows(0).Cells(nc).Style.Font = _cols_header_font
            Rows(0).Cells(nc).Style.SelectionForeColor = _cols_header_fore_color
            Rows(0).Cells(nc).ReadOnly = True

            Rows(1).Cells(nc).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            Rows(1).Cells(nc).Style.BackColor = _cols_header_back_color
            Rows(1).Cells(nc).Style.ForeColor = _cols_header_fore_color
            Rows(1).Cells(nc).Style.Font = _cols_header_font
            Rows(1).Cells(nc).Style.SelectionForeColor = _cols_header_fore_color
            Rows(1).Cells(nc).ReadOnly = True
        Next
    End Sub

    Private Sub SetCellsColor() ' Colora le celle in sfumatura secondo il loro valore
        ' Shades each matrix cell by its value. The range starts as 0..100 and only widens, so
        ' values inside 0..100 are scaled against that fixed span. With min 0 and max 60, a cell
        ' holding 50 maps to 50 / 100 * 60 = 30.
        If Not CellsSfumatoEnabled Then Exit Sub
        Dim b As New BaseLimits(0.0, 100.0)
        Dim current_value As Double
        For r As Integer = _grid_first_row To Rows.Count - 1
            For c As Integer = _grid_first_col To Columns.Count - 1
                current_value = String2Double(CStr(Rows(r).Cells(c).Value))
                If current_value < b.Min Then b.Min = current_value
                If current_value > b.Max Then b.Max = current_value
            Next
        Next

        Dim d As Double = _cellssfumatomax - _cellssfumatomin
        For r As Integer = _grid_first_row To Rows.Count - 1
            For c As Integer = _grid_first_col To Columns.Count - 1
                If b.Max - b.Min = 0.0 Then
                    current_value = 0.0
                Else
                    current_value = String2Double(CStr(Rows(r).Cells(c).Value))
                    current_value = (current_value - b.Min) / (b.Max - b.Min) * d
                    current_value += _cellssfumatomin
                End If
                ' The factor (100 - scaled) / 100 stays between 1 - max / 100 and 1 - min / 100,
                ' which is 0.4 to 1 with the defaults; the scaled value 30 gives 0.7.
                Dim col As Color = RGBHSL.SetBrightness(_cells_sfumato_color, (100.0 - current_value) / 100.0)
                Rows(r).Cells(c).Style.BackColor = col
            Next
        Next
    End Sub

    Private Sub SetCellsFont()    ' Setta il font delle celle
        If Columns.Count = 0 Then Exit Sub
        If Rows.Count = 0 Then Exit Sub
        ' The four corner cells are made read-only only when both headers are on, since only then
        ' does the corner exist.
        Dim agg_col As Boolean = (ColsHeaderOn And RowsHeaderOn)
        If agg_col Then
            Rows(0).Cells(0).ReadOnly = True
            Rows(0).Cells(1).ReadOnly = True
            Rows(1).Cells(0).ReadOnly = True
            Rows(1).Cells(1).ReadOnly = True
        End If
        ' With shading on, the value-based colors from SetCellsColor replace the alternating
        ' background.
        If CellsSfumatoEnabled Then
            For r1 As Integer = _grid_first_row To Rows.Count - 1
                For c1 As Integer = _grid_first_col To Columns.Count - 1
                    With Rows(r1).Cells(c1).Style
                        .ForeColor = _cells_fore_color
                        .Font = _cells_font
                        .SelectionForeColor = _cells_fore_color
                    End With
                    ' Matrix cells are read-only in place. Values change only through the edit
                    ' dialog, pasting and the public change methods.
                    Rows(r1).Cells(c1).ReadOnly = True
                Next
            Next
            SetCellsColor()
            Exit Sub
        End If
        ' Checkerboard: alt_col flips at every column, and each row starts from alter, which flips
        ' every row. The first matrix cell therefore uses CellsBackColor, and its right and lower
        ' neighbours use CellsBackColorAlt.
        Dim alter As Boolean = False, alt_col As Boolean = False
        For r1 As Integer = _grid_first_row To Rows.Count - 1
            For c1 As Integer = _grid_first_col To Columns.Count - 1
                If c1 = _grid_first_col Then
                    alt_col = (alter = False)
                Else
                    alt_col = (alt_col = False)
                End If
                Dim b1 As Color
                If alt_col Then
                    b1 = _cells_back_color
                Else
                    b1 = _cells_back_color_alt
                End If
                With Rows(r1).Cells(c1).Style
                    .BackColor = b1
                    .ForeColor = _cells_fore_color
                    .Font = _cells_font
                    .SelectionForeColor = _cells_fore_color
                End With
                Rows(r1).Cells(c1).ReadOnly = True
            Next
            alter = (alter = False)
        Next
    End Sub

    Private Sub TouchLineX(ByVal s As Point, ByVal f As Point, ByVal line As CellLine) ' Marca le celle attraversate dal pallino lungo X
        ' Touches the cells strictly between s and f, neither end: s was touched when the dot was
        ' there, and DotPosPerc touches f afterwards. From (2,2) to (6,4) the slope is 0.5, and
        ' CInt rounds halves to even. Columns 3, 4 and 5 therefore get rows CInt(2.5) = 2, 3 and
        ' CInt(3.5) = 4.
        If s.X > f.X Then
            For x As Integer = s.X - 1 To f.X + 1 Step -1
                cell_values(line.YAt(x), x).Touch()
            Next
        ElseIf s.X < f.X Then
            For x As Integer = s.X + 1 To f.X - 1
                cell_values(line.YAt(x), x).Touch()
            Next
        Else
            TouchLineY(s, f, line)
        End If
    End Sub

    Private Sub TouchLineY(ByVal s As Point, ByVal f As Point, ByVal line As CellLine) ' Marca le celle attraversate dal pallino lungo Y
        ' Mirror of TouchLineX, stepping along rows. DotPosPerc calls it when the row difference
        ' is at least as large as the column difference.
        If s.Y > f.Y Then
            For y As Integer = s.Y - 1 To f.Y + 1 Step -1
                cell_values(y, line.XAt(y)).Touch()
            Next
        ElseIf s.Y < f.Y Then
            For y As Integer = s.Y + 1 To f.Y - 1
                cell_values(y, line.XAt(y)).Touch()
            Next
        Else
            TouchLineY(s, f, line)
        End If
    End Sub

    Private Sub DrawDotArea(ByVal g As Graphics)    ' Disegna il punto grafico dell'operatore
        ' The dot is drawn only when both headers are on.
        If Not (ColsHeaderOn And RowsHeaderOn) Then Exit Sub
        g.SmoothingMode = SmoothingMode.AntiAlias
        Dim p As PointF = DotPos
        Dim rect As New Rectangle(CInt(p.X), CInt(p.Y), _dot_width, _dot_width)
        Dim colore As Color
        If DotColorOn = False Then
            colore = Me.DotColor(0)
        Else
            colore = Me.DotColor(Me.DotValue)
        End If
        ' LinearGradientMode defines values 0 to 3, so 4 serves here as the marker for a solid
        ' fill with the dot color. Any other mode blends from the dot color to DotColorSecondary.
        If CInt(_dot_gradient) = 4 Then ' tinta unita
            Dim la_brush As New SolidBrush(colore)
            g.FillEllipse(la_brush, rect)
            la_brush.Dispose()
        Else
            Dim lingrad As New LinearGradientBrush(rect, colore, _dot_color, _dot_gradient)
            g.FillEllipse(lingrad, rect)
            lingrad.Dispose()
        End If
        If _dot_border_width > 0 Then
            Dim bordo As New Pen(_dot_border_color, _dot_border_width)
            g.DrawEllipse(bordo, rect)
            bordo.Dispose()
        End If
    End Sub

    Private Sub DrawDotCross(ByVal g As Graphics)    ' Disegna i puntatori grafici all'interno della griglia
        ' With both headers on, draws small triangles on the top and left edges pointing at the
        ' dot, plus dash-dot-dot lines through its center. Otherwise the lines are solid and 3
        ' pixels wider. The vertical line needs ColsHeaderOn and the horizontal one RowsHeaderOn.
        g.SmoothingMode = SmoothingMode.AntiAlias
        Dim p As PointF = DotPos
        Dim rect As New Rectangle(CInt(p.X), 0, _dot_width, 10)
        Dim la_brush As New LinearGradientBrush(rect, _dot_border_color, _dot_border_color, LinearGradientMode.Vertical)

        Dim pp(2) As Point
        Dim linea As New Pen(_dot_border_color, _dot_border_width)
        linea.DashStyle = DashStyle.DashDotDot
        If ColsHeaderOn And RowsHeaderOn Then
            If ColsHeaderOn Then ' Disegno il puntatore sull'header delle colonne
                pp(0) = New Point(CInt(p.X), 0)
                pp(1) = New Point(CInt(p.X + _dot_width), 0)
                pp(2) = New Point(CInt(p.X + _dot_width / 2), CInt(_dot_width / 2))
                Dim q As New GraphicsPath
                q.AddLine(pp(0), pp(1))
                q.AddLine(pp(1), pp(2))
                q.AddLine(pp(2), pp(0))
                g.FillPath(la_brush, q)
                q.Dispose()
            End If
            If RowsHeaderOn Then ' Disegno il puntatore sull'header delle righe
                pp(0) = New Point(0, CInt(p.Y))
                pp(1) = New Point(0, CInt(p.Y + _dot_width))
                pp(2) = New Point(CInt(_dot_width / 2), CInt(p.Y + _dot_width / 2))
                Dim q As New GraphicsPath
                q.AddLine(pp(0), pp(1))
                q.AddLine(pp(1), pp(2))
                q.AddLine(pp(2), pp(0))
                g.FillPath(la_brush, q)
                q.Dispose()
            End If
        Else
            With linea
                .Width += 3.0F
            End With
            linea.DashStyle = DashStyle.Solid
        End If
        If ColsHeaderOn Then
            pp(0) = New Point(CInt(p.X + _dot_width / 2), 0)
            pp(1) = New Point(CInt(p.X + _dot_width / 2), Me.Height)
            Dim path As New GraphicsPath
            path.AddLine(pp(0), pp(1))
            g.DrawPath(linea, path)
            path.Dispose()
        End If

        If RowsHeaderOn Then
            pp(0) = New Point(0, CInt(p.Y + _dot_width / 2))
            pp(1) = New Point(Me.Width, CInt(p.Y + _dot_width / 2))
            Dim path As New GraphicsPath
            path.AddLine(pp(0), pp(1))
            g.DrawPath(linea, path)
            path.Dispose()
        End If
        la_brush.Dispose()
        linea.Dispose()
    End Sub

    Private Sub InitCellValues() ' Inizializza lo stato delle celle toccate
        ' Sized to the whole grid so it can be indexed with grid row and column. The loops fill
        ' every cell, header cells included.
        cell_values = New TouchedCell(Rows.Count - 1, Columns.Count - 1) {}
        For r As Integer = 0 To _grid_num_rows - 1 + _grid_first_row
            For c As Integer = 0 To _grid_num_cols - 1 + _grid_first_col
                cell_values(r, c) = New TouchedCell()
                With cell_values(r, c)
                    ' A new TouchedCell starts at full level, so this reset keeps a freshly built
                    ' grid from flashing.
                    .Level = 0
                End With
            Next
        Next
        _cells_ready = True
    End Sub

    Private Sub SetCellTouchedColor() ' Imposta il colore delle celle toccate
        ' Only matrix cells are colored. Returns early until InitCellValues has run.
        If Not _cells_ready Then Exit Sub
        For r As Integer = _grid_first_row To _grid_num_rows - 1 + _grid_first_row
            For c As Integer = _grid_first_col To _grid_num_cols - 1 + _grid_first_col
                cell_values(r, c).BaseColor = _cell_touched_color
            Next
        Next
        Me.Invalidate()
    End Sub

    Private Function GetDotValueTxt() As String ' Valore interpolato nel punto del pallino
        ' Bilinear interpolation of the matrix at the dot via DotBounder and Bounder.Calc,
        ' formatted with CellsFormat: with "0.0", 12.345 gives "12.3".
        Dim grid_bounder As Bounder = DotBounder()
        Dim risult As Single
        risult = grid_bounder.Calc(Me)
        Return String.Format("{0:" & _cells_format & "}", risult)
    End Function

    Private Function GetDotColValueTxt() As String ' Valore interpolato nel punto del pallino
        Dim grid_bounder As Bounder = DotBounder()
        Dim risult As Single
        risult = grid_bounder.Calc(Me)
        Return String.Format("{0:" & _cells_format & "}", risult)
    End Function

    Private Sub SetValuesTxt() ' Copia le celle selezionate negli appunti
        ' Builds tab-separated text of the selected cells, row by row. Every grid row ends with
        ' CRLF, so rows without selected cells become empty lines. The text is handed to
        ' Form_GridMod.ExcelClipboardCopyTxt.
        Dim txt As String = ""
        For r As Integer = 0 To RowCount - 1
            For c As Integer = 0 To ColumnCount - 1
                If Rows(r).Cells(c).Selected Then
                    txt = txt & Rows(r).Cells(c).Value.ToString & vbTab
                End If
            Next
            If txt.EndsWith(vbTab) Then
                txt = txt.Substring(0, txt.Length - 1)
            End If
            txt &= vbCrLf
        Next
        Form_GridMod.ExcelClipboardCopyTxt(txt)
    End Sub

    Private Sub SetValoriSelected() ' Deseleziona tutte le celle
        ' Clears the selection from grid index 0, so header cells are deselected too.
        For r As Integer = 0 To _grid_num_rows - 1 + _grid_first_row
            For c As Integer = 0 To _grid_num_cols - 1 + _grid_first_col
                With Rows(r).Cells(c)
                    .Selected = False
                End With
            Next
        Next
    End Sub

    Private Sub SetValoriIni() ' Seleziona tutte le celle della matrice
        ' Selects matrix cells only; used when the corner is clicked.
        For r As Integer = _grid_first_row To _grid_num_rows - 1 + _grid_first_row
            For c As Integer = _grid_first_col To _grid_num_cols - 1 + _grid_first_col
                With Rows(r).Cells(c)
                    .Selected = True
                End With
            Next
        Next
    End Sub

    Private Sub SetValoriRowsSeleted() ' Seleziona le celle dell'header delle righe
        If Not RowsHeaderOn Then Exit Sub
        For r As Integer = _grid_first_row To _grid_num_rows - 1 + _grid_first_row
            ' Selects the row axis values in column 1 for every matrix row.
            Rows(r).Cells(1).Selected = True
        Next
    End Sub

    Private Sub SetValoriColsSeleted() ' Seleziona le celle dell'header delle colonne
        If Not ColsHeaderOn Then Exit Sub
        For c As Integer = _grid_first_col To _grid_num_cols - 1 + _grid_first_col
            ' Selects the column axis values in row 1 for every matrix column.
            Rows(1).Cells(c).Selected = True
        Next
    End Sub

    Private Function IsAllMatrixSelected() As Boolean ' Tutte le celle della matrice sono selezionate?
        For r As Integer = _grid_first_row To _grid_num_rows - 1 + _grid_first_row
            For c As Integer = _grid_first_col To _grid_num_cols - 1 + _grid_first_col
                If Not Rows(r).Cells(c).Selected Then Return False
            Next
        Next
        Return True
    End Function

    Private Function HasMultiSelectedRow() As Boolean ' Esiste una riga con piu celle selezionate?
        ' Tells ChangeSelectedValues to raise per-row events instead of per-cell events.
        For r As Integer = _grid_first_row To _grid_num_rows - 1 + _grid_first_row
            Dim count As Integer = 0
            For c As Integer = _grid_first_col To _grid_num_cols - 1 + _grid_first_col
                If Rows(r).Cells(c).Selected Then
                    count += 1
                End If
            Next
            If count > 1 Then Return True
        Next
        Return False
    End Function

    Private Sub OpenNewForm(ByVal row As Integer, ByVal col As Integer, Optional ByVal from_mouse As Boolean = True) ' Apre il form di modifica
        ' Nothing opens while a dialog is editing (IsEditing) or when either position is -1.
        If _is_editing Then Exit Sub
        If row = -1 Then Exit Sub
        If col = -1 Then Exit Sub
        Dim mode As Form_GridMod.ShowMode = Form_GridMod.ShowMode.Matrix
        ' Corner cell: the dialog opens in Matrix mode only if the whole matrix is selected, which
        ' a click on the corner arranges just before.
        If col <= 1 And RowsHeaderOn And row <= 1 And ColsHeaderOn Then
            If Not IsAllMatrixSelected() Then Exit Sub
        ElseIf col <= 1 And RowsHeaderOn Then
            Select Case _editableheaders
                Case EditableHeadersMode.NotEditable
                    Exit Sub
                Case EditableHeadersMode.OnlyPowerUserCanEdit
                    If Not lic_manager.HasPowerLimits() Then Exit Sub
            End Select
            mode = Form_GridMod.ShowMode.RowHeaders
        ElseIf row <= 1 And ColsHeaderOn Then
            Select Case _editableheaders
                Case EditableHeadersMode.NotEditable
                    Exit Sub
                Case EditableHeadersMode.OnlyPowerUserCanEdit
                    If Not lic_manager.HasPowerLimits() Then Exit Sub
            End Select
            mode = Form_GridMod.ShowMode.ColHeaders
        End If

        Dim frm As Form_GridMod
        ' cm is preferred over the argument object. The dialog is modal and TopMost, and it is
        ' disposed once closed.
        If cm IsNot Nothing Then
            frm = New Form_GridMod(Me, row, col, mode, user_lang, user_settings, cm, from_mouse)
        ElseIf _grid_mod_args Is Nothing Then
            Exit Sub
        Else
            frm = New Form_GridMod(Me, row, col, mode, _grid_mod_args, from_mouse)
        End If
        frm.HelpInterpolaText = GridModHelpInterpolaText
        frm.TopMost = True
        frm.ShowDialog()
        frm.Dispose()
    End Sub

    Private Shared Function CalcPerc(ByVal value As Double, ByRef values As Double()) As Double ' Calcola la posizione percentuale di un valore sugli assi
        ' Maps an axis value to a percentage of the matrix span. Each of the n points owns a slot
        ' of 100 / n percent with the point at its center, and values beyond the ends ramp over
        ' half a slot, using half the spacing of the outermost pair. With {0, 10, 20, 30} the slot
        ' is 25: 15 gives 5 / 10 * 25 + 37.5 = 50, 30 gives 87.5, 35 or more gives 100, and -5 or
        ' less gives 0.
        Dim cell_perc As Double = 100.0 / values.Length
        Dim i As Integer = 0
        Dim ascending As Boolean = True
        If values(0) > values(values.Length - 1) Then
            ascending = False
        End If
        If ascending Then
            If value < values(0) Then
                Dim v_start As Double = values(0) - (values(1) - values(0)) / 2.0
                Dim v_end As Double = values(0)
                If v_end - v_start = 0.0 Then Return 0.0
                If value < v_start Then value = v_start
                Return (value - v_start) / (v_end - v_start) * cell_perc / 2.0
            End If
            If value >= values(values.Length - 1) Then
                Dim n As Integer = values.Length - 1
                Dim o As Integer = values.Length - 2
                Dim v_start As Double = values(n)
                Dim v_end As Double = v_start + (v_start - values(o)) / 2.0
                If v_end - v_start = 0.0 Then Return 0.0
                If value > v_end Then value = v_end
                Return (value - v_start) / (v_end - v_start) * cell_perc / 2.0 + (cell_perc * (values.Length - 1) + cell_perc / 2.0)
            End If
            For i = 0 To values.Length - 2
                If value >= values(i) And value < values(i + 1) Then
                    ' Equal neighbouring axis values return 0 instead of dividing by zero.
                    If values(i + 1) - values(i) = 0.0 Then Return 0.0
                    Return (value - values(i)) / (values(i + 1) - values(i)) * cell_perc + (cell_perc * i + cell_perc / 2.0)
                End If
            Next
            Return 0.0
        End If

        ' Descending axis: the same slots, mirrored, so {30, 20, 10, 0} with 15 also gives 50.
        If value < values(values.Length - 1) Then
            Dim u As Integer = values.Length - 1
            Dim v As Integer = values.Length - 2
            Dim v_start As Double = values(u) - (values(v) - values(u)) / 2.0
            Dim v_end As Double = values(u)
            If v_end - v_start = 0.0 Then Return 0.0
            If value < v_start Then value = v_start
            Dim risult As Double = (value - v_start) / (v_end - v_start) * cell_perc / 2.0
            risult = values.Length * cell_perc - risult
            Return risult
        End If
        If value >= values(0) Then
            Dim v_start As Double = values(0)
            Dim v_end As Double = v_start + (v_start - values(1)) / 2.0
            If v_end - v_start = 0.0 Then Return 0.0
            If value > v_end Then value = v_end
            Dim risult As Double = (value - v_start) / (v_end - v_start) * cell_perc / 2.0
            risult = cell_perc / 2.0 - risult
            Return risult
        End If
        For i = 0 To values.Length - 2
            If value >= values(i + 1) And value < values(i) Then
                If values(i) - values(i + 1) = 0.0 Then Return 0.0
                Dim risult As Double = (value - values(i + 1)) / (values(i) - values(i + 1)) * cell_perc
                risult = cell_perc * i + cell_perc / 2.0 + cell_perc - risult
                Return risult
            End If
        Next
        Return 0.0
    End Function

    Private Sub UpdateHeaderValuesFromGrid() ' Aggiorna i valori degli header leggendoli dalla griglia
        ' Copies the header cells back into the 0-based arrays, so ReBuildHeaders and CalcPerc see
        ' values that were written directly into the grid.
        Dim hdr As Integer
        If _grid_first_col > 0 Then
            hdr = 1
        Else
            hdr = 0
        End If
        For r As Integer = _grid_first_row To _grid_num_rows - 1 + _grid_first_row
            _rows_header_values(r - _grid_first_row) = CStr(Rows(r).Cells(hdr).Value)
        Next
        If _grid_first_row > 0 Then
            hdr = 1
        Else
            hdr = 0
        End If
        For c As Integer = _grid_first_col To _grid_num_cols - 1 + _grid_first_col
            _cols_header_values(c - _grid_first_col) = CStr(Rows(hdr).Cells(c).Value)
        Next
    End Sub

    Private Function GetClipboardClipboardMatrixStringbyPaste() As ClipboardMatrix ' Legge la matrice dagli appunti
        Return GetClipboardClipboardMatrixStringbyPaste(Clipboard.GetText())
    End Function

    Private Function GetClipboardClipboardMatrixStringbyPaste(ByVal txt As String) As ClipboardMatrix ' Legge la matrice da un testo separato da tabulazioni
        ' Splits lines on CRLF, dropping empty lines, and cells on tabs. NumCols keeps the cell
        ' count of the last line, so the layout assumes rows of equal length. Blank cells become
        ' "0" and commas become dots: 1,5, an empty cell and 3 in one line give 1.5, 0 and 3.
        ' Values are stored row-major.
        Dim rows_txt As String() = txt.Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
        Dim risult As New ClipboardMatrix()
        risult.NumRows = rows_txt.Length
        For Each row_txt As String In rows_txt
            Dim cells As String() = row_txt.Split(New String() {vbTab}, StringSplitOptions.None)
            risult.NumCols = cells.Length
            For Each cell As String In cells
                If cell.Trim = "" Then
                    risult.Values.Add("0")
                Else
                    risult.Values.Add(cell.Trim.Replace(",", "."))
                End If
            Next
        Next
        Return risult
    End Function

    Private Function GetClipboardClipboardMatrixStringbyCanapeClipboard(ByVal txt As String) As ClipboardMatrix ' Legge la matrice nel formato mappa di CANape
        ' Space-separated map: the first line gets a leading "0" and NumCols becomes its count
        ' plus one, so its values line up with later lines that start with a row axis value. With
        ' both headers on, that "0" lands on the corner cell (1, 1), which GetCellType reports as
        ' None, so it is never written.
        Dim rows_txt As String() = txt.Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
        Dim risult As New ClipboardMatrix()
        risult.NumRows = rows_txt.Length
        Dim row_idx As Integer = 0
        For Each row_txt As String In rows_txt
            Dim cells As String() = row_txt.Split(New String() {" "}, StringSplitOptions.RemoveEmptyEntries)
            If row_idx = 0 Then
                risult.NumCols = cells.Length + 1
                risult.Values.Add("0")
            End If
            For Each cell As String In cells
                If cell.Trim = "" Then
                    risult.Values.Add("0")
                Else
                    risult.Values.Add(cell.Trim)
                End If
            Next
            row_idx += 1
        Next
        Return risult
    End Function

    Private Function WhatIsIt(ByVal type As CellType, ByVal value As String, ByVal index As Integer, Optional ByVal bypass_limits As Boolean = False) As String ' Applica limiti e formato al valore
        ' While a dialog is editing, values pass through unchanged, with no clamping or
        ' formatting.
        If IsEditing Then Return value
        Dim v As Double
        Dim fmt As String
        Try
            v = String2Double(value)
            Select Case type
                Case CellType.StandardCell
                    ' Clamps with the Limits of the cell type, indexed by matrix or axis position;
                    ' bypass_limits skips the clamping but still formats. With CellsFormat "0.0"
                    ' and a maximum of 100, "123.45" becomes "100.0".
                    If CellBuonds.Enabled And bypass_limits = False Then
                        If v > CellBuonds.Max(index) Then
                            v = CellBuonds.Max(index)
                        ElseIf v < CellBuonds.Min(index) Then
                            v = CellBuonds.Min(index)
                        End If
                    End If
                    fmt = _cells_format
                Case CellType.HeaderColCell
                    If HeaderColBounds.Enabled And bypass_limits = False Then
                        If v > HeaderColBounds.Max(index) Then
                            v = HeaderColBounds.Max(index)
                        ElseIf v < HeaderColBounds.Min(index) Then
                            v = HeaderColBounds.Min(index)
                        End If
                    End If
                    fmt = ColsHeaderFormat
                Case CellType.HeaderRowCell
                    If HeaderRowBounds.Enabled And bypass_limits = False Then
                        If v > HeaderRowBounds.Max(index) Then
                            v = HeaderRowBounds.Max(index)
                        ElseIf v < HeaderRowBounds.Min(index) Then
                            v = HeaderRowBounds.Min(index)
                        End If
                    End If
                    fmt = RowsHeaderFormat
                Case Else
                    Return ""
            End Select
        Catch ex As Exception
            Return ""
        End Try
        Return String.Format("{0:" & fmt & "}", v)
    End Function

    Private Sub LocalTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles _LocalTimerF.Tick
        ' While the grid is visible and licensed, each tick fades the levels and repaints.
        ' Exceptions are swallowed so the tick always clears _timer_busy.
        If _timer_busy Then Exit Sub
        Me._timer_busy = True
        Dim changed As Boolean = False
        If Me.Visible And IsLicensed Then
            Try
                changed = DecreaseTouched()
                GridStartTimer()
            Catch ex As Exception
            End Try
        End If
        ' The timer stops on the first tick that changes nothing, including ticks while hidden or
        ' unlicensed. A later GridStartTimer starts it again.
        If Not changed Then
            _LocalTimerF.Stop()
        End If
        _timer_busy = False
    End Sub

    Private Function DecreaseTouched() As Boolean ' Fa decadere lo stato delle celle toccate
        ' Lowers every matrix cell level by _touched_step. A touched cell at 60 reaches 0 after 30
        ' ticks, about 3 seconds at 100 ms. Reaching exactly 0 still counts as a change; the next
        ' tick, which would go below 0, does not.
        Dim changed As Boolean = False
        If Not _cells_ready Then Return changed
        For r As Integer = _grid_first_row To _grid_num_rows - 1 + _grid_first_row
            For c As Integer = _grid_first_col To _grid_num_cols - 1 + _grid_first_col
                Dim level As Integer = cell_values(r, c).Level - _touched_step
                If level >= 0 Then
                    cell_values(r, c).Level = level
                    changed = True
                Else
                    cell_values(r, c).Level = 0
                End If
            Next
        Next
        Return changed
    End Function

    Public Sub SetSelectedBarKey(ByRef selected_bar_key As String)
        _selected_bar_key = selected_bar_key
    End Sub
#End Region

#Region "Classi interne"
    ''' <summary>
    ''' Fade state of one grid cell. Touch sets the level to 60 and DecreaseTouched lowers it.
    ''' CurrentColor passes (100 - level) / 100 as the brightness factor, from 0.4 just after a
    ''' touch to 1 at level 0. OnCellPainting fills a cell only while its level is above 0.
    ''' </summary>
    Private Class TouchedCell
        Private Const TOUCH_LEVEL As Integer = 60
        Private _level As Integer = TOUCH_LEVEL
        Private _color As Color = Color.White

        Public Property BaseColor As Color
            Get
                Return _color
            End Get
            Set(value As Color)
                _color = value
            End Set
        End Property

        Public Property Level As Integer
            Get
                Return _level
            End Get
            Set(value As Integer)
                _level = value
            End Set
        End Property

        Public Sub Touch()
            _level = TOUCH_LEVEL
        End Sub

        Public Function CurrentColor() As Color
            Return RGBHSL.SetBrightness(_color, (100 - _level) / 100.0)
        End Function
    End Class

    ''' <summary>
    ''' Straight line between two cell positions. YAt is meant for use when the X values differ and
    ''' XAt when the Y values differ; each result is rounded with CInt to a cell index.
    ''' </summary>
    Private Class CellLine
        Private _ys As Integer
        Private _ye As Integer
        Private _xs As Integer
        Private _xe As Integer
        Public Sub New(s As Point, f As Point)
            _ys = s.Y
            _ye = f.Y
            _xs = s.X
            _xe = f.X
        End Sub
        Public Function YAt(x As Integer) As Integer
            Return CInt((_ye - _ys) / (_xe - _xs) * (x - _xs) + _ys)
        End Function
        Public Function XAt(y As Integer) As Integer
            Return CInt((_xe - _xs) / (_ye - _ys) * (y - _ys) + _xs)
        End Function
    End Class

    ''' <summary>
    ''' Double-precision line through two points. Bounder.Calc uses it with X from 0 to 1 as a
    ''' linear interpolation.
    ''' </summary>
    Private Class LineF
        Private _ys As Double
        Private _ye As Double
        Private _xs As Double
        Private _xe As Double
        Public Sub New(p1 As PointF, p2 As PointF)
            _ys = p1.Y
            _ye = p2.Y
            _xs = p1.X
            _xe = p2.X
        End Sub
        Public Function YAt(x As Double) As Double
            Return (_ye - _ys) / (_xe - _xs) * (x - _xs) + _ys
        End Function
        Public Function XAt(y As Double) As Double
            Return (_xe - _xs) / (_ye - _ys) * (y - _ys) + _xs
        End Function
    End Class

    ''' <summary>
    ''' Parsed text: Values holds NumRows * NumCols strings row-major and is read back at index row
    ''' * NumCols + column.
    ''' </summary>
    Private Class ClipboardMatrix
        Public NumRows As Integer = 0
        Public NumCols As Integer = 0
        Public Values As New List(Of String)
    End Class

    ''' <summary>
    ''' Clamp bounds, either per index (arrays) or one shared pair; the parameterless constructor
    ''' leaves Enabled False. In per-index mode the arrays must cover every index WhatIsIt passes,
    ''' which is matrix positions up to rows * cols - 1, or axis positions.
    ''' </summary>
    Public Class Limits
        Private _per_index As Boolean = True
        Private _min_values As Double()
        Private _max_values As Double()
        Private _min As Double
        Private _max As Double
        Public Enabled As Boolean = False

        Public Sub New(p_min As Double(), p_max As Double())
            _min_values = p_min
            _max_values = p_max
            Enabled = True
            _per_index = True
        End Sub

        Public Sub New(p_min As Double, p_max As Double)
            _min = p_min
            _max = p_max
            Enabled = True
            _per_index = False
        End Sub

        Public Sub New()
            Enabled = False
        End Sub

        Public Function Max(i As Integer) As Double
            If _per_index Then Return _max_values(i)
            Return _max
        End Function

        Public Function Min(i As Integer) As Double
            If _per_index Then Return _min_values(i)
            Return _min
        End Function
    End Class

    ''' <summary>
    ''' Plain min/max pair; SetCellsColor uses it as the running value range.
    ''' </summary>
    Public Class BaseLimits
        Public Min As Double
        Public Max As Double
        Public Enabled As Boolean = False

        Public Sub New(p_min As Double, p_max As Double)
            Min = p_min
            Max = p_max
            Enabled = True
        End Sub

        Public Sub New()
            Enabled = False
        End Sub
    End Class

    ''' <summary>
    ''' Definisce la classe delle coordinate
    ''' </summary>
    Public Class Bounder
        ''' <summary>
        ''' StartRow, EndRow, StartCol and EndCol are grid indices of the bracketing cells; PosRow
        ''' and PosCol are the 0..1 positions between them.
        ''' </summary>
        Public StartRow As Integer = 0
        Public StartCol As Integer = 0
        Public EndRow As Integer = 0
        Public EndCol As Integer = 0
        Public PosCol As Double = 0.0
        Public PosRow As Double = 0.0

        Public Sub New()

        End Sub
        Public Sub New(sr As Integer, sc As Integer, er As Integer, ec As Integer)
            StartRow = sr
            StartCol = sc
            EndRow = er
            EndCol = ec
        End Sub

        ''' <summary>
        ''' Interpolates along StartRow and along EndRow at PosCol, then between those two results
        ''' at PosRow. With 10 and 20 in the first row, 30 and 40 in the second, PosCol 0.5 and
        ''' PosRow 0.25, the row results are 15 and 35 and the final value is 20. Any failure, such
        ''' as a non-numeric cell, returns 0.
        ''' </summary>
        Public Function Calc(ByRef c As CustomGrid) As Single ' Realizza il calcolo lineare
            Try
                Dim p1 As New PointF(0.0F, CSng(c.Rows(StartRow).Cells(StartCol).Value)), p2 As New PointF(1.0F, CSng(c.Rows(StartRow).Cells(EndCol).Value))
                Dim mcx As New LineF(p1, p2) ' Riga di partenza
                p1 = New PointF(0.0F, CSng(c.Rows(EndRow).Cells(StartCol).Value)) : p2 = New PointF(1.0F, CSng(c.Rows(EndRow).Cells(EndCol).Value))
                Dim mcy As New LineF(p1, p2)    ' Riga di arrivo
                Dim v1 As Double = mcx.YAt(PosCol), v2 As Double = mcy.YAt(PosCol)
                p1 = New PointF(0.0F, CSng(v1)) : p2 = New PointF(1.0F, CSng(v2))
                Dim msr As New LineF(p1, p2)
                Dim requested_value As Single = CSng(msr.YAt(PosRow))
                Return requested_value
            Catch ex As Exception
                Return 0.0F
            End Try
        End Function
    End Class
#End Region

#Region "New and putting toghether"

    Public Sub New()
        ' Without cm or an argument object, OpenNewForm never opens the edit dialog.
        InitializeDataGrid()
        MainInit()
        lic_manager = Nothing
        user_lang = Nothing
        user_settings = Nothing
        cm = Nothing
        _grid_mod_args = Nothing
    End Sub

    Public Sub New(ByVal params As IGridModArgs)
        ' The edit dialog is built from params.
        InitializeDataGrid()
        MainInit()
        lic_manager = Nothing
        user_lang = Nothing
        user_settings = Nothing
        cm = Nothing
        _grid_mod_args = params
    End Sub

    Public Sub New(ByVal lic_manager As LicenseManager, ByVal user_lang As UserLanguageXls, ByVal user_settings As UserSettings, ByVal cm As tag_CONTROLLO_MAX)
        ' The edit dialog is built from these four objects; lic_manager is also needed when
        ' EditableHeaders is OnlyPowerUserCanEdit.
        InitializeDataGrid()
        MainInit()
        Me.lic_manager = lic_manager
        Me.user_lang = user_lang
        Me.user_settings = user_settings
        Me.cm = cm
        _grid_mod_args = Nothing
    End Sub

    Private Sub InitializeDataGrid()
        ' Double-buffered user painting for the custom headers and the dot. ResizeRedraw is off
        ' because OnResize calls Refresh, which re-lays out and repaints.
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
        SetStyle(ControlStyles.DoubleBuffer, True)
        SetStyle(ControlStyles.UserPaint, True)
        SetStyle(ControlStyles.ResizeRedraw, False)
    End Sub

    Private Sub MainInit()
        SuspendLayout()
        ' The built-in row and column headers, scrolling and user resizing are turned off because
        ' the header rows and columns are ordinary cells sized to fill the client area.
        AllowUserToAddRows = False
        AllowUserToDeleteRows = False
        AllowUserToOrderColumns = False
        AllowUserToResizeColumns = False
        AllowUserToResizeRows = False
        ColumnHeadersVisible = False
        RowHeadersVisible = False
        ScrollBars = ScrollBars.None
        BorderStyle = BorderStyle.None
        ResumeLayout(False)
        _LocalTimerF = New Timer()
        ' The timer starts stopped; GridStartTimer starts it once it is armed.
        _LocalTimerF.Interval = _touched_timeout * _touched_step
        _LocalTimerF.Stop()
    End Sub

#End Region

#Region "Event functions"

    Public Overrides Sub Refresh()
        ' Each refresh also re-sizes rows and columns and reapplies header and cell styles, so any
        ' size or style set on individual cells elsewhere is overwritten here.
        MyBase.Refresh()
        AutoAdjustHeaders()
        SetHeaderCellsColor()
        SetCellsFont()
    End Sub

    Protected Overrides Sub OnCellMouseDown(e As DataGridViewCellMouseEventArgs)
        MyBase.OnCellMouseDown(e)
        ' A click on the corner selects the whole matrix. A left click stops there, and a right
        ' click opens the Matrix dialog.
        Dim in_corner As Boolean = e.RowIndex <= 1 And ColsHeaderOn And e.ColumnIndex <= 1 And RowsHeaderOn
        If in_corner Then
            SetValoriSelected()
            SetValoriIni()
            If e.Button <> MouseButtons.Right Then Exit Sub
            OpenNewForm(e.RowIndex, e.ColumnIndex, True)
            Exit Sub
        End If

        ' A click in the title column selects the row axis values, and a right click opens the
        ' dialog for them. Row 0 works the same way for the column axis.
        If e.ColumnIndex = 0 And RowsHeaderOn Then
            SetValoriSelected()
            SetValoriRowsSeleted()
            If e.Button <> MouseButtons.Right Then Exit Sub
            OpenNewForm(e.RowIndex, e.ColumnIndex, True)
            Exit Sub
        End If

        If e.RowIndex = 0 And ColsHeaderOn Then
            SetValoriSelected()
            SetValoriColsSeleted()
            If e.Button <> MouseButtons.Right Then Exit Sub
            OpenNewForm(e.RowIndex, e.ColumnIndex, True)
            Exit Sub
        End If

        If e.Button <> MouseButtons.Right Then Exit Sub
        ' A right click on an unselected cell replaces the selection with that cell; on a selected
        ' cell the multi-selection is kept for the dialog.
        If Not Rows(e.RowIndex).Cells(e.ColumnIndex).Selected Then
            SetValoriSelected() ' Qui devo gestire la mono-selezione
            Rows(e.RowIndex).Cells(e.ColumnIndex).Selected = True
        End If
        OpenNewForm(e.RowIndex, e.ColumnIndex, True)
    End Sub

    Protected Overrides Sub OnCellMouseDoubleClick(e As DataGridViewCellMouseEventArgs)
        MyBase.OnCellMouseDoubleClick(e)
        If e.Button = MouseButtons.Left Then
            OpenNewForm(e.RowIndex, e.ColumnIndex, True)
        End If
    End Sub

    Protected Overrides Sub OnCellEnter(e As DataGridViewCellEventArgs)
        MyBase.OnCellEnter(e)
        If _is_building Then Exit Sub
        ' Keeps header and matrix selections apart. Entering a column header row clears rows from
        ' 2 down, entering a row header column clears columns from 2 rightward, and entering a
        ' matrix cell clears both header areas.
        If e.RowIndex <= 1 And ColsHeaderOn Then ' Se la cella è nell'header reset
            For i As Integer = 2 To _grid_num_rows - 1 + _grid_first_row
                For q As Integer = 0 To _grid_num_cols - 1 + _grid_first_col
                    Rows(i).Cells(q).Selected = False
                Next
            Next
        ElseIf e.ColumnIndex <= 1 And RowsHeaderOn Then
            For i As Integer = 0 To _grid_num_rows - 1 + _grid_first_row
                For q As Integer = 2 To _grid_num_cols - 1 + _grid_first_col
                    Rows(i).Cells(q).Selected = False
                Next
            Next
        Else
            If RowsHeaderOn Then
                For i As Integer = 0 To _grid_num_rows - 1 + _grid_first_row
                    Rows(i).Cells(0).Selected = False
                    Rows(i).Cells(1).Selected = False
                Next
            End If
            If ColsHeaderOn Then
                For nc As Integer = 0 To _grid_num_cols - 1 + _grid_first_col
                    Rows(0).Cells(nc).Selected = False
                    Rows(1).Cells(nc).Selected = False
                Next
            End If
        End If
        last_key.Y = e.RowIndex
        last_key.X = e.ColumnIndex
    End Sub

    Protected Overrides Sub OnCellLeave(e As DataGridViewCellEventArgs)
        MyBase.OnCellLeave(e)
        last_key.Y = -1
        last_key.X = -1
    End Sub

    Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)
        MyBase.OnKeyPress(e)
        ' Enter opens the dialog for the current cell with from_mouse False.
        If e.KeyChar = Chr(Keys.Enter) Then
            OpenNewForm(last_key.Y, last_key.X, False)
        End If
    End Sub

    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
        Select Case e.KeyCode
            ' For Enter the base key handling is skipped here; the dialog itself is opened from
            ' OnKeyPress.
            Case Keys.Enter
                e.Handled = True
                Exit Sub
            ' Ctrl+C copies the selection as text. Ctrl+V pastes from the clipboard starting at
            ' the first selected cell, after saving an undo snapshot.
            Case Keys.C
                If e.Control Then
                    SetValuesTxt()
                    Exit Sub
                End If
            Case Keys.V
                If e.Control Then
                    ChangeSelectedValues("", GridCellChangeMode.Paste, False, "", "")
                    Exit Sub
                End If
        End Select
        MyBase.OnKeyDown(e)
    End Sub

    Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
        MyBase.OnMouseMove(e)
        If IsEditing Then Exit Sub
        ' Maps the pointer to a percent of the area right of and below the header bands, using the
        ' control's full Width and Height. Width 400, header width 60 and x 230 give 170 / 340 *
        ' 100 = 50. DotPosPerc clamps values outside 0..100.
        Dim dx As Integer = 0, dy As Integer = 0
        Dim x As Integer = Width
        If RowsHeaderOn Then
            dx = Columns(0).Width + Columns(1).Width
        End If
        Dim y As Integer = Height
        If ColsHeaderOn Then dy = Rows(0).Height + Rows(1).Height
        Dim perc_x As Single = CSng((e.X - dx) / (x - dx) * 100.0)
        Dim perc_y As Single = CSng((e.Y - dy) / (y - dy) * 100.0)
        DotPosPerc = New PointF(perc_x, perc_y)
    End Sub

    Protected Overrides Sub OnCellPainting(e As DataGridViewCellPaintingEventArgs)
        MyBase.OnCellPainting(e)
        If Columns.Count = 0 Then Exit Sub
        If Rows.Count = 0 Then Exit Sub
        Dim selected As Boolean = False
        ' A touched matrix cell is filled with its fading color, and only its border and text are
        ' painted on top, replacing the default background.
        If (_cells_ready And _cell_touched_enabled) AndAlso (e.RowIndex >= _grid_first_row And e.ColumnIndex >= _grid_first_col) AndAlso cell_values(e.RowIndex, e.ColumnIndex).Level > 0 Then
            If (e.State And DataGridViewElementStates.Selected) <> 0 Then selected = True
            Dim touched_brush As New SolidBrush(cell_values(e.RowIndex, e.ColumnIndex).CurrentColor())
            e.Graphics.FillRectangle(touched_brush, e.CellBounds)
            e.Paint(e.CellBounds, DataGridViewPaintParts.Border Or DataGridViewPaintParts.ContentForeground)
            e.Handled = True
            touched_brush.Dispose()
        End If
        Dim pen_width As Integer = 2
        Dim col As Color = Color.Navy
        ' Selected cells get a 2-pixel navy frame instead of the selection background. selected is
        ' True when the touched branch has already painted a selected cell, so it is not painted
        ' twice.
        If (e.State And DataGridViewElementStates.Selected) <> 0 Then
            If selected = False Then
                e.Paint(e.CellBounds, DataGridViewPaintParts.All And Not DataGridViewPaintParts.SelectionBackground)
            End If
            Dim rr As New Rectangle(e.CellBounds.X + 1, e.CellBounds.Y + 1, e.CellBounds.Width - pen_width - 1, e.CellBounds.Height - pen_width - 1)
            Dim pp As New Pen(col, pen_width)
            e.Graphics.DrawRectangle(pp, rr)
            e.Handled = True
            pp.Dispose()
        End If
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        If Rows.Count = 0 Or Columns.Count = 0 Then Exit Sub
        ' With both headers on, the 2 by 2 corner is filled with a diagonal gradient of the two
        ' header back colors. When both axis values are known, the interpolated value at the dot
        ' is written there.
        Dim agg_col As Boolean = ColsHeaderOn And RowsHeaderOn
        If agg_col Then
            Dim sz As New Size(Rows(0).Cells(0).Size.Width + Rows(0).Cells(1).Size.Width - 1, Rows(0).Cells(0).Size.Height + Rows(1).Cells(0).Size.Height - 1)
            Dim rect As New Rectangle(New Point(1, 1), sz)
            Dim brush1 As Brush = New LinearGradientBrush(rect, ColsHeaderBackColor, RowsHeaderBackColor, LinearGradientMode.BackwardDiagonal)
            e.Graphics.FillRectangle(brush1, rect)
            brush1.Dispose()
            If Not _slow_mode AndAlso DotEnabled AndAlso CurrentRowVarValue.Trim <> "" AndAlso CurrentColVarValue.Trim <> "" Then
                Dim testo As String = "RowCol: " & GetDotValueTxt()
                Dim strItemSize As SizeF = e.Graphics.MeasureString(testo, ColsHeaderFont, sz)
                Dim tx As Single = (sz.Width - strItemSize.Width) / 2.0F + 1.0F
                Dim ty As Single = (sz.Height - strItemSize.Height) / 2.0F + 1.0F
                Using fore_brush As New SolidBrush(ColsHeaderForeColor)
                    e.Graphics.DrawString(testo, ColsHeaderFont, fore_brush, tx, ty)
                End Using
            End If
        End If

        If ColsHeaderOn Then
            ' The column title is drawn over row 0 across all matrix columns, starting to the
            ' right of the row header columns.
            Dim pos_x As Integer = 0
            For I As Integer = 0 To _grid_first_col - 1
                pos_x += Columns(I).Width
            Next
            Dim start As New Point(pos_x + 1, 1)
            pos_x = 0
            For I As Integer = _grid_first_col To ColumnCount - 1
                pos_x += Columns(I).Width
            Next
            Dim cdim As New Size(pos_x - 1, Rows(0).Height - 1)
            Dim cr As New Rectangle(start, cdim)

            Dim fr As Brush = New SolidBrush(ColsHeaderBackColor)
            e.Graphics.FillRectangle(fr, cr)
            fr.Dispose()

            ' An empty title is replaced by "-" in the property itself, so ColsHeaderTitle returns
            ' "-" from then on.
            If ColsHeaderTitle = "" Then
                ColsHeaderTitle = "-"
            End If
            Dim title_size As SizeF = e.Graphics.MeasureString(ColsHeaderTitle, ColsHeaderFont, cdim)
            Dim title_x As Single = (cdim.Width - title_size.Width) / 2.0F + start.X
            Dim title_y As Single = (cdim.Height - title_size.Height) / 2.0F + start.Y
            Dim cols_fore_brush As New SolidBrush(ColsHeaderForeColor)
            e.Graphics.DrawString(ColsHeaderTitle, ColsHeaderFont, cols_fore_brush, title_x, title_y)

            If _slow_mode = False And _hide_dot_values = False AndAlso DotEnabled AndAlso CurrentColVarValue.Trim <> "" Then
                Dim col_txt As String = "Row: " & CurrentColVarValue
                Dim col_txt_size As SizeF = e.Graphics.MeasureString(col_txt, ColsHeaderFont, cdim)
                Dim col_txt_x As Single = cdim.Width - col_txt_size.Width + start.X
                Dim col_txt_y As Single = (cdim.Height - col_txt_size.Height) / 2.0F + start.Y
                e.Graphics.DrawString(col_txt, ColsHeaderFont, cols_fore_brush, col_txt_x, col_txt_y)
                If Not RowsHeaderOn Then
                    col_txt = "Col: " & GetDotColValueTxt()
                    col_txt_size = e.Graphics.MeasureString(col_txt, ColsHeaderFont, cdim)
                    col_txt_x = start.X
                    col_txt_y = (cdim.Height - col_txt_size.Height) / 2.0F + start.Y
                    e.Graphics.DrawString(col_txt, ColsHeaderFont, cols_fore_brush, col_txt_x, col_txt_y)
                End If
            End If
            cols_fore_brush.Dispose()
        End If

        If RowsHeaderOn Then
            Dim pos_y As Integer = 0
            For I As Integer = 0 To _grid_first_row - 1
                pos_y += Rows(I).Height
            Next
            Dim rstart As New Point(1, pos_y + 1)
            pos_y = 0
            For I As Integer = _grid_first_row To RowCount - 1
                pos_y += Rows(I).Height
            Next
            Dim rdim As New Size(Columns(0).Width - 1, pos_y - 1)
            Dim rr As New Rectangle(rstart, rdim)
            Dim rb As Brush = New SolidBrush(RowsHeaderBackColor)
            e.Graphics.FillRectangle(rb, rr)
            rb.Dispose()

            If RowsHeaderTitle = "" Then
                RowsHeaderTitle = "-"
            End If

            ' The row title is drawn vertically into a bitmap, which is then rotated 180 degrees
            ' so it reads bottom to top in column 0.
            Dim sf As New StringFormat(StringFormatFlags.DirectionVertical)
            Dim strSize As SizeF = e.Graphics.MeasureString(RowsHeaderTitle, RowsHeaderFont, rdim, sf)
            Dim sx As Single = (rdim.Width - strSize.Width) / 2.0F + rstart.X
            Dim sy As Single = (rdim.Height - strSize.Height) / 2.0F + rstart.Y

            Dim widthScale As Integer = CInt(strSize.Width), heightScale As Integer = CInt(strSize.Height)
            Dim bm As New Bitmap(widthScale, heightScale)
            Dim myGraphics As Graphics = Graphics.FromImage(bm)
            myGraphics.Clear(RowsHeaderBackColor)
            Using rows_fore_brush As New SolidBrush(RowsHeaderForeColor)
                myGraphics.DrawString(RowsHeaderTitle, RowsHeaderFont, rows_fore_brush, 0.0F, 0.0F, sf)
            End Using
            myGraphics.Dispose()
            bm.RotateFlip(RotateFlipType.Rotate180FlipNone)
            e.Graphics.DrawImage(bm, sx, sy)
            bm.Dispose()

            If _slow_mode = False And _hide_dot_values = False AndAlso DotEnabled AndAlso CurrentRowVarValue.Trim <> "" Then
                Dim row_txt As String = "Col: " & CurrentRowVarValue
                Dim row_txt_size As SizeF = e.Graphics.MeasureString(row_txt, RowsHeaderFont, rdim, sf)
                Dim rx As Single = (rdim.Width - row_txt_size.Width) / 2.0F + rstart.X
                Dim ry As Single = rdim.Height - row_txt_size.Height + rstart.Y

                widthScale = CInt(row_txt_size.Width)
                heightScale = CInt(row_txt_size.Height)
                Dim myBitmap As New Bitmap(widthScale, heightScale)
                Dim myGraphics2 As Graphics = Graphics.FromImage(myBitmap)
                myGraphics2.Clear(RowsHeaderBackColor)
                Using rows_fore_brush2 As New SolidBrush(RowsHeaderForeColor)
                    myGraphics2.DrawString(row_txt, RowsHeaderFont, rows_fore_brush2, 0.0F, 0.0F, sf)
                End Using
                myGraphics2.Dispose()
                myBitmap.RotateFlip(RotateFlipType.Rotate180FlipNone)
                e.Graphics.DrawImage(myBitmap, rx, ry)
                myBitmap.Dispose()
            End If
        End If

        ' The dot and crosshair are drawn last so they sit over every cell and header.
        If DotEnabled Then
            DrawDotCross(e.Graphics)
            DrawDotArea(e.Graphics)
        End If
    End Sub

    Protected Overrides Sub OnResize(e As EventArgs)
        MyBase.OnResize(e)
        ' A resize re-fits rows and columns to the new client area through Refresh.
        Refresh()
    End Sub

#End Region

#Region "Public functions"
    Public Function CellsInLine() As String()
        ' Returns matrix values row-major, index = row * GridNumCols + column.
        ' BuildMatrix(String(), ...), ChangeMatrixValues and CellContentChanged use the same
        ' order.
        Dim ris(_grid_num_rows * _grid_num_cols - 1) As String
        Dim counter As Integer = 0
        For II As Integer = _grid_first_row To _grid_num_rows - 1 + _grid_first_row
            For I2 As Integer = _grid_first_col To _grid_num_cols - 1 + _grid_first_col
                ris(counter) = CStr(Rows(II).Cells(I2).Value)
                counter += 1
            Next
        Next
        Return ris
    End Function

    ''' <summary>
    ''' Undo last edit
    ''' </summary>
    Public Sub UndoValues()
        ' Replays the newest snapshot with no_undo True, so undoing pushes no new snapshot, and
        ' then removes it. Snapshots cover the axis values as well as the matrix.
        If NumeroModifiche <= 0 Then Exit Sub
        ChangeSelectedValues("", GridCellChangeMode.Undo, True, _changelist(NumeroModifiche - 1), "")
        _changelist.RemoveAt(NumeroModifiche - 1)
    End Sub

    Public Sub ActivateSlowMode()
        ' Turns off touched-cell marking and the dot value texts, then repaints.
        Me._slow_mode = True
        CellTouchedEnabled = False
        GridStartTimer()
    End Sub

    Public Sub CalcDotX_Perc(col_value As String)   ' Calc DotX_Perc value
        ' Computes the column percentage from the column axis values and sets its flag. The dot
        ' does not move until CalcDot_ShowPos or UpdateDotPos runs.
        Me._dot_col_value = col_value
        Dim requested_value As Double = String2Double(col_value)
        Dim DotX_values(_grid_num_cols - 1) As Double
        For I As Integer = 0 To _grid_num_cols - 1
            DotX_values(I) = String2Double(_cols_header_values(I))
        Next
        _dot_pos_calc.X = CSng(CalcPerc(requested_value, DotX_values))
        _dot_pos_mode = _dot_pos_mode Or DOTPOS_IN_DOTXPERC
    End Sub

    Public Sub CalcDotY_Perc(row_value As String)   ' Calc DotY_Perc value
        ' Same as CalcDotX_Perc, for the row axis.
        Me._dot_row_value = row_value
        Dim requested_value As Double = String2Double(row_value)
        Dim DotY_values(_grid_num_rows - 1) As Double
        For I As Integer = 0 To _grid_num_rows - 1
            DotY_values(I) = String2Double(_rows_header_values(I))
        Next
        _dot_pos_calc.Y = CSng(CalcPerc(requested_value, DotY_values))
        _dot_pos_mode = _dot_pos_mode Or DOTPOS_IN_DOTYPERC
    End Sub

    Public Sub CalcDot_ShowPos()
        ' With both headers on, the dot moves only once both axes have a fresh value since the
        ' last move, and then the flags are cleared. Otherwise it moves at once.
        If RowsHeaderOn And ColsHeaderOn Then
            If _dot_pos_mode = (DOTPOS_IN_DOTXPERC + DOTPOS_IN_DOTYPERC) Then
                DotPosPerc = _dot_pos_calc
                _dot_pos_mode = 0
            End If
        Else
            DotPosPerc = _dot_pos_calc
            _dot_pos_mode = 0
        End If
    End Sub

    Public Sub RefreshDotPos(var_name As String, value As String)
        ' RowVarName is checked first, so when both names are equal only the row axis is updated.
        If var_name = RowVarName Then
            CalcDotY_Perc(value)
            CalcDot_ShowPos()
            dot_pos_row = value
            Exit Sub
        End If
        If var_name = ColVarName Then
            CalcDotX_Perc(value)
            CalcDot_ShowPos()
            dot_pos_col = value
        End If
    End Sub

    Public Sub SetDotPos(var_name As String, value As String)
        ' Like RefreshDotPos, but only stores the computed position; call UpdateDotPos to show it.
        If var_name = RowVarName Then
            CalcDotY_Perc(value)
            dot_pos_row = value
            Exit Sub
        End If
        If var_name = ColVarName Then
            CalcDotX_Perc(value)
            dot_pos_col = value
        End If
    End Sub

    Public Sub UpdateDotPos()
        ' Applies the stored position without checking or clearing the flags.
        DotPosPerc = _dot_pos_calc
    End Sub

    Public Function GetDotPosValue(var_name As String) As String
        If var_name = RowVarName Then
            Return dot_pos_row
        ElseIf var_name = ColVarName Then
            Return dot_pos_col
        End If
        ' Returns "0" when the name matches neither axis variable.
        Return "0"
    End Function

    ''' <summary>
    ''' Seleziona la prima cella della matrice.
    ''' </summary>
    Public Sub SelectFirstMatrixCell()
        ' Clears every cell, then selects the top-left matrix cell.
        For r As Integer = 0 To Rows.Count - 1
            For c As Integer = 0 To Columns.Count - 1
                With Rows(r).Cells(c)
                    .Selected = False
                End With
            Next
        Next
        Rows(_grid_first_row).Cells(_grid_first_col).Selected = True
    End Sub

    Public Sub BuildMatrix(ByVal inline_content As String(), ByVal bypass_limits As Boolean)
        ' Unpacks row-major: with 2 rows and 3 columns, {a, b, c, d, e, f} gives rows a b c and d
        ' e f. The array is declared one larger in each dimension, but only indices below the
        ' counts are filled and read. inline_content must hold at least rows * cols items.
        Dim matrix(GridNumRows, GridNumCols) As String
        Dim counter As Integer = 0
        For I As Integer = 0 To GridNumRows - 1
            For Q As Integer = 0 To GridNumCols - 1
                matrix(I, Q) = inline_content(counter)
                counter += 1
            Next
        Next
        BuildMatrix(matrix, bypass_limits)
    End Sub

    Public Sub BuildMatrix(ByVal m As String(,), ByVal bypass_limits As Boolean)
        ' Stops OnCellEnter from clearing selections while rows and columns are added.
        Me._is_building = True
        Me._grid_first_col = 0
        Me._grid_first_row = 0
        ' The matrix offsets depend on the header flags at build time, so changing RowsHeaderOn or
        ' ColsHeaderOn needs a new BuildMatrix.
        If RowsHeaderOn Then _grid_first_col = 2
        If ColsHeaderOn Then _grid_first_row = 2
        Columns.Clear()

        For I As Integer = 0 To _grid_num_cols - 1 + _grid_first_col
            Dim col As New DataGridViewTextBoxColumn
            col.Name = "Col" & CStr(I)
            col.HeaderText = col.Name
            col.SortMode = DataGridViewColumnSortMode.NotSortable
            col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            Columns.Add(col)
        Next

        Rows.Clear()
        Dim row As DataGridViewRow
        ' Row 0 stays blank for the painted title band. Row 1 gets the column axis values, clamped
        ' and formatted by WhatIsIt and written back into the array.
        If ColsHeaderOn Then
            row = New DataGridViewRow
            row.CreateCells(Me)
            For i1 As Integer = 0 To _grid_num_cols - 1 + _grid_first_col
                row.Cells(i1).Value = ""
            Next
            Rows.Add(row)
            row = New DataGridViewRow
            row.CreateCells(Me)
            row.Cells(0).Value = ""
            row.Cells(1).Value = ""
            For i1 As Integer = _grid_first_col To _grid_num_cols - 1 + _grid_first_col
                Dim what_is As String = _cols_header_values(i1 - _grid_first_col)
                what_is = WhatIsIt(CellType.HeaderColCell, what_is, i1 - _grid_first_col, bypass_limits)
                row.Cells(i1).Value = what_is
                _cols_header_values(i1 - _grid_first_col) = what_is
            Next
            Rows.Add(row)
        End If
        For i0 As Integer = 0 To _grid_num_rows - 1
            row = New DataGridViewRow
            row.CreateCells(Me)
            ' Column 0 stays blank for the vertical title, and column 1 gets the row axis value,
            ' which is also written back.
            If RowsHeaderOn Then
                Dim what_is As String = _rows_header_values(i0)
                what_is = WhatIsIt(CellType.HeaderRowCell, what_is, i0, bypass_limits)
                row.Cells(0).Value = ""
                row.Cells(1).Value = what_is
                _rows_header_values(i0) = what_is
            End If
            Rows.Add(row)
        Next
        ' cnt is the row-major matrix index, which is also the index into CellBuonds for per-cell
        ' limits.
        Dim cnt As Integer = 0
        For i0 As Integer = _grid_first_row To _grid_num_rows - 1 + _grid_first_row
            For i1 As Integer = _grid_first_col To _grid_num_cols - 1 + _grid_first_col
                Dim what_is As String = m(i0 - _grid_first_row, i1 - _grid_first_col)
                what_is = WhatIsIt(CellType.StandardCell, what_is, cnt, bypass_limits)
                Rows(i0).Cells(i1).Value = what_is
                cnt += 1
            Next
        Next

        ' After filling, this resets fade levels, applies the touched color, re-sizes and
        ' restyles, arms the timer when the dot can be shown, and raises MatrixContentChanged.
        _is_building = False
        InitCellValues()
        SetCellTouchedColor()
        Refresh()
        If RowsHeaderOn And ColsHeaderOn And DotEnabled Then
            LocalTimer_active = True
        End If
        RaiseEvent MatrixContentChanged(Me)
    End Sub

    Public Sub ReBuildHeaders(ByVal bypass_limits As Boolean, Optional ByVal raise_events As Boolean = True)
        ' Rewrites the axis cells from the arrays, assigning only cells whose formatted text
        ' differs. Header events therefore fire only on real changes, and only when raise_events
        ' is True. Exceptions from Refresh are swallowed.
        Dim col_changed As Boolean = False
        Dim row_changed As Boolean = False
        If ColsHeaderOn Then
            For c As Integer = _grid_first_col To _grid_num_cols - 1 + _grid_first_col
                Dim what_is As String = _cols_header_values(c - _grid_first_col)
                what_is = WhatIsIt(CellType.HeaderColCell, what_is, c - _grid_first_col, bypass_limits)
                If Not (Rows(1).Cells(c).Value = what_is) Then
                    col_changed = True
                    Rows(1).Cells(c).Value = what_is
                End If
            Next
        End If
        If RowsHeaderOn Then
            For r As Integer = _grid_first_row To _grid_num_rows - 1 + _grid_first_row
                Dim what_is As String = _rows_header_values(r - _grid_first_row)
                what_is = WhatIsIt(CellType.HeaderRowCell, what_is, r - _grid_first_row, bypass_limits)
                If Not (Rows(r).Cells(1).Value = what_is) Then
                    row_changed = True
                    Rows(r).Cells(1).Value = what_is
                End If
            Next
        End If
        Try
            Refresh()
        Catch ex As Exception
        End Try
        If ColsHeaderOn And col_changed Then
            If raise_events Then
                RaiseEvent HeaderColContentChanged(Me)
            End If
        End If
        If RowsHeaderOn And row_changed Then
            If raise_events Then
                RaiseEvent HeaderRowContentChanged(Me)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the celltype of a cell
    ''' </summary>
    Public Function GetCellType(ByVal row As Integer, ByVal col As Integer) As CellType
        ' Layout with both headers on: row 0 and column 0 are title bands and (1, 1) is the
        ' corner, all None. Row 1 holds column axis values and column 1 row axis values, so (1, 5)
        ' is HeaderColCell, (4, 1) HeaderRowCell and (4, 5) StandardCell. With one header only,
        ' its title line is None and its axis line is a header.
        If RowsHeaderOn And ColsHeaderOn Then
            If row = 0 Or col = 0 Then Return CellType.None
            If row = 1 And col = 1 Then Return CellType.None
            If row = 1 Then
                Return CellType.HeaderColCell
            ElseIf col = 1 Then
                Return CellType.HeaderRowCell
            Else
                Return CellType.StandardCell
            End If
        Else
            If RowsHeaderOn = False And ColsHeaderOn Then
                If row = 0 Then
                    Return CellType.None
                ElseIf row = 1 Then
                    Return CellType.HeaderColCell
                Else
                    Return CellType.StandardCell
                End If
            ElseIf RowsHeaderOn And ColsHeaderOn = False Then
                If col = 0 Then
                    Return CellType.None
                ElseIf col = 1 Then
                    Return CellType.HeaderRowCell
                Else
                    Return CellType.StandardCell
                End If
            End If
        End If
        Return CellType.StandardCell
    End Function

    Public Function ChangeHeaderValues(ByVal values As String(), Optional ByVal forced_type As CellType = CellType.None, Optional ByVal raise_events As Boolean = True) As Boolean
        ' With forced_type None, the type comes from the current selection, and False is returned
        ' if that is not a header. values must hold at least as many entries as the axis.
        Select Case forced_type
            Case CellType.None
                Select Case SelectedCellType
                    Case CellType.HeaderColCell
                        ' Ridisegno matrice e headers
                        For I As Integer = 0 To _grid_num_cols - 1
                            _cols_header_values(I) = WhatIsIt(CellType.HeaderColCell, values(I), I, False)
                        Next
                    Case CellType.HeaderRowCell
                        ' Ridisegno matrice e header
                        For I As Integer = 0 To _grid_num_rows - 1
                            _rows_header_values(I) = WhatIsIt(CellType.HeaderRowCell, values(I), I, False)
                        Next
                    Case Else
                        Return False
                End Select
            Case CellType.HeaderColCell
                For I As Integer = 0 To _grid_num_cols - 1
                    _cols_header_values(I) = WhatIsIt(CellType.HeaderColCell, values(I), I, False)
                Next
            Case CellType.HeaderRowCell
                For I As Integer = 0 To _grid_num_rows - 1
                    _rows_header_values(I) = WhatIsIt(CellType.HeaderRowCell, values(I), I, False)
                Next
            Case Else
                Return False
        End Select
        ' Values are clamped here and again in ReBuildHeaders; formatting an already formatted
        ' value gives the same text.
        ReBuildHeaders(False, raise_events)
        Return True
    End Function

    Public Function ChangeMatrixValues(ByVal inline_content As String(), Optional ByVal no_undo As Boolean = False, Optional ByVal raise_events As Boolean = True) As Boolean ' Sostituisce i valori della matrice
        ' Saves a snapshot unless no_undo is set. Values are taken row-major from inline_content
        ' and clamped with their matrix index.
        If no_undo = False Then
            SaveUndoList()
        End If
        Dim cnt As Integer = 0
        For r As Integer = _grid_first_row To _grid_num_rows - 1 + _grid_first_row
            For c As Integer = _grid_first_col To _grid_num_cols - 1 + _grid_first_col
                Dim currentvalue As String = inline_content(cnt)
                ' Throws if a target is not a matrix cell, which happens only if the header flags
                ' have changed since BuildMatrix.
                If GetCellType(r, c) <> CellType.StandardCell Then Throw New Exception("Celltype of destination is different from celltype of source.")
                currentvalue = WhatIsIt(CellType.StandardCell, currentvalue, cnt, False)
                Rows(r).Cells(c).Value = currentvalue
                ' Raises one CellContentChanged per cell, with the formatted text and the
                ' row-major index; no MatrixContentChanged is raised here.
                If raise_events Then RaiseEvent CellContentChanged(Me, currentvalue, cnt)
                cnt += 1
            Next
        Next
        SetCellsColor()
        Return True
    End Function

    Public Sub RestoreDeafultValuesOnTheWholeTable()    ' Restituisce tutta la tabella allo stato di default
        SaveUndoList()

        ' Header defaults are copied into the existing arrays and must fit in them; a Nothing
        ' default keeps the current axis values.
        If DefaultColHeaderValues IsNot Nothing Then
            DefaultColHeaderValues.CopyTo(ColsHeaderValues, 0)
        End If
        If DefaultRowHeaderValues IsNot Nothing Then
            DefaultRowHeaderValues.CopyTo(RowsHeaderValues, 0)
        End If

        ReBuildHeaders(False, True)
        ' DefaultMatrixValues is read without a Nothing check and must hold rows * cols values.
        ' BuildMatrix raises MatrixContentChanged itself, so listeners receive it twice from this
        ' method.
        Dim mydef(GridNumRows, GridNumCols) As String, cnt As Integer = 0
        For I As Integer = 0 To GridNumRows - 1
            For Q As Integer = 0 To GridNumCols - 1
                mydef(I, Q) = DefaultMatrixValues(cnt)
                cnt += 1
            Next
        Next
        BuildMatrix(mydef, False)
        SelectFirstMatrixCell()
        SetCellsColor()
        RaiseEvent MatrixContentChanged(Me)
    End Sub

    Public Sub ChangeSelectedValues(ByVal v As String, ByVal mode As GridCellChangeMode, Optional ByVal no_undo As Boolean = False, Optional ByVal undo_txt As String = "", Optional ByVal canape_map_string As String = "")
        ' The snapshot is taken before any value changes.
        If no_undo = False Then
            SaveUndoList()
        End If

        Dim v_value As Double = String2Double(v)
        Dim start_row As Integer = 0, start_col As Integer = 0
        Dim rowscliped As New ClipboardMatrix()
        Dim checkall As Boolean = False, raise_cell_events As Boolean = False, raise_row_events As Boolean = False
        ' Paste parses the clipboard and applies it to the selected cells. PasteAll, the map mode
        ' and Undo set checkall, which makes every cell from row 1 and column 1 a target. The
        ' other modes pick the event: a fully selected matrix gives one MatrixContentChanged, a
        ' row with several selected cells gives RowContentChanged per row, and anything else gives
        ' CellContentChanged per cell.
        Select Case mode
            Case GridCellChangeMode.Paste
                rowscliped = GetClipboardClipboardMatrixStringbyPaste()
            Case GridCellChangeMode.PasteAll
                rowscliped = GetClipboardClipboardMatrixStringbyPaste()
                checkall = True
            Case GridCellChangeMode.FromCanapeMap
                rowscliped = GetClipboardClipboardMatrixStringbyCanapeClipboard(canape_map_string)
                checkall = True
            Case GridCellChangeMode.Undo
                rowscliped = GetClipboardClipboardMatrixStringbyPaste(undo_txt)
                checkall = True
            Case Else
                If IsAllMatrixSelected() = False Then
                    If HasMultiSelectedRow() Then
                        raise_row_events = True
                    Else
                        raise_cell_events = True
                    End If
                End If
        End Select

        Dim first_cell As Boolean = True, t_cell_type As CellType = CellType.None
        Dim loop_first_row As Integer = 0, loop_first_col As Integer = 0
        ' With checkall, the loops start at row 1 and column 1 when the headers are on, skipping
        ' only the title bands; this matches the GetStateTxt layout.
        If checkall Then
            If RowsHeaderOn Then
                loop_first_col = 1
            End If
            If ColsHeaderOn Then
                loop_first_row = 1
            End If
        End If
        Dim slc_r_start As Integer = -1, slc_r_end As Integer = -1
        For r0 As Integer = loop_first_row To _grid_num_rows - 1 + _grid_first_row
            For c0 As Integer = loop_first_col To _grid_num_cols - 1 + _grid_first_col
                If Rows(r0).Cells(c0).Selected Or checkall Then
                    ' The first target becomes the paste origin. slc_r_start and slc_r_end track
                    ' the first and last target column in the current row, for row events.
                    If first_cell Then
                        first_cell = False
                        start_row = r0
                        start_col = c0
                        slc_r_start = c0
                    Else
                        slc_r_end = c0
                    End If
                    Dim w1 As Double = String2Double(CStr(Rows(r0).Cells(c0).Value)), d As Double = 0.0
                    Select Case mode
                        Case GridCellChangeMode.Add
                            d = w1 + v_value
                        Case GridCellChangeMode.AddPerc
                            d = w1 * v_value / 100.0 + w1
                        Case GridCellChangeMode.SetTo
                            d = v_value
                        Case GridCellChangeMode.Paste, GridCellChangeMode.PasteAll, GridCellChangeMode.FromCanapeMap, GridCellChangeMode.Undo
                            ' Takes the paste value at the same offset from the origin: with
                            ' origin at row 3, column 4 and 2 pasted columns, the cell at row 4,
                            ' column 5 reads index 1 * 2 + 1 = 3. Cells outside the pasted block,
                            ' or left of the origin, keep their value.
                            If c0 >= start_col And rowscliped.NumRows > r0 - start_row And rowscliped.NumCols > c0 - start_col Then
                                d = String2Double(rowscliped.Values((r0 - start_row) * rowscliped.NumCols + c0 - start_col))
                            Else
                                d = w1
                            End If
                    End Select
                    ' The cell type picks the limits index. Matrix cells use their row-major
                    ' index: with offsets 2 and 2 and 10 columns, the cell at row 3, column 5 gets
                    ' index 13. Axis cells use their axis position, and None cells are not
                    ' written.
                    t_cell_type = GetCellType(r0, c0)
                    Select Case t_cell_type
                        Case CellType.StandardCell
                            Dim count As Integer = c0 - _grid_first_col + _grid_num_cols * (r0 - _grid_first_row)
                            Dim risult_str As String = WhatIsIt(t_cell_type, CStr(d), count, False)
                            Rows(r0).Cells(c0).Value = risult_str
                            If raise_row_events = False And raise_cell_events Then
                                RaiseEvent CellContentChanged(Me, risult_str, count)
                            End If
                        Case CellType.HeaderColCell
                            Dim count As Integer = c0 - _grid_first_col
                            Dim risult_str As String = WhatIsIt(t_cell_type, CStr(d), count, False)
                            Rows(r0).Cells(c0).Value = risult_str
                        Case CellType.HeaderRowCell
                            Dim count As Integer = r0 - _grid_first_row
                            Dim risult_str As String = WhatIsIt(t_cell_type, CStr(d), count, False)
                            Rows(r0).Cells(c0).Value = risult_str
                    End Select
                End If
            Next
            ' After each row, raises RowContentChanged with the values from the first to the last
            ' target column, unselected cells in between included, and with the index of the first
            ' one. first_cell is reset so the next row starts fresh.
            If raise_row_events And slc_r_start > -1 Then
                If slc_r_end < slc_r_start Then slc_r_end = slc_r_start
                Dim s(slc_r_end - slc_r_start) As String, ss As Integer = 0
                For sc As Integer = slc_r_start To slc_r_end
                    s(ss) = CStr(Rows(r0).Cells(sc).Value)
                    ss += 1
                Next
                Dim count As Integer = slc_r_start - _grid_first_col + _grid_num_cols * (r0 - _grid_first_row)
                RaiseEvent RowContentChanged(Me, s, count)
                slc_r_start = -1 : slc_r_end = -1
                first_cell = True
            End If
        Next

        ' The bulk modes recolor, copy the header cells back into the arrays, and raise only
        ' AllGridChanged.
        If mode = GridCellChangeMode.PasteAll Or mode = GridCellChangeMode.FromCanapeMap Or mode = GridCellChangeMode.Undo Then
            SetCellsColor()
            UpdateHeaderValuesFromGrid()
            RaiseEvent AllGridChanged(Me)
            Exit Sub
        End If

        ' Otherwise the event depends on the type of the last cell processed. Matrix cells recolor
        ' and raise MatrixContentChanged only if no per-cell or per-row events were raised; header
        ' cells are copied back into the arrays and raise the header event.
        Select Case t_cell_type
            Case CellType.StandardCell
                SetCellsColor()
                If raise_cell_events = False And raise_row_events = False Then
                    RaiseEvent MatrixContentChanged(Me)
                End If
            Case CellType.HeaderRowCell
                UpdateHeaderValuesFromGrid()
                RaiseEvent HeaderRowContentChanged(Me)
            Case CellType.HeaderColCell
                UpdateHeaderValuesFromGrid()
                RaiseEvent HeaderColContentChanged(Me)
        End Select
    End Sub

    ''' <summary>
    ''' In every event, p0 is the grid. For CellContentChanged, p1 is the new text and p2 the
    ''' row-major matrix index. For RowContentChanged, p1 holds the texts from the first to the last
    ''' target column of one row and p2 is the index of the first.
    ''' </summary>
    Public Event HeaderColContentChanged(ByVal p0 As Object)
    Public Event HeaderRowContentChanged(ByVal p0 As Object)
    Public Event MatrixContentChanged(ByVal p0 As Object)
    Public Event CellContentChanged(ByVal p0 As Object, ByVal p1 As String, ByVal p2 As Integer)
    Public Event RowContentChanged(ByVal p0 As Object, ByVal p1 As String(), ByVal p2 As Integer)
    Public Event AllGridChanged(ByVal p0 As Object)
#End Region
End Class
