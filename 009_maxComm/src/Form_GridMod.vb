' Dialog that changes a CustomGrid's selected cells or headers. It can set, offset or linearly
' change the selection from one numeric value, edit all row or column header values in generated
' text boxes, copy, paste or undo, and build header or matrix values from collected reading/value
' pairs by piecewise-linear interpolation or from a gain and offset. One of two constructors
' supplies either an IGridModArgs object or a tag_CONTROLLO_MAX with language and settings, and
' ToggleFormGUI stores them. Load then measures the designer layout in ProportionToWindow and
' sizes the window for the mode. The linear and collect check boxes swap the visible panel and
' restore the sizes computed at load. Every action that changes the grid sets DialogResult to OK
' before closing.
Imports max_Controlli
Imports CommonLibVB
Imports CommonLibVB.Utils

''' <summary>
''' Lifetime: construct, show, then the form closes itself after any action that sends data to the
''' grid or copies to the clipboard; Escape closes it with no change.
''' </summary>
Public Class Form_GridMod

#Region "Variables"
    'GUI values
    Private spacing As Integer = 6

    ''' <summary>
    ''' Window sizes for each layout, computed once in ProportionToWindow and reapplied whenever the
    ''' linear or collect panel is toggled; min_y is reduced in Load when the sensor group is
    ''' hidden, and min_y_head stays 0 until Load builds the header boxes.
    ''' </summary>
    Private min_y As Integer
    Private min_x As Integer
    Private min_x_head As Integer
    Private min_x_aid As Integer
    Private min_x_lin As Integer
    Private min_y_head As Integer
    Private min_y_aid As Integer
    Private min_y_lin As Integer

    'Form characters
    Private left_right_bord As Integer
    ''' <summary>
    ''' Non-client height left after removing both side borders, that is the caption height, used to
    ''' turn a client-area bottom into a window height.
    ''' </summary>
    Private bottom_bord As Integer

    ''' <summary>
    ''' Pixel distance from the mouse pointer to the form's top-left corner when the form opens at
    ''' the pointer.
    ''' </summary>
    Private offset As New Point(17, 17)

    'cell
    Private r, c As Integer

    ''' <summary>
    ''' Chooses the opening position in Load: the mouse pointer plus offset, or the bottom-right
    ''' corner of the cell at r and c.
    ''' </summary>
    Private is_to_mouse_pos As Boolean = False

    'Parameters
    Private grid As CustomGrid
    ''' <summary>
    ''' Set only by the second constructor; when params is Nothing it supplies titles, units and
    ''' value ranges, and with user_lang it is required by Show_Fields.
    ''' </summary>
    Private control_max As tag_CONTROLLO_MAX
    ''' <summary>
    ''' Set only by the first constructor; when not Nothing, labels and ranges come from it and from
    ''' the grid, and control_max is Nothing.
    ''' </summary>
    Private params As IGridModArgs

    'Number of cell to be generated
    Private mCells_number As Integer = 0

    ''' <summary>
    ''' Which part of the grid is being edited; it decides window size, whether header boxes are
    ''' built and which group of limits Setup_Value_Min_Max reads.
    ''' </summary>
    Private m_mode As ShowMode

    ''' <summary>
    ''' Radio button currently checked; Setup_Value_Min_Max reads its Name to choose the value
    ''' range.
    ''' </summary>
    Private radio_checked As RadioButton

    Private grid_scrollbar_margin As Integer
    ''' <summary>
    ''' Index of the dgv row last entered or clicked, -1 until then; the Up key in collect mode
    ''' writes the current reading into the row above it.
    ''' </summary>
    Private row_with_focus As Integer = -1
    Private user_lang As UserLanguageXls
    Private user_settings As UserSettings

    Public Property HelpInterpolaText As String = ""

    ''' <summary>
    ''' Matrix, RowHeaders and ColHeaders are aliases holding the same values as Cell, HeaderRow and
    ''' HeaderCol, so either name matches in a Select Case.
    ''' </summary>
    Public Enum ShowMode
        Cell = 0
        HeaderRow = 1
        HeaderCol = 2
        ' CustomGrid's names
        Matrix = Cell
        RowHeaders = HeaderRow
        ColHeaders = HeaderCol
    End Enum

#End Region

    ''' <summary>
    ''' Runs only while the collect panel is open (chk_collect enables the timer) and polls the
    ''' grid's current header variable into txt_read; the row header wins when both are on, and a
    ''' blank value shows "-" and disables adding a point.
    ''' </summary>
    Private Sub TimerAid_Tick(sender As Object, e As EventArgs) Handles TimerAid.Tick
        Dim value As String = ""

        If grid.RowsHeaderOn Then
            value = grid.CurrentRowVarValue
        ElseIf grid.ColsHeaderOn Then
            value = grid.CurrentColVarValue
        End If

        If value.Trim() <> "" Then
            btn_table_add.Enabled = True
            txt_read.Text = value
        Else
            btn_table_add.Enabled = False
            txt_read.Text = "-"
        End If
    End Sub

    ''' <summary>
    ''' Escape closes the dialog whatever the mode. In collect mode, releasing Up copies the reading
    ''' into column 0 of the row above row_with_focus: with row_with_focus 3 and RowCount 5, row 2
    ''' gets the value; row 0 and a value of -1 are excluded.
    ''' </summary>
    Private Sub Form_GridMod_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        Select Case e.KeyCode
            Case Keys.Escape
                Me.Close()

        End Select

        If chk_collect.Checked Then
            If e.KeyCode = Keys.Up Then
                If row_with_focus >= 1 AndAlso row_with_focus <= (dgv.RowCount - 1) Then
                    dgv.Rows(row_with_focus - 1).Cells(0).Value = String2Double(txt_read.Text)
                End If
            End If
        End If

    End Sub

    Private Sub Form_GridMod_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

    End Sub

    ''' <summary>
    ''' Detaches the handlers from the generated header boxes, found by the same name prefix and
    ''' index used in Load; in Cell mode mCells_number is 0 and the loop does nothing. Focus then
    ''' goes back to the grid and its window is brought to the front.
    ''' </summary>
    Private Sub Form_GridMod_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        For i = 0 To mCells_number - 1
            Dim ctrl As Control = Me.Panel_Header.Controls.Item("textbox_变量" & i)
            RemoveHandler ctrl.TextChanged, AddressOf TextChangedHandler
            RemoveHandler ctrl.KeyDown, AddressOf KeyDownHandler
            RemoveHandler ctrl.GotFocus, AddressOf ControlGotFocus
        Next

        grid.Focus()
        grid.TopLevelControl.BringToFront()

    End Sub

    ''' <summary>
    ''' Entry for callers that describe the grid with IGridModArgs; params is stored before
    ''' ToggleFormGUI because setting a radio button there can already run Setup_Value_Min_Max,
    ''' which reads params. Language, settings and control_max are Nothing, so tooltips fall back to
    ''' English text.
    ''' </summary>
    Public Sub New(ByRef c As CustomGrid, row As Integer, col As Integer, mode As ShowMode, ByRef params As IGridModArgs, Optional to_mouse_pos As Boolean = True)
        Me.params = params

        ToggleFormGUI(c, row, col, mode, Nothing, Nothing, Nothing, to_mouse_pos)
    End Sub


    ''' <summary>
    ''' Entry for table controls: params is Nothing, so titles, units and ranges come from cm
    ''' through control_max, with text from user_lang.
    ''' </summary>
    Public Sub New(ByRef c As CustomGrid, row As Integer, col As Integer, mode As ShowMode, ByRef user_lang As UserLanguageXls, ByRef user_settings As UserSettings, ByRef cm As tag_CONTROLLO_MAX, Optional to_mouse_pos As Boolean = True)
        params = Nothing

        ToggleFormGUI(c, row, col, mode, user_lang, user_settings, cm, to_mouse_pos)
    End Sub

    ''' <summary>
    ''' Shared setup for both constructors. InitializeComponent must run first, because the radio
    ''' buttons it creates are referenced right after. The saved change mode 0 to 3 picks radio1 to
    ''' radio4, with radio1 when no settings exist. grid, control_max, r, c and m_mode are all
    ''' assigned before the radio is checked on the last line, because that check can raise
    ''' seleziona_check_gain_linear, which reads them through Setup_Value_Min_Max.
    ''' </summary>
    Private Sub ToggleFormGUI(ByRef c As CustomGrid, row As Integer, col As Integer, mode As ShowMode, ByRef user_lang As UserLanguageXls, ByRef user_settings As UserSettings, ByRef cm As tag_CONTROLLO_MAX, to_mouse_pos As Boolean)
        ' This call is required by the designer.
        InitializeComponent()

        Me.user_lang = user_lang
        Me.user_settings = user_settings

        If Me.user_settings Is Nothing Then
            radio_checked = radio1
        Else
            Select Case Me.user_settings.Load_GridChangeMode()
                Case 0
                    radio_checked = radio1
                Case 1
                    radio_checked = radio2
                Case 2
                    radio_checked = radio3
                Case 3
                    radio_checked = radio4
                Case Else
            End Select
        End If

        grid = c

        control_max = cm

        Me.r = row
        Me.c = col

        'Default show mode
        m_mode = mode

        is_to_mouse_pos = to_mouse_pos

        radio_checked.Checked = True

    End Sub

    ''' <summary>
    ''' Fixed order: hide the optional panels, measure the designer layout in ProportionToWindow
    ''' before any resize, size the window for the mode, build the header boxes, place the window,
    ''' then fill texts, the dgv and button states, and finally set the value range.
    ''' </summary>
    Private Sub Form_GridMod_Load(sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim text_arr() As String = Nothing

        Panel_Header.Visible = False

        Panel_Aided.Visible = False

        chk_linear.Checked = False
        chk_collect.Checked = False

        Setup_ToolTips()

        ProportionToWindow()

        ' Undo is offered only when the grid has recorded at least one change.
        btn_undo.Enabled = grid.NumeroModifiche > 0

        ' The sensor tools appear only when exactly one header kind is on and the grid's
        ' DotEnabled is set. Otherwise the group's height plus spacing, which ProportionToWindow
        ' added to min_y, is taken back out.
        If History_DotEnabled() Then
            group_sensor_setup.Visible = True
            chk_linear.Enabled = True
            chk_collect.Enabled = True
            btn_table_add.Enabled = False
            lbl_read.Text = Panel_History_TextVarName()
        Else
            group_sensor_setup.Visible = False
            chk_linear.Enabled = False
            chk_collect.Enabled = False
            btn_table_add.Enabled = False
            lbl_read.Text = ""
            min_y -= group_sensor_setup.Height + spacing
        End If

        ' cell value is visible only when cell edit is shown
        If grid.MultiSelection Then
            lbl_value.Text = "Multiple selection"
            lbl_value.ForeColor = Color.Gray
        Else
            lbl_value.Text = grid.SelectedValue
            lbl_value.ForeColor = Color.Black
        End If

        ' Header modes set only the width here; their height depends on how many header boxes are
        ' built below.
        Select Case m_mode
            Case ShowMode.Cell
                Me.Width = min_x
                Me.Height = min_y
                mCells_number = 0
                text_arr = Nothing
            Case ShowMode.HeaderRow
                Me.Width = min_x_head
                mCells_number = grid.GridNumRows
                text_arr = grid.RowsHeaderValues
            Case ShowMode.HeaderCol
                Me.Width = min_x_head
                mCells_number = grid.GridNumCols
                text_arr = grid.ColsHeaderValues
        End Select

        ' One text box per grid row or column, stacked from Panel_Value.Top in steps of box height
        ' plus spacing: with height 20 and spacing 6 the tops are Panel_Value.Top + 0, 26, 52 and
        ' so on. The index in each name lets btn_header_Click and FormClosing find the box again.
        If m_mode <> ShowMode.Cell Then
            Panel_Header.Visible = True

            'create the header text boxes
            Static txtboxgen As Integer = 0
            For i As Integer = 0 To mCells_number - 1
                Dim x As New TextBox()
                x.BackColor = Color.Beige
                ' Same font family as txt_value, 7 points smaller and bold; txt_value is hidden
                ' later and only serves as a size and font template.
                x.Font = New Font(txt_value.Font.Name, txt_value.Font.Size - 7, FontStyle.Bold)
                x.Size = txt_value.Size
                x.Top = (i * (x.Height + spacing)) + Panel_Value.Top
                x.Left = btn_header.Left
                x.Name = "textbox_变量" & i
                x.TextAlign = HorizontalAlignment.Right
                x.Visible = True
                x.Text = text_arr(i)
                x.TabIndex = 21 + i
                txtboxgen = x.Height
                Me.Panel_Header.Controls.Add(x)

                AddHandler x.TextChanged, AddressOf TextChangedHandler
                AddHandler x.KeyDown, AddressOf KeyDownHandler
                AddHandler x.GotFocus, AddressOf ControlGotFocus

            Next

            ' The apply button stays disabled until TextChangedHandler sees an edit. It goes right
            ' below the last box: with 3 boxes of height 20, spacing 6 and Panel_Value.Top 10, its
            ' top is 10 + 3 × 26 = 88. The window height is then the button bottom plus spacing
            ' and the non-client borders, never less than min_y.
            Me.btn_header.Enabled = False
            Me.btn_header.Top = (Me.mCells_number * (txtboxgen + spacing)) + Panel_Value.Top
            Me.Height = btn_header.Top + btn_header.Height + spacing + left_right_bord * 2 + bottom_bord
            If Me.Height < min_y Then
                Me.Height = min_y
            End If

            ' Stored so that closing the linear or collect panel restores this header layout
            ' height.
            min_y_head = Me.Height
        End If

        Dim rect As Rectangle
        Dim abs_point As Point
        If is_to_mouse_pos Then
            Me.StartPosition = FormStartPosition.Manual
            Me.Location = Control.MousePosition + CType(offset, Size)
        Else
            rect = grid.GetCellDisplayRectangle(c, r, True)
            ' Bottom-right corner of cell (c, r) in grid coordinates, turned into screen
            ' coordinates for the form location.
            abs_point = New Point(rect.Location.X + rect.Width, rect.Location.Y + rect.Height)
            Me.Location = grid.PointToScreen(abs_point)
        End If

        ' Runs after either placement, so a form opened near a screen edge is moved back into
        ' view.
        Utils.CorrectFormLocationToEnsureFullVisibility(Me)

        ' The title must be set before FromTableSetGui and Refresh_Grid_Part, which copy Me.Text
        ' into labels and dgv column headers.
        Me.Text = FormTitle()

        FromTableSetGui()
        Refresh_Grid_Part()
        select_autogen_option()

        'Enable or disable the collect and linear check boxes
        Select Case grid.AutoSetupMode
            Case GridAutoSetupMode.None
                chk_collect.Enabled = False
                chk_linear.Enabled = False
            Case GridAutoSetupMode.OnlyPointsCollection
                chk_linear.Enabled = False
            Case GridAutoSetupMode.OnlyGainOffset
                chk_collect.Enabled = False
            Case Else

        End Select

        txt_value.Visible = False

        ' Select(0, 100) highlights the whole shown number so typing replaces it.
        num_value.Focus()
        Setup_Value_Min_Max()
        num_value.Select(0, 100)

    End Sub

    ''' <summary>
    ''' Measures the designer layout while the form still has its design size. left_right_bord is
    ''' half the gap between outer and client width. bottom_bord is what remains of the height gap
    ''' after two side borders: a height gap of 39 with 8-pixel sides gives 23. Each minimum width
    ''' is the panel plus a left margin on both sides plus borders; the header layout adds
    ''' Panel_Header and a third margin because Panel_Header sits to the right of Panel_Main. min_y
    ''' also reserves room for the sensor group, which Load removes when the group is hidden.
    ''' </summary>
    Private Sub ProportionToWindow()
        Panel_Header.Left = Panel_Main.Left * 2 + Panel_Main.Width
        Panel_Aided.Left = Panel_Main.Left
        Panel_Linear.Left = Panel_Main.Left

        ' For example, a 26-pixel difference between Width and ClientSize.Width gives 13.
        left_right_bord = CInt((Me.Width - ClientSize.Width) / 2)

        bottom_bord = Me.Height - ClientSize.Height - left_right_bord * 2

        'Main Panel
        min_x = Panel_Main.Left * 2 + Panel_Main.Width + left_right_bord * 2
        min_y = Panel_Main.Top * 2 + Panel_Main.Height + left_right_bord * 2 + _
            bottom_bord + spacing + group_sensor_setup.Height + spacing

        'Header Panel
        min_x_head = Panel_Main.Left * 3 + Panel_Main.Width + Panel_Header.Width + left_right_bord * 2
        min_y_head = 0

        'Aided Panel
        min_x_aid = Panel_Aided.Left * 2 + Panel_Aided.Width + left_right_bord * 2
        min_y_aid = Panel_Aided.Top * 2 + Panel_Aided.Height + left_right_bord * 2 + _
            bottom_bord + spacing

        'Linear Panel
        min_x_lin = Panel_Linear.Left * 2 + Panel_Linear.Width + left_right_bord * 2
        min_y_lin = Panel_Linear.Top * 2 + Panel_Linear.Height + left_right_bord * 2 + _
            bottom_bord + spacing
    End Sub


    ''' <summary>
    ''' label_right is the gap between lbl_asse_x and the right edge of pict_linear, taken before
    ''' the text changes; recomputing Left after the new text keeps that right gap when the label's
    ''' width changes. lbl_lin_a shows the header unit "vs" the variable unit on three lines.
    ''' </summary>
    Private Sub FromTableSetGui()
        Dim label_right As Integer = pict_linear.Width - lbl_asse_x.Left - lbl_asse_x.Width

        lbl_asse_y.Text = Panel_History_Header_Title()
        lbl_asse_x.Text = Me.Text
        lbl_asse_x.Left = pict_linear.Width - label_right - lbl_asse_x.Width
        lbl_lin_b.Text = Panel_History_Header_UnitToShow()
        lbl_lin_a.Text = Panel_History_Header_UnitToShow() & vbCrLf & "vs" & vbCrLf & Panel_History_TextVarUnit()
        btn_lin_gen.Text = "Add point " & lbl_asse_x.Text

    End Sub

    ''' <summary>
    ''' English fallback texts are used when no language data was passed (the IGridModArgs
    ''' constructor).
    ''' </summary>
    Private Sub Setup_ToolTips()
        ToolTip1.InitialDelay = 21
        ToolTip1.ReshowDelay = 100
        ToolTip1.AutoPopDelay = 194

        If user_lang Is Nothing Then
            ToolTip1.SetToolTip(btn_copy_all, "Copy all")
            ToolTip1.SetToolTip(btn_copy_selected, "Copy selected")
            ToolTip1.SetToolTip(btn_paste_all, "Paste all")
            ToolTip1.SetToolTip(btn_undo, "Undo")
        Else
            ToolTip1.SetToolTip(btn_copy_all, user_lang.GetText_MainText("CopyAll"))
            ToolTip1.SetToolTip(btn_copy_selected, user_lang.GetText_MainText("CopySelected"))
            ToolTip1.SetToolTip(btn_paste_all, user_lang.GetText_MainText("PasteAll"))
            ToolTip1.SetToolTip(btn_undo, user_lang.GetText_MainText("Undo"))
        End If

        ToolTip1.IsBalloon = True
        ToolTip1.UseAnimation = True
    End Sub

    ''' <summary>
    ''' The sensor-assisted tools work along one header axis, so they are off when both row and
    ''' column headers are on, and otherwise follow the grid's DotEnabled.
    ''' </summary>
    Private Function History_DotEnabled() As Boolean
        If grid.RowsHeaderOn And grid.ColsHeaderOn Then
            Return False
        End If

        Return grid.DotEnabled
    End Function

    ''' <summary>
    ''' True only when both control_max and user_lang are present. Every call shown passes False, so
    ''' a missing item shows its message box each time a caller needs it; with control_max missing,
    ''' only the table message appears.
    ''' </summary>
    Private Function Show_Fields(Optional no_message As Boolean = False) As Boolean
        If control_max Is Nothing Then
            If Not no_message Then
                MsgBox("Table parameters are not available", MsgBoxStyle.Exclamation, Common.PROGRAM_NAME)
            End If
            Return False
        End If

        If user_lang IsNot Nothing Then
            Return True
        End If

        If Not no_message Then
            MsgBox("Language data is not available", MsgBoxStyle.Exclamation, Common.PROGRAM_NAME)
        End If
        Return False
    End Function

    ''' <summary>
    ''' Name of the variable read into txt_read, shown as lbl_read. It comes from the grid's
    ''' name-with-unit text when params exists, otherwise from the localised label of
    ''' control_max.Table_RowVar or Table_ColVar with " (unit)" added when the unit is not empty,
    ''' for example "label (mm)". Any failed guard gives "".
    ''' </summary>
    Private Function Panel_History_TextVarName() As String
        Dim str As String

        If grid.RowsHeaderOn And grid.ColsHeaderOn Then
            Return ""
        End If

        If Not grid.DotEnabled Then
            Return ""
        End If

        str = ""

        'if grid is accessed from a table control, then the description will consider all the parameters from the control_max which requested for the grid
        'conversely if the grid is accessed from a button (or from something else) the description will be the informations that had been passed in the params argument
        If params IsNot Nothing Then
            If grid.RowsHeaderOn Then
                str = grid.RowVarNameWithUnit
            ElseIf grid.ColsHeaderOn Then
                str = grid.ColVarNameWithUnit
            End If
        Else
            If Show_Fields(False) = False Then
                Return ""
            End If

            Dim var_table As tag_CONTROLLO_MAX
            If grid.RowsHeaderOn Then
                var_table = control_max.Table_RowVar
            ElseIf grid.ColsHeaderOn Then
                var_table = control_max.Table_ColVar
            Else
                Return ""
            End If

            str = user_lang.GetText_TableLabel(var_table.NomeID)
            If var_table.Unit <> "" Then
                str = str & " (" & var_table.Unit & ")"
            End If
        End If

        Return str
    End Function

    ''' <summary>
    ''' Unit of the values being edited: params.Unit, else control_max.Unit, else "" when neither is
    ''' available.
    ''' </summary>
    Private Function Panel_History_TextVarUnit() As String
        If params IsNot Nothing Then
            Return params.Unit
        End If

        If control_max Is Nothing Then
            Return ""
        End If

        If control_max.Unit <> "" Then
            Return control_max.Unit
        End If

        Return ""
    End Function

    ''' <summary>
    ''' Unit of the active header, with the same guards as Panel_History_TextVarName; params mode
    ''' reads the grid's header unit, table mode reads the unit of control_max.Table_RowsHeader or
    ''' Table_ColsHeader.
    ''' </summary>
    Private Function Panel_History_Header_UnitToShow() As String
        If grid.RowsHeaderOn And grid.ColsHeaderOn Then
            Return ""
        End If

        If Not grid.DotEnabled Then
            Return ""
        End If

        If params IsNot Nothing Then
            If grid.RowsHeaderOn Then
                Return grid.RowsHeaderUnit
            End If
            If grid.ColsHeaderOn Then
                Return grid.ColsHeaderUnit
            End If
            Return ""
        End If

        If Show_Fields(False) = False Then
            Return ""
        End If

        Dim header_table As tag_CONTROLLO_MAX
        If grid.RowsHeaderOn Then
            header_table = control_max.Table_RowsHeader
        ElseIf grid.ColsHeaderOn Then
            header_table = control_max.Table_ColsHeader
        Else
            Return ""
        End If

        If header_table.Unit <> "" Then
            Return header_table.Unit
        End If

        Return ""
    End Function

    ''' <summary>
    ''' Title of the active header axis, used for lbl_asse_y and the dgv header column. It is built
    ''' like Panel_History_TextVarName but from the rows-header or columns-header table, as label
    ''' plus " (unit)".
    ''' </summary>
    Private Function Panel_History_Header_Title() As String
        Dim str As String

        If grid.RowsHeaderOn And grid.ColsHeaderOn Then
            Return ""
        End If

        If Not grid.DotEnabled Then
            Return ""
        End If

        str = ""

        'if grid is accessed from a table control, then the description will consider all the parameters from the control_max which requested for the grid
        'conversely if the grid is accessed from a button (or from something else) the description will be the informations that had been passed in the params argument
        If params IsNot Nothing Then
            If grid.RowsHeaderOn Then
                str = grid.RowsHeaderTitle
            ElseIf grid.ColsHeaderOn Then
                str = grid.ColsHeaderTitle
            End If
        Else
            If Show_Fields(False) = False Then
                Return ""
            End If

            Dim header_table As tag_CONTROLLO_MAX
            If grid.RowsHeaderOn Then
                header_table = control_max.Table_RowsHeader
            ElseIf grid.ColsHeaderOn Then
                header_table = control_max.Table_ColsHeader
            Else
                Return ""
            End If

            str = user_lang.GetText_TableLabel(header_table.NomeID)
            If header_table.Unit <> "" Then
                str = str & " (" & header_table.Unit & ")"
            End If
        End If

        Return str
    End Function

    ''' <summary>
    ''' Back color of the generate-header button: the active header's color, or WhiteSmoke when the
    ''' sensor tools do not apply.
    ''' </summary>
    Private Function Panel_History_CellsColor() As Color

        If grid.RowsHeaderOn And grid.ColsHeaderOn Then
            Return Color.WhiteSmoke
        End If

        If Not grid.DotEnabled Then
            Return Color.WhiteSmoke
        End If

        If grid.RowsHeaderOn Then
            Return grid.RowsHeaderBackColor
        ElseIf grid.ColsHeaderOn Then
            Return grid.ColsHeaderBackColor
        End If

        Return Color.WhiteSmoke
    End Function

    ''' <summary>
    ''' Window title: name plus " (unit)" when a unit exists, from params or from the localised
    ''' control_max label. It is "" when table data or language data is missing.
    ''' </summary>
    Private Function FormTitle() As String
        Dim s As String = ""

        If params IsNot Nothing Then
            s = params.Name
            If params.Unit <> "" Then
                s = s & " (" & params.Unit & ")"
            End If
        Else
            If Show_Fields(False) = False Then
                Return ""
            End If
            s = user_lang.GetText_TableLabel(control_max.NomeID)
            If control_max.Unit <> "" Then
                s = s & " (" & control_max.Unit & ")"
            End If
        End If
        Return s
    End Function

    ''' <summary>
    ''' Shows the auto-generate buttons the grid's PointsCollectionMode allows; Case Else leaves
    ''' them as they are. With grid Nothing, mode keeps the enum's default value. Called at load,
    ''' when collect mode opens and whenever dgv rows are added or removed.
    ''' </summary>
    Private Sub select_autogen_option()
        Dim mode As GridPointsCollectionMode

        If grid IsNot Nothing Then
            mode = grid.PointsCollectionMode
        End If

        Select Case mode
            Case GridPointsCollectionMode.BothAutoGenButton
                btn_generate_header.Visible = True
                btn_generate.Visible = True
            Case GridPointsCollectionMode.OnlyAutoGenHeaderButton
                btn_generate_header.Visible = True
                btn_generate.Visible = False
            Case GridPointsCollectionMode.OnlyAutoGenTableContentButton
                btn_generate_header.Visible = False
                btn_generate.Visible = True
            Case Else
        End Select
    End Sub

    ''' <summary>
    ''' Rebuilds comma-separated text before it goes to the clipboard. Empty lines and zero-length
    ''' values are dropped, each value is trimmed, and every value is followed by a comma: "1, 2"
    ''' and "3" become "1,2," and "3,". A blank written as " " survives the split and trims to an
    ''' empty value, which keeps its column. Text that ends up empty clears the clipboard instead.
    ''' </summary>
    Public Shared Sub ExcelClipboardCopyTxt(txt As String)

        'Lines are separated by new lines, values by commas.
        Dim newLineSeparators() As String = {vbCrLf}
        Dim semiCollonSeparators() As String = {","}
        Dim lines() As String = txt.Split(newLineSeparators, StringSplitOptions.RemoveEmptyEntries)

        Dim newtext As String = ""
        For Each s As String In lines
            Dim vals() As String = s.Split(semiCollonSeparators, StringSplitOptions.RemoveEmptyEntries)
            For Each val As String In vals
                val = val.Trim()
                newtext = newtext & val & ","
            Next
            newtext &= vbCrLf
        Next
        If newtext <> "" Then
            Clipboard.SetText(newtext)
        Else
            Clipboard.Clear()
        End If
    End Sub

#Region "Private Controls Click"

    ''' <summary>
    ''' Maps the checked radio to a grid change mode and applies num_value.Text to the selected
    ''' cells; radio4's mode gets an empty value because num_value is disabled then.
    ''' </summary>
    Private Sub btn_ok_Click(sender As Object, ByVal e As System.EventArgs) Handles btn_ok.Click

        Me.DialogResult = Windows.Forms.DialogResult.OK

        If radio1.Checked Then
            grid.ChangeSelectedValues(num_value.Text, CustomGrid.GridCellChangeMode.SetEqualToValue, False, "", "")
        ElseIf Me.radio2.Checked Then
            grid.ChangeSelectedValues(num_value.Text, CustomGrid.GridCellChangeMode.OffsetAddValue, False, "", "")
        ElseIf Me.radio3.Checked Then
            grid.ChangeSelectedValues(num_value.Text, CustomGrid.GridCellChangeMode.LinearValue, False, "", "")
        ElseIf Me.radio4.Checked Then
            grid.ChangeSelectedValues("", CustomGrid.GridCellChangeMode.UserIngranaggio, False, "", "")
        End If

        Me.Close()
    End Sub

    ''' <summary>
    ''' Reverts the grid's last recorded changes; the button is enabled only when NumeroModifiche
    ''' was above 0 at load.
    ''' </summary>
    Private Sub btn_undo_Click(sender As Object, ByVal e As System.EventArgs) Handles btn_undo.Click

        Me.DialogResult = Windows.Forms.DialogResult.OK

        grid.UndoValues()

        Me.Close()

    End Sub

    ''' <summary>
    ''' Only a Yes answer restores the defaults and closes with OK; any other answer leaves the
    ''' dialog open.
    ''' </summary>
    Private Sub btn_default_value_Click(sender As Object, ByVal e As System.EventArgs) Handles btn_restore_default.Click

        Dim result As MsgBoxResult = MsgBox("Restore the default values of the whole table?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, Common.PROGRAM_NAME)

        Select Case result
            Case MsgBoxResult.Yes
                Me.DialogResult = Windows.Forms.DialogResult.OK
                grid.RestoreDeafultValuesOnTheWholeTable()
                Me.Close()
            Case Else

        End Select

    End Sub

    ''' <summary>
    ''' Reads the header boxes by generated name, in index order, into an array of mCells_number
    ''' entries; an index whose box is not found stays Nothing. The values go to the selected
    ''' header.
    ''' </summary>
    Private Sub btn_header_Click(sender As Object, ByVal e As System.EventArgs) Handles btn_header.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK

        Dim values(mCells_number - 1) As String

        For i As Integer = 0 To mCells_number - 1
            Dim txt As New TextBox()
            If Utils.FindControlByName(Panel_Header, "textbox_变量" & i, txt) Then
                values(i) = txt.Text
            End If
        Next

        grid.ChangeHeaderValues(values, CustomGrid.CellType.SelectedHeader, True)

        Me.Close()
    End Sub

    Private Sub ControlGotFocus(sender As Object, e As System.EventArgs)
        CType(sender, TextBox).SelectAll()
    End Sub

    ''' <summary>
    ''' Up in a header box applies all header values, but only after an edit has enabled btn_header.
    ''' </summary>
    Private Sub KeyDownHandler(sender As Object, e As System.Windows.Forms.KeyEventArgs)
        Select Case e.KeyCode
            Case Keys.Up
                If btn_header.Enabled = True Then
                    btn_header_Click(Me, EventArgs.Empty)
                End If
        End Select
    End Sub

    Private Sub TextChangedHandler(sender As Object, e As System.EventArgs)
        btn_header.Enabled = True
    End Sub

    ''' <summary>
    ''' Up in the value field applies the value immediately, the same as OK.
    ''' </summary>
    Private Sub num_value_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles num_value.KeyDown
        If e.KeyCode = Keys.Up Then
            btn_ok_Click(Me, EventArgs.Empty)
        End If
    End Sub

    ''' <summary>
    ''' Unchecking also raises this event, so only the button that became checked is handled. The
    ''' choice is saved as 0 to 3 when settings exist. radio4 disables num_value because its mode
    ''' sends no value, and each change rebuilds the value range for the new mode.
    ''' </summary>
    Private Sub seleziona_check_gain_linear(sender As Object, e As System.EventArgs) Handles radio1.CheckedChanged, radio2.CheckedChanged, radio3.CheckedChanged, radio4.CheckedChanged
        Dim s As RadioButton = CType(sender, RadioButton)

        If s.Checked Then
            Me.radio_checked = s

            Select Case s.Name
                Case "radio1"
                    If user_settings IsNot Nothing Then user_settings.Save_GridChangeMode(0)
                    num_value.Enabled = True

                Case "radio2"
                    If user_settings IsNot Nothing Then user_settings.Save_GridChangeMode(1)
                    num_value.Enabled = True

                Case "radio3"
                    If user_settings IsNot Nothing Then user_settings.Save_GridChangeMode(2)
                    num_value.Enabled = True

                Case "radio4"
                    If user_settings IsNot Nothing Then user_settings.Save_GridChangeMode(3)
                    num_value.Enabled = False

                Case Else
            End Select

            Setup_Value_Min_Max()
            num_value.Select(0, 100)
        End If
    End Sub

    ''' <summary>
    ''' For radio4 there is no value to type, so focus moves to OK; the other modes focus the value
    ''' field.
    ''' </summary>
    Private Sub radio_Click(sender As Object, ByVal e As EventArgs) Handles radio1.Click, radio2.Click, radio3.Click, radio4.Click
        If sender.Name = "radio4" Then
            btn_ok.Focus()
            Exit Sub
        End If
        num_value.Focus()
    End Sub

    ''' <summary>
    ''' Range, decimals and step of num_value for the checked mode, from params groups or from
    ''' control_max tables; with neither, nothing changes. radio1 (absolute) uses the group's
    ''' Min..Max with a step of 1% of Max, so Max 250 gives 2.5, and starts from the selected value.
    ''' radio2 (offset) allows ±|Max − Min| from 0, so Min -20 and Max 80 give ±100. radio3 is an
    ''' integer from -100 to 100 in steps of 5, and radio4 is fixed at 0.
    ''' </summary>
    Private Sub Setup_Value_Min_Max()

        Dim radiobt_name As String

        If params IsNot Nothing Then
            'create a proper range of values
            radiobt_name = radio_checked.Name

            Select Case radiobt_name

                Case "radio1"

                    Select Case m_mode
                        Case ShowMode.Cell
                            num_value.Maximum = params.CellGroup.Max
                            num_value.Minimum = params.CellGroup.Min
                            num_value.DecimalPlaces = params.CellGroup.DecimalPlaces
                            num_value.Increment = Math.Abs(num_value.Maximum / 100)
                        Case ShowMode.HeaderCol
                            num_value.Maximum = params.HeaderColGroup.Max
                            num_value.Minimum = params.HeaderColGroup.Min
                            num_value.DecimalPlaces = params.HeaderColGroup.DecimalPlaces
                            num_value.Increment = Math.Abs(num_value.Maximum / 100)
                        Case ShowMode.HeaderRow
                            num_value.Maximum = params.HeaderRowGroup.Max
                            num_value.Minimum = params.HeaderRowGroup.Min
                            num_value.DecimalPlaces = params.HeaderRowGroup.DecimalPlaces
                            num_value.Increment = Math.Abs(num_value.Maximum / 100)
                    End Select

                    If grid.MultiSelection = True Then
                        num_value.Value = num_value.Minimum
                    Else
                        ' An out-of-range value makes the assignment throw, and the catch clamps
                        ' it: with Max 100, a selected 130 shows 100.
                        Try
                            num_value.Value = CDec(grid.SelectedValue)
                        Catch ex As Exception
                            If grid.SelectedValue > Convert.ToDouble(num_value.Maximum) Then
                                num_value.Value = num_value.Maximum
                            ElseIf grid.SelectedValue < Convert.ToDouble(num_value.Minimum) Then
                                num_value.Value = num_value.Minimum
                            End If
                        End Try
                    End If

                Case "radio2"

                    Dim max_value, min_value As Decimal
                    min_value = 0
                    max_value = 0

                    Select Case m_mode
                        Case ShowMode.Cell
                            max_value = params.CellGroup.Max
                            min_value = params.CellGroup.Min
                            num_value.DecimalPlaces = params.CellGroup.DecimalPlaces
                            num_value.Increment = Math.Abs(max_value / 100)
                        Case ShowMode.HeaderCol
                            max_value = params.HeaderColGroup.Max
                            min_value = params.HeaderColGroup.Min
                            num_value.DecimalPlaces = params.HeaderColGroup.DecimalPlaces
                            num_value.Increment = Math.Abs(max_value / 100)
                        Case ShowMode.HeaderRow
                            max_value = params.HeaderRowGroup.Max
                            min_value = params.HeaderRowGroup.Min
                            num_value.DecimalPlaces = params.HeaderRowGroup.DecimalPlaces
                            num_value.Increment = Math.Abs(max_value / 100)
                    End Select
                    Dim max_min_range As Decimal = Math.Abs(max_value - min_value)

                    num_value.Maximum = max_min_range
                    num_value.Minimum = -max_min_range
                    num_value.Value = 0

                Case "radio3"

                    With Me.num_value
                        .Maximum = 100
                        .Minimum = -100
                        .DecimalPlaces = 0
                        .Increment = 5
                        .Value = 0
                    End With

                Case "radio4"
                    With Me.num_value
                        .Maximum = 0
                        .Minimum = 0
                        .DecimalPlaces = 0
                        .Increment = 1
                        .Value = 0
                    End With

                Case Else

            End Select
        Else
            If Not control_max Is Nothing Then

                radiobt_name = radio_checked.Name

                Select Case radiobt_name

                    Case "radio1"

                        ' create a proper range of values
                        Select Case m_mode
                            Case ShowMode.Cell
                                ' Limits come from the largest entry of TableMax() and the
                                ' smallest of TableMin(), decimals from the Formato text and the
                                ' step from the Incremento text.
                                num_value.Maximum = tag_CONTROLLO_MAX.FindMax(control_max.TableMax())
                                num_value.Minimum = tag_CONTROLLO_MAX.FindMin(control_max.TableMin())
                                num_value.DecimalPlaces = Format2DecPlaces(control_max.Formato)
                                num_value.Increment = String2Double(control_max.Incremento)
                            Case ShowMode.HeaderCol
                                num_value.Maximum = tag_CONTROLLO_MAX.FindMax(control_max.Table_ColsHeader.TableMax())
                                num_value.Minimum = tag_CONTROLLO_MAX.FindMin(control_max.Table_ColsHeader.TableMin())
                                num_value.DecimalPlaces = Format2DecPlaces(control_max.Table_ColsHeader.Formato)
                                num_value.Increment = String2Double(control_max.Table_ColsHeader.Incremento)
                            Case ShowMode.HeaderRow
                                num_value.Maximum = tag_CONTROLLO_MAX.FindMax(control_max.Table_RowsHeader.TableMax())
                                num_value.Minimum = tag_CONTROLLO_MAX.FindMin(control_max.Table_RowsHeader.TableMin())
                                num_value.DecimalPlaces = Format2DecPlaces(control_max.Table_RowsHeader.Formato)
                                num_value.Increment = String2Double(control_max.Table_RowsHeader.Incremento)

                        End Select

                        If grid.MultiSelection = True Then
                            num_value.Value = num_value.Minimum
                        Else
                            Try
                                num_value.Value = CDec(grid.SelectedValue)
                            Catch ex As Exception
                                If grid.SelectedValue > Convert.ToDouble(num_value.Maximum) Then
                                    num_value.Value = num_value.Maximum
                                ElseIf grid.SelectedValue < Convert.ToDouble(num_value.Minimum) Then
                                    num_value.Value = num_value.Minimum
                                End If
                            End Try

                        End If

                    Case "radio2"

                        ' create a proper range of values
                        Dim max_value, min_value As Decimal
                        min_value = 0
                        max_value = 0

                        Select Case m_mode
                            Case ShowMode.Cell
                                max_value = tag_CONTROLLO_MAX.FindMax(control_max.TableMax())
                                min_value = tag_CONTROLLO_MAX.FindMin(control_max.TableMin())
                                Me.num_value.DecimalPlaces = Format2DecPlaces(control_max.Formato)
                                Me.num_value.Increment = String2Double(control_max.Incremento)

                            Case ShowMode.HeaderCol
                                max_value = tag_CONTROLLO_MAX.FindMax(control_max.Table_ColsHeader.TableMax())
                                min_value = tag_CONTROLLO_MAX.FindMin(control_max.Table_ColsHeader.TableMin())
                                Me.num_value.DecimalPlaces = Format2DecPlaces(control_max.Table_ColsHeader.Formato)
                                Me.num_value.Increment = String2Double(control_max.Table_ColsHeader.Incremento)

                            Case ShowMode.HeaderRow
                                max_value = tag_CONTROLLO_MAX.FindMax(control_max.Table_RowsHeader.TableMax())
                                min_value = tag_CONTROLLO_MAX.FindMin(control_max.Table_RowsHeader.TableMin())
                                Me.num_value.DecimalPlaces = Format2DecPlaces(control_max.Table_RowsHeader.Formato)
                                Me.num_value.Increment = String2Double(control_max.Table_RowsHeader.Incremento)
                        End Select

                        Dim max_min_range As Decimal = Math.Abs(max_value - min_value)

                        Me.num_value.Maximum = max_min_range
                        Me.num_value.Minimum = -max_min_range
                        Me.num_value.Value = 0

                    Case "radio3"
                        With Me.num_value
                            .Maximum = 100
                            .Minimum = -100
                            .DecimalPlaces = 0
                            .Increment = 5
                            .Value = 0
                        End With

                    Case "radio4"
                        Me.num_value.Maximum = 0
                        Me.num_value.Minimum = 0
                        Me.num_value.DecimalPlaces = 0
                        Me.num_value.Increment = 1
                        Me.num_value.Value = 0

                    Case Else
                End Select
            End If

        End If

    End Sub

    ''' <summary>
    ''' Scans every grid row. The selected cells of a row are joined by commas without a trailing
    ''' comma, for example "4,6". Each row adds a line break even when nothing in it is selected;
    ''' ExcelClipboardCopyTxt drops those empty lines. The form closes without setting DialogResult.
    ''' </summary>
    Private Sub btn_write_txt_copy_Click(sender As Object, e As EventArgs) Handles btn_copy_selected.Click
        Dim txt As String = ""

        'for each row
        For rw As Integer = 0 To grid.RowCount - 1
            ' for each cell in row
            For cell As Integer = 0 To grid.ColumnCount - 1

                If grid.Rows(rw).Cells(cell).Selected Then
                    txt = txt & grid.Rows(rw).Cells(cell).Value.ToString & ","
                End If
            Next

            If txt.EndsWith(",") Then
                txt = txt.Substring(0, txt.Length - 1)
            End If

            txt &= vbCrLf

        Next
        ExcelClipboardCopyTxt(txt)

        Me.Close()
    End Sub

    ''' <summary>
    ''' Skips index 0 of each header kind that is on, so only matrix values are copied. A blank cell
    ''' becomes " ," plus the usual comma: the row 1, blank, 3 gives "1, ,,3,", which
    ''' ExcelClipboardCopyTxt turns into "1,,3," and so keeps the column.
    ''' </summary>
    Private Sub btn_write_txt_copy_all_Click(sender As Object, e As EventArgs) Handles btn_copy_all.Click

        Dim txt As String = ""
        Dim first_row As Integer = 0
        Dim first_col As Integer = 0

        If grid.RowsHeaderOn Then
            first_col += 1
        End If
        If grid.ColsHeaderOn Then
            first_row += 1
        End If

        'for each row
        For rw As Integer = first_row To grid.RowCount - 1
            ' for each cell in row
            For cell As Integer = first_col To grid.ColumnCount - 1
                If grid.Rows(rw).Cells(cell).Value.ToString = "" Then
                    txt &= " ,"
                Else
                    txt &= grid.Rows(rw).Cells(cell).Value.ToString
                End If

                txt &= ","
            Next
            txt &= vbCrLf
        Next
        ExcelClipboardCopyTxt(txt)

        Me.Close()
    End Sub

    ''' <summary>
    ''' Only a Yes answer pastes into the selected cells; the grid's PasteClipboardData mode reads
    ''' the clipboard itself, so no value is passed.
    ''' </summary>
    Private Sub btn_paste_all_Click(sender As Object, e As EventArgs) Handles btn_paste_all.Click

        Dim result As MsgBoxResult = MsgBox("Paste the clipboard data on the selected cells?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, Common.PROGRAM_NAME)

        Select Case result
            Case MsgBoxResult.Yes
                Me.DialogResult = Windows.Forms.DialogResult.OK
                grid.ChangeSelectedValues("", CustomGrid.GridCellChangeMode.PasteClipboardData, False, "", "")
                Me.Close()
        End Select

    End Sub

    ''' <summary>
    ''' Checked: Panel_Linear replaces the main, header and sensor areas and the window takes the
    ''' linear size. Unchecked: the layout for m_mode comes back, using min_y_head stored at load
    ''' for header modes. LinkLabel_Back2 unchecks this box.
    ''' </summary>
    Private Sub chk_linear_CheckedChanged(sender As Object, e As EventArgs) Handles chk_linear.CheckedChanged
        If chk_linear.Checked Then
            group_sensor_setup.Visible = False
            Panel_Header.Visible = False
            Panel_Linear.Visible = True
            Panel_Main.Visible = False
            txt_lin_b.Focus()
            Me.Width = min_x_lin
            Me.Height = min_y_lin
        Else
            group_sensor_setup.Visible = True
            Panel_Linear.Visible = False
            Panel_Main.Visible = True
            If m_mode <> ShowMode.Cell Then
                Panel_Header.Visible = True
                Me.Width = min_x_head
                Me.Height = min_y_head
            Else
                Panel_Header.Visible = False
                Me.Width = min_x
                Me.Height = min_y
            End If
        End If

        Utils.CorrectFormLocationToEnsureFullVisibility(Me)
    End Sub

    ''' <summary>
    ''' Same panel swap as chk_linear, for Panel_Aided. TimerAid runs only while this box is
    ''' checked, so txt_read stops updating once it is cleared. LinkLabel_Back1 unchecks it.
    ''' </summary>
    Private Sub chk_collect_CheckedChanged(sender As Object, e As EventArgs) Handles chk_collect.CheckedChanged
        If chk_collect.Checked Then
            group_sensor_setup.Visible = False
            Panel_Header.Visible = False
            Panel_Aided.Visible = True
            Panel_Main.Visible = False
            TimerAid.Enabled = True
            dgv.Focus()
            Me.Width = min_x_aid
            Me.Height = min_y_aid
            select_autogen_option()
        Else
            group_sensor_setup.Visible = True
            TimerAid.Enabled = False
            Panel_Aided.Visible = False
            Panel_Main.Visible = True
            If m_mode <> ShowMode.Cell Then
                Panel_Header.Visible = True
                Me.Width = min_x_head
                Me.Height = min_y_head
            Else
                Panel_Header.Visible = False
                Me.Width = min_x
                Me.Height = min_y
            End If
        End If

        Utils.CorrectFormLocationToEnsureFullVisibility(Me)
    End Sub

    ''' <summary>
    ''' The prompt combines the variable label, the current reading and the form title. An empty
    ''' answer adds nothing, and InputBox also returns "" on Cancel. The new row holds the reading
    ''' in column 0 and the typed value in column 1, both converted with String2Double. Count − 2
    ''' then targets the added row, just above dgv's empty insertion row.
    ''' </summary>
    Private Sub btn_table_add_Click(sender As Object, e As EventArgs) Handles btn_table_add.Click
        Dim read_value As String = Me.txt_read.Text

        Dim input(5) As String
        input(0) = lbl_read.Text
        input(1) = " "
        input(2) = read_value
        input(3) = " --> "
        input(4) = Me.Text
        input(5) = " "

        Dim cell_value As String = InputBox(String.Concat(input), "Add point", "", Me.Location.X + Me.Width, Me.Location.Y)
        If cell_value <> "" Then
            Dim valuerow As New DataGridViewRow
            With valuerow
                .CreateCells(Me.dgv)
                .Cells(0).Value = String2Double(read_value)
                .Cells(1).Value = String2Double(cell_value)
            End With
            Me.dgv.Rows.Add(valuerow)
            ScrollAndFocusRowTable(dgv.Rows.Count - 2)
        End If
    End Sub

    Private Sub btn_help_Click(sender As Object, e As EventArgs) Handles btn_help.Click
        Using frm_help As New Form_HelpInterpola
            frm_help.ShowDialog()
        End Using
    End Sub

#End Region

#Region "Linear Graph"
    ''' <summary>
    ''' Comparers for List.Sort, so that the interpolation segments follow ascending X or ascending
    ''' Y.
    ''' </summary>
    Private Shared Function CompareXs(p1 As PointF, p2 As PointF) As Integer
        Return p1.X.CompareTo(p2.X)
    End Function

    Private Shared Function CompareYs(p1 As PointF, p2 As PointF) As Integer
        Return p1.Y.CompareTo(p2.Y)
    End Function

    ''' <summary>
    ''' Reads every dgv row except the last, empty insertion row. A row becomes a point (X from
    ''' column 0, Y from column 1) only when both cells hold non-blank numeric text. A Nothing cell
    ''' throws at Trim and is caught, which also skips the row. Rows ("1","10"), ("","5") and
    ''' ("a","3") give the single point (1, 10).
    ''' </summary>
    Private Function convert_dgv_values_to_points_array() As List(Of PointF)
        Dim temp_x As Double = 0
        Dim temp_y As Double = 0
        Dim row As Integer = 0

        Dim stay_in_while_loop As Boolean = False
        Dim next_stance_value As String = ""

        Dim points_vector As New List(Of PointF)

        '#####################################################################################
        ' LOOP where to collect the data from dgv grid and
        ' to skip the rows with wrong or missing values
        '#####################################################################################
        While row <= dgv.Rows.Count - 2  'the last row is the empty one for insertion
            stay_in_while_loop = 0
            'X value
            Try
                next_stance_value = dgv.Rows(row).Cells(0).Value
                If next_stance_value.Trim() = "" Then
                    stay_in_while_loop = 1
                Else
                    If IsNumeric(next_stance_value) = True Then
                        temp_x = String2Double(next_stance_value)
                    Else
                        stay_in_while_loop = 1
                    End If
                End If

            Catch ex As Exception
                stay_in_while_loop = 1
            End Try
            ' Y value
            Try
                next_stance_value = dgv.Rows(row).Cells(1).Value

                If next_stance_value.Trim() = "" Then
                    stay_in_while_loop = 1
                Else
                    If IsNumeric(next_stance_value) = True Then
                        temp_y = String2Double(next_stance_value)
                    Else
                        stay_in_while_loop = 1
                    End If
                End If
            Catch ex As Exception
                stay_in_while_loop = 1

            End Try

            If stay_in_while_loop = 0 Then
                Dim temp_point As New PointF(temp_x, temp_y)
                points_vector.Add(temp_point)
            End If

            row += 1

        End While

        Return points_vector
    End Function


    Private Sub graph_show_points(points_vector As List(Of PointF))

        Dim free_buf As String = ""

        For Each Temp_point As PointF In points_vector
            free_buf = free_buf & Temp_point.X & "; " & Temp_point.Y & vbCrLf
        Next
        MsgBox(free_buf, MsgBoxStyle.Information, "Punti ordinati per asse x")

    End Sub

    ''' <summary>
    ''' Builds one segment between each pair of neighbouring points in the given order, so n points
    ''' give n − 1 segments and 0 or 1 points give none; callers sort first, so the segments cover
    ''' consecutive ranges.
    ''' </summary>
    Private Function generate_function_interval(points_vector As List(Of PointF)) As List(Of linear_process_array_values)
        Dim function_array As New List(Of linear_process_array_values)

        For i As Integer = 0 To points_vector.Count - 2
            Dim pt1 As PointF = points_vector.Item(i)
            Dim pt2 As PointF = points_vector.Item(i + 1)

            Dim linear_function As New linear_process_array_values(pt1, pt2)

            function_array.Add(linear_function)
        Next

        Return function_array
    End Function

    ''' <summary>
    ''' Computes header values from the table values. Points are sorted by Y (column 1) and repeated
    ''' Y values removed, so each segment can be inverted. Every current cell value is a target Y:
    ''' the first segment whose upper Y exceeds it is used, else the last one, which extrapolates.
    ''' With points (0,0), (10,100), (20,150), target 120 uses the second segment and gives X = 10 +
    ''' 10/50 × 20 = 14. The results replace the active header.
    ''' </summary>
    Private Sub btn_generate_header_Click(sender As Object, ByVal e As System.EventArgs) Handles btn_generate_header.Click
        Dim points_vector As List(Of PointF) = convert_dgv_values_to_points_array()

        points_vector.Sort(AddressOf CompareYs)

        ' remove the points with the same y value
        Dim i As Integer = 0
        While i < points_vector.Count - 1
            Dim pt1 As PointF = points_vector(i)
            Dim pt2 As PointF = points_vector(i + 1)
            If Utils.DoubleCompare(pt1.Y, pt2.Y) = 0 Then
                points_vector.RemoveAt(i + 1)
            Else
                i += 1
            End If
        End While

        If points_vector.Count < 2 Then
            MsgBox("At least two different points are needed", MsgBoxStyle.Exclamation, "Interpolation")
            Exit Sub
        End If

        Dim function_array As List(Of linear_process_array_values) = generate_function_interval(points_vector)
        Dim header_points As New List(Of PointF)
        Dim output_array() As String

        For Each cell_text As String In grid.CellsInLine()
            header_points.Add(New PointF(0, CSng(String2Double(cell_text))))
        Next

        ' interpolate every value of the table
        For i = 0 To header_points.Count - 1

            Dim currentPoint As PointF = header_points(i)

            Dim j As Integer = 0

            Dim references_found As Boolean = 0
            While j < function_array.Count And references_found = 0
                If currentPoint.Y < function_array(j).y_higher_values Then
                    references_found = 1
                Else
                    j += 1
                End If
            End While
            If references_found = 0 Then
                j = function_array.Count - 1
            End If

            currentPoint.X = CSng(function_array(j).calculate_x_from_y(currentPoint.Y))
            header_points(i) = currentPoint
        Next

        Me.DialogResult = Windows.Forms.DialogResult.OK

        ReDim output_array(header_points.Count - 1)

        For i = 0 To header_points.Count - 1
            output_array(i) = Double2String(CDbl(header_points(i).X), -1)
        Next

        If grid.RowsHeaderOn Then
            grid.ChangeHeaderValues(output_array, CustomGrid.CellType.RowsHeader, True)
        ElseIf grid.ColsHeaderOn Then
            grid.ChangeHeaderValues(output_array, CustomGrid.CellType.ColsHeader, True)
        Else
            Throw New Exception("error in griMod, Cannot Interpolate if No grid or col header")
        End If

        Me.Close()
    End Sub

    ''' <summary>
    ''' Computes matrix values from the header values. Points are sorted by X (column 0) and
    ''' repeated X values removed. Each header value is a target X evaluated on the first segment
    ''' whose upper X exceeds it, else on the last one. With points (0,5) and (10,25), header 4
    ''' gives 13 and header 15 gives 35 by extrapolation. The results go to the matrix.
    ''' </summary>
    Private Sub btn_generate_Click(sender As Object, ByVal e As System.EventArgs) Handles btn_generate.Click
        Dim points_vector As List(Of PointF) = convert_dgv_values_to_points_array()

        points_vector.Sort(AddressOf CompareXs)

        ' remove the points with the same x value
        Dim i As Integer = 0
        While i < points_vector.Count - 1
            Dim pt1 As PointF = points_vector(i)
            Dim pt2 As PointF = points_vector(i + 1)
            If Utils.DoubleCompare(pt1.X, pt2.X) = 0 Then
                points_vector.RemoveAt(i + 1)
            Else
                i += 1
            End If
        End While

        If points_vector.Count < 2 Then
            MsgBox("At least two different points are needed", MsgBoxStyle.Exclamation, "Interpolation")
            Exit Sub
        End If

        Dim function_array As List(Of linear_process_array_values) = generate_function_interval(points_vector)
        Dim table_points As New List(Of PointF)
        Dim output_array() As String

        ' d_Point is the double value of the X axle
        If grid.RowsHeaderOn = True Then
            For Each d_Point As String In grid.RowsHeaderValues
                table_points.Add(New PointF(CSng(String2Double(d_Point)), 0))
            Next
        ElseIf grid.ColsHeaderOn = True Then
            For Each d_Point As String In grid.ColsHeaderValues
                table_points.Add(New PointF(CSng(String2Double(d_Point)), 0))
            Next
        Else
            Throw New Exception("error in griMod, Cannot Interpolate if No grid or col header")
        End If

        ' interpolate every value of the header
        For i = 0 To table_points.Count - 1

            Dim currentPoint As PointF = table_points(i)

            Dim j As Integer = 0

            Dim references_found As Boolean = 0
            While j < function_array.Count And references_found = 0
                If currentPoint.X < function_array(j).x_higher_values Then
                    references_found = 1
                Else
                    j += 1
                End If
            End While
            If references_found = 0 Then
                j = function_array.Count - 1
            End If

            currentPoint.Y = CSng(function_array(j).calculate_y_from_x(currentPoint.X))
            table_points(i) = currentPoint
        Next

        Me.DialogResult = Windows.Forms.DialogResult.OK

        ReDim output_array(table_points.Count - 1)

        For i = 0 To table_points.Count - 1
            output_array(i) = Double2String(CDbl(table_points(i).Y), -1)
        Next

        grid.ChangeMatrixValues(output_array, False, True)

        Me.Close()
    End Sub

    ''' <summary>
    ''' Tabbing onto these controls hands keyboard focus back to dgv, so arrow keys keep working in
    ''' the point list while collecting.
    ''' </summary>
    Private Sub btn_generate_header_Enter(sender As Object, e As EventArgs) Handles btn_generate_header.Enter
        dgv.Focus()
    End Sub

    Private Sub btn_generate_Enter(sender As Object, e As EventArgs) Handles btn_generate.Enter
        dgv.Focus()
    End Sub

    Private Sub btn_table_add_Enter(sender As Object, e As EventArgs) Handles btn_table_add.Enter
        dgv.Focus()
    End Sub

    Private Sub txt_read_Enter(sender As Object, e As EventArgs) Handles txt_read.Enter
        dgv.Focus()
    End Sub

    ''' <summary>
    ''' Redirects only while the collect panel is showing, so the check box keeps focus in the main
    ''' layout.
    ''' </summary>
    Private Sub chk_collect_Enter(sender As Object, e As EventArgs) Handles chk_collect.Enter
        If Panel_Aided.Visible Then
            dgv.Focus()
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Resets the point list. Column headers take the header title and form title, and when collect
    ''' mode is unavailable the method stops there. Otherwise the generate buttons are labelled and
    ''' coloured after the header and the cells, and one row is added per value from CellsInLine,
    ''' with "Result" in column 0 and the cell text in column 1. convert_dgv_values_to_points_array
    ''' skips such a row until column 0 holds a numeric reading, for example one written with the Up
    ''' key.
    ''' </summary>
    Private Sub Refresh_Grid_Part()

        dgv.BringToFront()
        dgv.Rows.Clear()

        dgvHeaderCol.HeaderText = Panel_History_Header_Title()
        dgvValueCol.HeaderText = Me.Text
        dgvDeleteCol.HeaderText = ""
        If chk_collect.Enabled = False Then Exit Sub

        btn_generate_header.Text = "Generate " & dgvHeaderCol.HeaderText
        btn_generate_header.BackColor = Panel_History_CellsColor()

        btn_generate.Text = "Generate " & dgvValueCol.HeaderText
        If grid.CellsSfumatoEnabled Then
            btn_generate.BackColor = grid.CellsSfumatoColor
        Else
            btn_generate.BackColor = grid.CellsBackColor
        End If

        For Each s As String In grid.CellsInLine()

            Dim row As New DataGridViewRow

            row.CreateCells(dgv)

            row.Cells(0).Value = "Result"
            If control_max IsNot Nothing Then
                row.Cells(1).Value = String.Format("{0:" & control_max.Formato & "}", s)
            Else
                row.Cells(1).Value = s
            End If

            Me.dgv.Rows.Add(row)
        Next

    End Sub

    ''' <summary>
    ''' Selects the row, makes its first cell current, and scrolls only when the row is off screen;
    ''' it also records the row for the Up-key copy.
    ''' </summary>
    Private Sub ScrollAndFocusRowTable(row As Integer)

        With dgv.Rows(row)
            .Selected = True
        End With
        dgv.CurrentCell = dgv(0, row)

        If Not dgv.Rows(row).Displayed Then
            dgv.FirstDisplayedScrollingRowIndex = row
        End If

        dgv.Focus()

        row_with_focus = row

    End Sub

#Region "DataGrid Controls"

    ''' <summary>
    ''' row_with_focus is updated even for header clicks (RowIndex -1). Column 2 is the delete
    ''' column: after confirmation the row is removed, but the empty insertion row is never removed.
    ''' </summary>
    Private Sub dgv_CellClick(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgv.CellClick
        row_with_focus = e.RowIndex

        If e.RowIndex < 0 Then Exit Sub

        If e.ColumnIndex = 2 Then
            'the last row is only the insertion row
            If e.RowIndex <> Me.dgv.RowCount - 1 Then

                If MsgBox("Delete the selected point?", MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo, "Delete point") = vbNo Then
                    Exit Sub
                End If

                Try
                    Me.dgv.Rows.RemoveAt(e.RowIndex)
                Catch ex As Exception

                End Try
            End If
        End If

    End Sub

    Private Sub dgv_CellEnter(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgv.CellEnter
        row_with_focus = e.RowIndex
    End Sub

    Private Sub dgv_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles dgv.KeyDown

    End Sub

    ''' <summary>
    ''' Adding or removing a row can change which generate buttons apply, so their visibility is
    ''' evaluated again.
    ''' </summary>
    Private Sub dgv_RowsAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowsAddedEventArgs) Handles dgv.RowsAdded
        select_autogen_option()
    End Sub

    Private Sub dgv_RowsRemoved(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowsRemovedEventArgs) Handles dgv.RowsRemoved
        select_autogen_option()
    End Sub

    Private Sub LinkLabel_Back1_LinkClicked(sender As Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel_Back1.LinkClicked
        chk_collect.Checked = False
    End Sub

    Private Sub LinkLabel_Back2_LinkClicked(sender As Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel_Back2.LinkClicked
        chk_linear.Checked = False
    End Sub
#End Region

    ''' <summary>
    ''' Fills the matrix from the active header with gain txt_lin_a and offset txt_lin_b. Each
    ''' header value Y gives (Y − offset) / gain, so gain 2, offset 10 and header 30 give 10. A gain
    ''' equal to zero by DoubleCompare shows a message and changes nothing. The form closes in both
    ''' cases, with OK only after a change.
    ''' </summary>
    Private Sub btn_lin_gen_Click(sender As Object, ByVal e As System.EventArgs) Handles btn_lin_gen.Click
        If txt_lin_a.Text.Trim() = "" Then
            txt_lin_a.Text = " ,"
        End If
        If txt_lin_b.Text.Trim() = "" Then
            txt_lin_b.Text = " ,"
        End If

        Dim gain As Double = String2Double(txt_lin_a.Text)
        Dim lin_offset As Double = String2Double(txt_lin_b.Text)
        Dim points_vector As New List(Of PointF)

        If grid.RowsHeaderOn Then
            For Each d_Point As String In grid.RowsHeaderValues
                points_vector.Add(New PointF(0, CSng(String2Double(d_Point))))
            Next
        ElseIf grid.ColsHeaderOn Then
            For Each d_Point As String In grid.ColsHeaderValues
                points_vector.Add(New PointF(0, CSng(String2Double(d_Point))))
            Next
        Else
            Throw New Exception("error in griMod, Cannot Interpolate if No grid or col header")
        End If

        If Utils.DoubleCompare(gain, 0) = 0 Then
            MsgBox("The gain must not be zero", MsgBoxStyle.Exclamation, Common.PROGRAM_NAME)
        Else
            For i As Integer = 0 To points_vector.Count - 1
                Dim currentPoint As PointF = points_vector(i)
                currentPoint.X = CSng((currentPoint.Y - lin_offset) / gain)
                points_vector(i) = currentPoint
            Next

            Me.DialogResult = Windows.Forms.DialogResult.OK

            Dim output_array(points_vector.Count - 1) As String
            For i As Integer = 0 To points_vector.Count - 1
                output_array(i) = Double2String(CDbl(points_vector(i).X), -1)
            Next

            grid.ChangeMatrixValues(output_array, False, True)
        End If

        Me.Close()
    End Sub

    ''' <summary>
    ''' Straight line through two points. The lower and higher properties return the smaller and
    ''' larger of each coordinate whatever the point order. The calculate functions evaluate the
    ''' line or its inverse beyond the segment as well, which lets callers extrapolate. Callers
    ''' first remove points with equal X before using calculate_y_from_x, and points with equal Y
    ''' before using calculate_x_from_y, so the divisor is never zero by DoubleCompare.
    ''' </summary>
    Private Class linear_process_array_values
        Private y_start As Double
        Private y_end As Double
        Private x_start As Double
        Private x_end As Double

        Public ReadOnly Property x_lower_values As Double
            Get
                If x_start < x_end Then
                    Return x_start
                End If
                Return x_end
            End Get
        End Property

        Public ReadOnly Property x_higher_values As Double
            Get
                If x_start < x_end Then
                    Return x_end
                End If
                Return x_start
            End Get
        End Property

        Public ReadOnly Property y_lower_values As Double
            Get
                If y_start < y_end Then
                    Return y_start
                End If
                Return y_end
            End Get
        End Property

        Public ReadOnly Property y_higher_values As Double
            Get
                If y_start < y_end Then
                    Return y_end
                End If
                Return y_start
            End Get
        End Property

        Public Sub New(pt1 As PointF, pt2 As PointF)
            y_start = pt1.Y
            y_end = pt2.Y
            x_start = pt1.X
            x_end = pt2.X
        End Sub

        Public Function calculate_y_from_x(x As Double) As Double
            ' Through (0,5) and (10,25): slope 20/10 = 2, so x = 4 gives 2 × 4 + 5 = 13.
            Return (y_end - y_start) / (x_end - x_start) * (x - x_start) + y_start
        End Function

        Public Function calculate_x_from_y(y As Double) As Double
            ' Inverse of the same line: through (0,5) and (10,25), y = 13 gives 10/20 × 8 + 0 = 4.
            Return (x_end - x_start) / (y_end - y_start) * (y - y_start) + x_start
        End Function
    End Class

End Class
