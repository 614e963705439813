' Shows a matrix of values in a DataGridView that draws its own header row (row 0) and header
' column (column 0), sizes rows and columns to fill the client area with no scrollbars, and shades
' each data cell by its value within its column. BuildMatrix creates the cells from GridColumns,
' GridRows and a row-major value list. ChangeSelectedValues and ChangeMatrixValues edit the
' values, store a text snapshot for UndoValues, recolor the cells and raise CellContentChanged or
' MatrixContentChanged. Mouse and key handlers keep header cells out of the selection and move
' data through semicolon-separated clipboard text. GridColumns and GridRows must be filled before
' BuildMatrix, because every loop takes its bounds from their counts.
Imports CommonLibVB.Utils
Imports CommonLibVB.RGBHSL
Imports System.Drawing.Drawing2D

Public Class CustomGridMixed
    Inherits DataGridView

#Region "Delegates Events"
    ''' <summary>
    ''' Chiamato ogni volta che si attua una modifica in 1 o più celle.
    ''' </summary>
    ''' <remarks></remarks>
    Public Delegate Sub MatrixContentChangedEventHandler(ByVal sender As Object)
    ''' <summary>
    ''' Evento generato quando si ha un matrixcontentchange
    ''' </summary>
    ''' <remarks></remarks>
    Public Event MatrixContentChanged As MatrixContentChangedEventHandler

    ''' <summary>
    ''' Chiamato quando avviene un cell content change
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="content">il nuovo valore della cella in formato stringa</param>
    ''' <param name="index">indice lineare della cella che è stata variata</param>
    ''' <remarks></remarks>
    Public Delegate Sub CellContentChangedEventHandler(ByVal sender As Object, ByVal content As String, ByVal index As Integer)
    ''' <summary>
    ''' Evento notificato quando il contenuto di una cella cambia.
    ''' </summary>
    ''' <remarks></remarks>
    Public Event CellContentChanged As CellContentChangedEventHandler

#End Region


#Region "Public Properties"

    ''' <summary>
    ''' Font given to every data cell by set_cell_properties. Header cells take their fonts from the
    ''' two collections instead.
    ''' </summary>
    Public Property MatrixFont As Font = New Font("Microsoft Sans Serif", 8.25, FontStyle.Regular, GraphicsUnit.Point)
    ''' <summary>
    ''' Column definitions. Data column x of the grid (1-based) comes from GridColumns(x - 1), so
    ''' the grid has GridColumns.Count + 1 columns.
    ''' </summary>
    Public Property GridColumns As New GridColumnCollection
    ''' <summary>
    ''' Row definitions. Data row y of the grid comes from GridRows(y - 1), and row 0 holds the
    ''' column headers.
    ''' </summary>
    Public Property GridRows As New GridRowCollection

    ''' <summary>
    ''' Ottiene una indicazione sul tipo di selezione in corso sulla griglia
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property GetSelectionType() As SelectionType
        Get
            ' min_c keeps the column of the first selected cell in row-by-row scan order, and any
            ' later selected cell in another column ends the scan as MixedCell.
            Dim min_r As Integer = -1
            Dim min_c As Integer = -1
            Dim selected_cell_cnt As Integer = 0

            'conto il numero di celle attualmente selezionate
            For y As Integer = 0 To Me.GridRows.Count
                For x As Integer = 0 To GridColumns.Count
                    If Me.Rows(y).Cells(x).Selected = True Then
                        selected_cell_cnt += 1
                        'aggiorno i punteggi
                        'le celle che appartengono alla colonna o riga di testa non transano
                        If y = 0 Then Return SelectionType.None
                        If x = 0 Then Return SelectionType.None
                        If min_r = -1 Then min_r = y
                        If min_c = -1 Then min_c = x
                        If min_c <> x Then Return SelectionType.MixedCell
                    End If
                Next
            Next

            If selected_cell_cnt = 0 Then Return SelectionType.None
            If selected_cell_cnt = 1 Then Return SelectionType.SingleCell
            ' Two or more selected cells that all share one data column. For example, (1,2) and
            ' (3,2) give ColumnCells, but (1,2) and (1,3) give MixedCell.
            Return SelectionType.ColumnCells
        End Get
    End Property

#End Region


#Region "Grid Columns & Rows"
    ''' <summary>
    ''' List of column definitions that also carries the style of the header row (row 0).
    ''' HeaderBackColor also starts the corner gradient in OnPaint.
    ''' </summary>
    Public Class GridColumnCollection
        Inherits List(Of GridColumn)

        Public Property HeaderForeColor As Color = Color.Black
        Public Property HeaderBackColor As Color = Color.Orange
        ''' <summary>
        ''' Also the font measured by set_row_height to set the height of row 0.
        ''' </summary>
        Public Property HeaderFont As Font = New Font("Microsoft Sans Serif", 8.25, FontStyle.Regular, GraphicsUnit.Point)
    End Class

    Public Class GridColumn
        Public Property Node As ASAP2Lib.ASAP2_SectionsForm.TreeNode
        Public Property Text As String
        Public Property ForeColor As Color = Color.Black
        ''' <summary>
        ''' Base color for the value shading in set_cellstyle.
        ''' </summary>
        Public Property BackColor As Color = Color.Brown
        ''' <summary>
        ''' Lower and upper shading percentages. set_cellstyle maps the smallest value in the column
        ''' to BackColorMinGrad and the largest to BackColorMaxGrad.
        ''' </summary>
        Public Property BackColorMinGrad As Integer = 0
        Public Property BackColorMaxGrad As Integer = 50
        Public Property NextItemOffset As Integer = 0

        Public Sub New()
            Node = Nothing
            Text = ""
        End Sub

        ''' <summary>
        ''' Takes the header text from the node's Label, so p_Node must not be Nothing here.
        ''' </summary>
        Public Sub New(ByVal p_Node As ASAP2Lib.ASAP2_SectionsForm.TreeNode)
            Node = p_Node
            Text = Node.Label
        End Sub
    End Class

    ''' <summary>
    ''' List of row definitions that also carries the style of the header column (column 0).
    ''' HeaderBackColor also ends the corner gradient in OnPaint.
    ''' </summary>
    Public Class GridRowCollection
        Inherits List(Of GridRow)

        Public Property HeaderForeColor As Color = Color.Black
        Public Property HeaderBackColor As Color = Color.Green
        ''' <summary>
        ''' Also the font measured by set_colum_width to set the width of column 0.
        ''' </summary>
        Public Property HeaderFont As Font = New Font("Microsoft Sans Serif", 8.25, FontStyle.Regular, GraphicsUnit.Point)
    End Class

    Public Class GridRow
        Public Property Text As String

        Public Sub New()
            Text = ""
        End Sub

        Public Sub New(ByVal p_Text As String)
            Text = p_Text
        End Sub
    End Class
#End Region


#Region "Private Internal Classes"
    ''' <summary>
    ''' Holds bounds either as one pair for all positions or as two arrays indexed per position. The
    ''' constructor used picks the mode, and Enabled is False only after the parameterless
    ''' constructor.
    ''' </summary>
    Public Class Limits
        Private _enabled_array As Boolean = True
        Public Enabled As Boolean = False
        Private _array_min As Double()
        Private _array_max As Double()
        Private _single_min As Double
        Private _single_max As Double

        Public Sub New(ByVal p_min As Double(), ByVal p_max As Double())
            _array_min = p_min
            _array_max = p_max
            Enabled = True
            _enabled_array = True
        End Sub

        Public Sub New(ByVal p_min As Double, ByVal p_max As Double)
            _single_min = p_min
            _single_max = p_max
            Enabled = True
            _enabled_array = False
        End Sub

        Public Sub New()
            Enabled = False
        End Sub

        ''' <summary>
        ''' In array mode, i indexes the max array directly. In single mode, i is ignored.
        ''' </summary>
        Public Function Max(ByVal i As Integer) As Double
            If _enabled_array Then Return _array_max(i)
            Return _single_max
        End Function

        Public Function Min(ByVal i As Integer) As Double
            If _enabled_array Then Return _array_min(i)
            Return _single_min
        End Function

    End Class

    ''' <summary>
    ''' Running range of one column's values. The extreme start values let the first Add_Value set
    ''' both min and max, so after one value of 5 both are 5.
    ''' </summary>
    Private Class Cmax_min
        Public min As Double = Double.MaxValue
        Public max As Double = Double.MinValue
        Public Sub Add_Value(ByVal value As Double)
            If value < min Then min = value
            If value > max Then max = value
        End Sub
    End Class
#End Region

#Region "Events"
    ''' <summary>
    ''' How ChangeSelectedValues treats each target cell. SetTo, Add and AddPerc apply one number,
    ''' while Paste, PasteAll, FromCanapeMap and Undo copy a block of parsed text.
    ''' </summary>
    Public Enum GridCellChangeMode
        SetTo
        Add
        AddPerc
        Paste
        PasteAll
        FromCanapeMap
        Undo
    End Enum

    Public Enum SelectionType
        None
        SingleCell
        ColumnCells
        MixedCell
    End Enum

#End Region

#Region "Internal variables"
    ''' <summary>
    ''' Undo stack of whole-matrix snapshots in the format of Current_GridContent_as_string. The
    ''' last entry is the most recent.
    ''' </summary>
    Private _undo_collection As List(Of String) = New List(Of String)        'colleziona tutti gl undo
    ''' <summary>
    ''' Position (X = column, Y = row) of the cell most recently entered, set by OnCellEnter and
    ''' reset to (-1, -1) by OnCellLeave.
    ''' </summary>
    Private _last_selected_cell As New Point(-1, -1)
    ''' <summary>
    ''' True while BuildMatrix rebuilds the grid, so that OnCellEnter does not change the selection
    ''' for cells the rebuild enters.
    ''' </summary>
    Private m_noDraw As Boolean = False 'suspend layouting.
#End Region


#Region "Class Constructors & Initialization"
    Public Sub New()
        'vado a settare le proprietà standard del control
        init_stylesproprieties()
        init_gridproprieties()
    End Sub

    Private Sub init_stylesproprieties()
        ' The control paints itself through UserPaint and the optimized double buffer, and
        ' ResizeRedraw repaints the whole control on every resize.
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
        Me.SetStyle(ControlStyles.ResizeRedraw, True)
        Me.SetStyle(ControlStyles.UserPaint, True)
        Me.SetStyle(ControlStyles.DoubleBuffer, False)
    End Sub
    ''' <summary>
    ''' Turns off the built-in headers, editing of the row list, reordering and resizing. Row 0 and
    ''' column 0 act as headers, and the set_* routines control all sizes.
    ''' </summary>
    Private Sub init_gridproprieties()
        With Me
            'roba di tipo layout
            .SuspendLayout()
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .AllowUserToOrderColumns = False
            .AllowUserToResizeColumns = False
            .AllowUserToResizeRows = False
            .ColumnHeadersVisible = False
            .RowHeadersVisible = False
            ' No scrollbars, because set_colum_width and set_row_height share out the whole client
            ' area among the rows and columns.
            .ScrollBars = System.Windows.Forms.ScrollBars.None
            .BorderStyle = BorderStyle.None
            .ResumeLayout(False)
        End With
    End Sub

#End Region

#Region "Overridden Methods"

    ''' <summary>
    ''' Runs the base refresh, then recomputes sizes, header styles and data cell styles. Sizes come
    ''' first because they depend only on the client area and the fonts.
    ''' </summary>
    Public Overrides Sub Refresh()
        MyBase.Refresh()
        set_colum_row_sizes()
        set_colum_row_headers()
        set_cell_properties()
    End Sub


#Region "Internal Selection management Managements"
    ''' <summary>
    ''' Row 0 and column 0 are headers. Clicking the corner selects every data cell, clicking any
    ''' other header clears the selection, and a left click on a data cell selects it alone unless
    ''' it is already part of the selection.
    ''' </summary>
    Protected Overrides Sub OnCellMouseDown(ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs)
        MyBase.OnCellMouseDown(e)
        Dim is_header As Boolean = ((e.RowIndex = 0) And (e.ColumnIndex = 0))

        If is_header = True Then
            'se viene cliccata la cella che contiene l'angolo sx in alto si seleziona tutta la matrice
            Call deselect_entire_line()
            Call select_all_cells()
        ElseIf e.ColumnIndex = 0 Then
            'le celle di intestazione annullano la selezione
            Call deselect_entire_line()
        ElseIf e.RowIndex = 0 Then
            Call deselect_entire_line()
        Else
            'altrimenti è una selezione singola
            If e.Button = Windows.Forms.MouseButtons.Left Then
                ' Leaves the selection as it is when the clicked cell is already selected, so a
                ' multi-cell selection survives a click inside it.
                If Not Me.Rows(e.RowIndex).Cells(e.ColumnIndex).Selected Then
                    Call deselect_entire_line()
                    Me.Rows(e.RowIndex).Cells(e.ColumnIndex).Selected = True
                End If
                Call set_last_selected_cellCell(e.RowIndex, e.ColumnIndex)
            End If
        End If
    End Sub


    Protected Overrides Sub OnCellMouseDoubleClick(ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs)
        MyBase.OnCellMouseDoubleClick(e)
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Call set_last_selected_cellCell(e.RowIndex, e.ColumnIndex)
        End If
    End Sub

    ''' <summary>
    ''' Entering a header cell clears the selection, and entering a data cell unselects only the
    ''' header row and header column. Either way the entered position is recorded in
    ''' _last_selected_cell.
    ''' </summary>
    Protected Overrides Sub OnCellEnter(ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        MyBase.OnCellEnter(e)
        ' Skipped during BuildMatrix, which sets m_noDraw while it adds cells.
        If m_noDraw Then Return

        If e.RowIndex > 0 Then
            If e.ColumnIndex <= 0 Then
                deselect_entire_line()
            Else
                'le celle di intestazione non restano selezionate
                For y As Integer = 0 To Me.GridRows.Count
                    Me.Rows(y).Cells(0).Selected = False
                Next
                For x As Integer = 0 To Me.GridColumns.Count
                    Me.Rows(0).Cells(x).Selected = False
                Next
            End If
        Else
            deselect_entire_line()
        End If
        _last_selected_cell.Y = e.RowIndex
        _last_selected_cell.X = e.ColumnIndex
    End Sub

    Protected Overrides Sub OnCellLeave(ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        MyBase.OnCellLeave(e)
        _last_selected_cell.Y = -1
        _last_selected_cell.X = -1
    End Sub

    ''' <summary>
    ''' OnKeyPress
    ''' The TAB key allows to move the current selection to teh new focused teh cell where the Focus
    ''' have been moved.
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        MyBase.OnKeyPress(e)
        ' Passes the position recorded by OnCellEnter, with new_selection set to False.
        Const tab_keyvalue As Char = ControlChars.Tab
        If e.KeyChar = tab_keyvalue Then
            set_last_selected_cellCell(_last_selected_cell.Y, _last_selected_cell.X, False)
        End If
    End Sub

    ''' <summary>
    ''' Tab is marked handled and not passed to the base class, so it does not move the current
    ''' cell. Ctrl+C and Ctrl+V are also kept from the base class and go to the clipboard routines
    ''' instead.
    ''' </summary>
    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        Select Case e.KeyCode
            Case Keys.Tab
                e.Handled = True
            Case Else
                If e.Control And e.KeyCode = Keys.C Then
                    copy_selected_cells()
                ElseIf e.Control And e.KeyCode = Keys.V Then
                    ' Pastes clipboard text onto the selection, anchored at the first selected
                    ' data cell.
                    Call ChangeSelectedValues("", GridCellChangeMode.Paste)
                Else
                    MyBase.OnKeyDown(e)
                End If
        End Select
    End Sub

#End Region

    ''' <summary>
    ''' Selected cells keep their own value shading: the cell is painted without the selection
    ''' background, a 2-pixel navy frame is drawn inside its bounds, and Handled stops the default
    ''' painting.
    ''' </summary>
    Protected Overrides Sub OnCellPainting(ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs)
        MyBase.OnCellPainting(e)

        If Me.Columns.Count = 0 Then Exit Sub
        If Me.Rows.Count = 0 Then Exit Sub

        If (e.State And DataGridViewElementStates.Selected) > 0 Then
            Dim borderWidth As Integer = 2
            Dim borderColor As Color = Color.Navy

            ' Paints every part except SelectionBackground, so the shaded BackColor stays visible.
            e.Paint(e.CellBounds, DataGridViewPaintParts.All And Not DataGridViewPaintParts.SelectionBackground)

            Dim rect As New Rectangle(e.CellBounds.X + 1, e.CellBounds.Y + 1, _
                    e.CellBounds.Width - borderWidth - 1, _
                    e.CellBounds.Height - borderWidth - 1)
            Dim pen As New Pen(borderColor, borderWidth)
            e.Graphics.DrawRectangle(pen, rect)

            e.Handled = True
            pen.Dispose()
        End If
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
        ' Overpaints the corner cell with a diagonal gradient from the column-header colour to the
        ' row-header colour. Nothing is drawn before row 0 exists.
        If Me.Rows.Count = 0 Then Exit Sub
        Dim max_size As Size = Me.Rows(0).Cells(0).Size
        Dim sz As New Size(max_size.Width - 1, max_size.Height - 1)

        Dim rect As New Rectangle(New Point(1, 1), sz)
        ' BackwardDiagonal blends from the column-header color to the row-header color across the
        ' corner cell.
        Dim brush As Brush = New LinearGradientBrush(rect, GridColumns.HeaderBackColor, GridRows.HeaderBackColor, LinearGradientMode.BackwardDiagonal)
        e.Graphics.FillRectangle(brush, rect)
        brush.Dispose()
    End Sub

    ''' <summary>
    ''' The layout is tied to ClientRectangle, so every resize recomputes it through Refresh.
    ''' </summary>
    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)
        Refresh()
    End Sub

#End Region

#Region "Functions and Sub"

#Region "Selection Method"

    ''' <summary>
    ''' Ritorna una lista di tutti i valori contenuti nelle celle, in disposizione "NON matriciale" e NON convertiti a float
    ''' si va a pescare dalla prima cella con valore.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CellsInLine() As String()
        ' One entry per data cell, read row by row: the order that BuildMatrix, ChangeMatrixValues
        ' and the CellContentChanged index also use.
        Dim result(Me.GridRows.Count * Me.GridColumns.Count - 1) As String
        Dim res_index As Integer = 0
        For y As Integer = 1 To Me.GridRows.Count
            For x As Integer = 1 To Me.GridColumns.Count
                result(res_index) = Me.Rows(y).Cells(x).Value
                res_index += 1
            Next
        Next
        Return result
    End Function

#End Region

#Region "Public Utility Functions"
    ''' <summary>
    ''' Applies the newest snapshot with no_undo set to True, so undoing adds no snapshot of its
    ''' own, and then pops it. Nothing happens when the stack is empty.
    ''' </summary>
    Public Sub UndoValues()
        'ripristino l'ultimo undo senza tenere traccia degl'undo
        If _undo_collection.Count > 0 Then
            Call Me.ChangeSelectedValues("", GridCellChangeMode.Undo, True, _undo_collection(_undo_collection.Count - 1))
            _undo_collection.RemoveAt(_undo_collection.Count - 1)
        End If
    End Sub

    ''' <summary>
    ''' Clears every cell, headers included, then selects the first data cell. This needs at least
    ''' one data row and one data column.
    ''' </summary>
    Public Sub SelectFirstMatrixCell()
        For y As Integer = 0 To Me.Rows.Count - 1
            For x As Integer = 0 To Me.Columns.Count - 1
                Me.Rows(y).Cells(x).Selected = False
            Next
        Next
        Me.Rows(1).Cells(1).Selected = True
    End Sub

    ''' <summary>
    ''' accetta una linea di testo convertibile a float in inline, riempie la pmatrcie bidimensionale al suo interno.
    ''' </summary>
    ''' <param name="inline_content"></param>
    ''' <remarks></remarks>
    Public Sub BuildMatrix(ByVal inline_content() As String)
        ' The upper bounds equal the counts, so the array has one spare row and column. Only
        ' indices 0 to Count - 1 are filled, and inline_content must hold at least rows × columns
        ' entries.
        Dim dest_mtrx(Me.GridRows.Count, Me.GridColumns.Count) As String
        Dim idx As Integer = 0
        For y As Integer = 0 To Me.GridRows.Count - 1
            For x As Integer = 0 To Me.GridColumns.Count - 1
                dest_mtrx(y, x) = inline_content(idx)
                idx += 1
            Next
        Next
        BuildMatrix(dest_mtrx)
    End Sub

    ''' <summary>
    ''' Rebuilds the whole grid: GridColumns.Count + 1 text columns, a header row holding the column
    ''' texts, then one row per GridRows entry with its text in column 0. It then fills the data
    ''' cells from m, offset by one for the headers, refreshes the layout and raises
    ''' MatrixContentChanged.
    ''' </summary>
    Public Sub BuildMatrix(ByVal m(,) As String)
        Dim index As Integer = 0
        m_noDraw = True

        'creo le colonne
        With Me.Columns
            .Clear()
            For i = 0 To Me.GridColumns.Count
                Dim txt_column As New DataGridViewTextBoxColumn
                With txt_column
                    ' Column names are CC_COLUMN followed by the grid column index, with 0 for the
                    ' header column.
                    .Name = CC_COLUMN & CStr(i)
                    .HeaderText = ""
                    .SortMode = DataGridViewColumnSortMode.NotSortable
                    If i = 0 Then
                        .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                    Else
                        .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                    End If
                End With
                Me.Columns.Add(txt_column)
            Next
        End With

        'annullo le row
        Me.Rows.Clear()

        'resetto la riga header
        Dim rrow As New DataGridViewRow
        rrow.CreateCells(Me)
        For i = 0 To Me.GridColumns.Count
            If i = 0 Then
                rrow.Cells(i).Value = ""
            Else
                ' Header row cell i shows GridColumns(i - 1).Text, and the corner cell is left
                ' empty.
                rrow.Cells(i).Value = Me.GridColumns(i - 1).Text
            End If
        Next
        Me.Rows.Add(rrow)

        For i = 0 To Me.GridRows.Count - 1
            rrow = New DataGridViewRow
            rrow.CreateCells(Me)
            rrow.Cells(0).Value = Me.GridRows(i).Text
            Me.Rows.Add(rrow)
        Next

        index = 0
        For y = 1 To Me.GridRows.Count
            For x = 1 To Me.GridColumns.Count
                ' m is indexed from zero without headers, so grid cell (y, x) reads m(y - 1, x -
                ' 1).
                Dim content As String = m(y - 1, x - 1)
                value_to_grid_content(Me.GridColumns(x - 1).Node, content)
                Me.Rows(y).Cells(x).Value = content
                index += 1
            Next
        Next
        m_noDraw = False
        Me.Refresh()
        RaiseEvent MatrixContentChanged(Me)

    End Sub
    'Converte un valore numerico in stringa avendo tenuto conto delle factor delle varie tabelle.
    Private Sub value_to_grid_content(ByVal p_node As ASAP2Lib.ASAP2_SectionsForm.TreeNode, ByRef p_value As String)
        ' Only String2Double is called with the value. Whatever p_value holds afterwards is what
        ' callers write into the cell.
        Call String2Double(p_value)
    End Sub


    ''' <summary>
    ''' Replaces every data cell from a row-major list, after saving an undo snapshot unless no_undo
    ''' is set. It raises CellContentChanged per cell when raise_events is set and recolors the
    ''' cells, but does not raise MatrixContentChanged.
    ''' </summary>
    Public Sub ChangeMatrixValues(ByVal inline_content() As String, Optional ByVal no_undo As Boolean = False, Optional ByVal raise_events As Boolean = True)
        If no_undo = False Then
            Call _undo_collection.Add(Me.Current_GridContent_as_string)
        End If

        'facendo il modifychange dei valori setto tutti i valori senza alcuna elaborazione
        Dim index As Integer = 0
        For y = 1 To Me.GridRows.Count
            For x = 1 To Me.GridColumns.Count
                Dim content As String = inline_content(index)
                Dim node As ASAP2Lib.ASAP2_SectionsForm.TreeNode = Me.GridColumns(x - 1).Node
                value_to_grid_content(node, content)
                Me.Rows(y).Cells(x).Value = content
                If raise_events Then RaiseEvent CellContentChanged(Me, content, index)
                index += 1
            Next
        Next

        Call set_cellstyle()
    End Sub

    ''' <summary>
    ''' Edits data cells by mode. Paste edits only the selected cells and raises CellContentChanged
    ''' for each one. PasteAll, FromCanapeMap and Undo edit every cell and raise
    ''' MatrixContentChanged once. SetTo, Add and AddPerc act on every cell when all are selected
    ''' and on the selection otherwise, with the events following the same split.
    ''' </summary>
    Public Sub ChangeSelectedValues(ByVal value_to_set_str As String, ByVal mode As GridCellChangeMode, Optional ByVal no_undo As Boolean = False, Optional ByVal undo_txt As String = "", Optional ByVal canape_map_string As String = "")
        If no_undo = False Then
            Call _undo_collection.Add(Me.Current_GridContent_as_string)
        End If

        ' Parsed for every mode. Only SetTo, Add and AddPerc read it.
        Dim value_to_set As Double = CommonLibVB.Utils.String2Double(value_to_set_str)
        Dim max_row_orig As Integer = 0
        Dim max_col_orig As Integer = 0
        Dim bf As New container_sizeNvalues
        Dim force_selected_eval As Boolean = False
        Dim no_selection_eval As Boolean = False
        Dim single_cell_eval As Boolean = False
        Select Case mode
            Case GridCellChangeMode.Paste
                bf = Get_Del_Content()
                no_selection_eval = True
            Case GridCellChangeMode.PasteAll
                bf = Get_Del_Content()
                force_selected_eval = True
            Case GridCellChangeMode.FromCanapeMap
                bf = get_content_d_string_CANapeMap(canape_map_string)
                force_selected_eval = True
            Case GridCellChangeMode.Undo
                bf = get_content_d_string_grid(undo_txt)
                force_selected_eval = True
            Case Else
                ' True only when every data cell is selected, so the edit then counts as a
                ' whole-matrix change.
                If get_current_selection() Then
                    'tutte le celle sono selezionate
                    force_selected_eval = True
                Else
                    'solo una parte delle celle è selezionata
                    no_selection_eval = True
                End If
        End Select
        ' Makes the first cell visited (the first selected cell in row order, or cell (1,1) in the
        ' forced modes) the anchor of a pasted block.
        single_cell_eval = True

        For row As Integer = 1 To Me.GridRows.Count
            For col As Integer = 1 To Me.GridColumns.Count
                If Me.Rows(row).Cells(col).Selected Or force_selected_eval Then
                    If single_cell_eval Then
                        single_cell_eval = False
                        max_row_orig = row
                        max_col_orig = col
                    End If
                    Dim content As Double = String2Double(Me.Rows(row).Cells(col).Value)
                    Dim value_to_set_to As Double = 0
                    Select Case mode
                        Case GridCellChangeMode.Add
                            value_to_set_to = content + value_to_set
                        Case GridCellChangeMode.AddPerc
                            ' Adds value_to_set percent of the current value: a content of 200
                            ' with a value of 10 gives 20 + 200 = 220.
                            value_to_set_to = ((content * value_to_set) / 100) + content
                        Case GridCellChangeMode.SetTo
                            value_to_set_to = value_to_set
                        Case GridCellChangeMode.Paste, GridCellChangeMode.PasteAll, GridCellChangeMode.FromCanapeMap, GridCellChangeMode.Undo
                            ' Maps the cell onto the block by its offset from the anchor, using
                            ' size_w as the row stride. With the anchor at (2,3) and a 2×2 block,
                            ' cell (3,4) reads Values(1*2 + 1) = Values(3). Cells left of the
                            ' anchor or outside the block keep their value.
                            If col >= max_col_orig And bf.size_h > row - max_row_orig And bf.size_w > col - max_col_orig Then
                                value_to_set_to = String2Double(bf.Values(((row - max_row_orig) * bf.size_w) + (col - max_col_orig)))
                            Else
                                value_to_set_to = content
                            End If
                    End Select

                    Dim node As ASAP2Lib.ASAP2_SectionsForm.TreeNode = Me.GridColumns(col - 1).Node
                    Dim cnv_txt As String = value_to_set_to
                    value_to_grid_content(node, cnv_txt)
                    ' The value goes through value_to_grid_content as text and is stored back into
                    ' the cell as a Double.
                    value_to_set_to = CDbl(cnv_txt)
                    Me.Rows(row).Cells(col).Value = value_to_set_to

                    If no_selection_eval Then
                        ' Same row-major data-cell index as CellsInLine: column offset plus data
                        ' columns times row offset.
                        Dim index As Integer = col - 1 + (Me.GridColumns.Count * (row - 1))
                        'sollevo un evento che informa che il valore della casella è cambiato
                        RaiseEvent CellContentChanged(Me, CStr(value_to_set_to), index)
                    End If

                End If
            Next
        Next
        Call set_cellstyle()
        If force_selected_eval Then
            RaiseEvent MatrixContentChanged(Me)
        End If
    End Sub

#End Region

#End Region

#Region "Private Utility Functions and Subs"

    ''' <summary>
    ''' Writes the data cells as text: each value followed by ";" and each row ended by CRLF, e.g.
    ''' "1;2;" CRLF "3;4;" CRLF for a 2×2 matrix. get_content_d_string_grid reads this format back
    ''' for Undo.
    ''' </summary>
    Private Function Current_GridContent_as_string() As String
        Dim reval As String = ""

        For y = 1 To Me.RowCount - 1
            For x = 1 To Me.ColumnCount - 1
                Dim cell_text As String = Me.Rows(y).Cells(x).Value.ToString
                If cell_text = "" Then
                    reval += ""
                Else
                    reval += cell_text
                End If
                reval += ";"
            Next
            reval += vbCrLf
        Next
        Return reval
    End Function


    ''' <summary>
    ''' Aggiorna le dimensioni delle colonne
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub set_colum_row_sizes()
        Call set_colum_width()
        Call set_row_height()
    End Sub

    ''' <summary>
    ''' Column 0 gets the height of a measured space in the row-header font plus 2. The rest of the
    ''' client width is shared evenly among the data columns, and the remainder of the integer
    ''' division, minus 1, goes to column 1. With a width of 502, a header of 15 and 4 data columns:
    ''' 487 \ 4 = 121, the offset is 3, and column 1 is 123.
    ''' </summary>
    Private Sub set_colum_width()
        If Me.Columns.Count = 0 Then Exit Sub
        With Me
            Dim ct_size As SizeF
            Using g As Graphics = Me.CreateGraphics, sf As New StringFormat
                ct_size = g.MeasureString(" ", GridRows.HeaderFont, .ClientRectangle.Width, sf)
            End Using
            Dim header_height As Integer = ct_size.Height + 2
            ' Integer division. The leftover pixels are collected in offset.
            Dim col_width As Integer = (.ClientRectangle.Width - header_height) \ (.Columns.Count - 1)
            Dim offset As Integer = .ClientRectangle.Width - header_height - ((.Columns.Count - 1) * col_width)
            .Columns(0).Width = header_height
            For i = 1 To .Columns.Count - 1
                Dim col As DataGridViewColumn = .Columns(i)
                If i = 1 Then
                    col.Width = col_width + offset - 1
                Else
                    col.Width = col_width
                End If
            Next
        End With
    End Sub

    ''' <summary>
    ''' Rows are sized like columns: row 0 gets the column-header font height plus 2, and the
    ''' leftover height from the integer division, minus 1, goes to row 1.
    ''' </summary>
    Private Sub set_row_height()
        If Me.Rows.Count = 0 Then Exit Sub
        With Me
            Dim ct_size As SizeF
            Using g As Graphics = Me.CreateGraphics, sf As New StringFormat
                ct_size = g.MeasureString(" ", GridColumns.HeaderFont, .ClientRectangle.Width, sf)
            End Using
            Dim header_height As Integer = ct_size.Height + 2
            Dim row_height As Integer = (.ClientRectangle.Height - header_height) \ (.Rows.Count - 1)
            Dim offset As Integer = .ClientRectangle.Height - header_height - ((.Rows.Count - 1) * row_height)
            .Rows(0).Height = header_height
            For i = 1 To .Rows.Count - 1
                Dim row As DataGridViewRow = .Rows(i)
                If i = 1 Then
                    row.Height = row_height + offset - 1
                Else
                    row.Height = row_height
                End If
            Next
        End With
    End Sub


    Private Sub set_colum_row_headers()
        Call set_colum_header()
        Call set_row_header()
    End Sub

    ''' <summary>
    ''' Questa sub setta il Lookandfeeling delle colonne 
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub set_colum_header()
        If Me.Columns.Count = 0 Then Exit Sub
        If Me.Rows.Count = 0 Then Exit Sub
        For x As Integer = 1 To Me.GridRows.Count
            With Me
                .Rows(x).Cells(0).Style.Alignment = DataGridViewContentAlignment.MiddleLeft
                .Rows(x).Cells(0).Style.BackColor = Me.GridRows.HeaderBackColor
                .Rows(x).Cells(0).Style.ForeColor = Me.GridRows.HeaderForeColor
                .Rows(x).Cells(0).Style.Font = Me.GridRows.HeaderFont
                .Rows(x).Cells(0).Style.SelectionForeColor = Me.GridRows.HeaderForeColor
                .Rows(x).Cells(0).ReadOnly = True
                .Rows(x).Cells(0).Value = GridRows(x - 1).Text
            End With
        Next
    End Sub

    ''' <summary>
    ''' Styles header row cell (0, x) of each data column with the GridColumns header settings,
    ''' makes it read-only and writes the column text again.
    ''' </summary>
    Private Sub set_row_header()
        If Me.Columns.Count = 0 Then Exit Sub
        If Me.Rows.Count = 0 Then Exit Sub
        For x As Integer = 1 To Me.GridColumns.Count
            With Me
                .Rows(0).Cells(x).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                .Rows(0).Cells(x).Style.BackColor = Me.GridColumns.HeaderBackColor
                .Rows(0).Cells(x).Style.ForeColor = Me.GridColumns.HeaderForeColor
                .Rows(0).Cells(x).Style.Font = Me.GridColumns.HeaderFont
                .Rows(0).Cells(x).Style.SelectionForeColor = Me.GridColumns.HeaderForeColor
                .Rows(0).Cells(x).ReadOnly = True
                .Rows(0).Cells(x).Value = GridColumns(x - 1).Text
            End With
        Next
    End Sub

    ''' <summary>
    ''' Shades each data column on its own. A value's position between the column's min and max is
    ''' scaled into BackColorMinGrad..BackColorMaxGrad, and (100 - perc) / 100 goes to
    ''' SetBrightness. With min 10, max 30, value 20 and grads 0..50, perc is 25 and the factor is
    ''' 0.75.
    ''' </summary>
    Private Sub set_cellstyle()
        For x As Integer = 1 To GridColumns.Count
            Dim col As GridColumn = Me.GridColumns(x - 1)
            Dim max As New Cmax_min
            For y As Integer = 1 To Me.GridRows.Count
                Dim content As Double = String2Double(Me.Rows(y).Cells(x).Value)
                max.Add_Value(content)
            Next
            For y As Integer = 1 To Me.GridRows.Count
                Dim perc As Double

                ' When every value in the column is equal, perc is 0 and the factor is 1, which
                ' avoids dividing by a zero range.
                If max.max - max.min = 0 Then
                    perc = 0
                Else
                    perc = String2Double(Me.Rows(y).Cells(x).Value)
                    perc = (perc - max.min) / (max.max - max.min) * (col.BackColorMaxGrad - col.BackColorMinGrad)
                    perc = perc + col.BackColorMinGrad
                End If
                Dim backcolor As Color = SetBrightness(col.BackColor, (100 - perc) / 100)
                Me.Rows(y).Cells(x).Style.BackColor = backcolor
            Next
        Next
    End Sub

    ''' <summary>
    ''' Makes the corner and every data cell read-only, so values change only through the public
    ''' change methods, gives data cells the column ForeColor and MatrixFont, then reapplies the
    ''' shading.
    ''' </summary>
    Private Sub set_cell_properties()
        If Me.Columns.Count = 0 Then Exit Sub
        If Me.Rows.Count = 0 Then Exit Sub
        Dim corner_cell As DataGridViewCell = Me.Rows(0).Cells(0)
        corner_cell.ReadOnly = True
        For x As Integer = 1 To Me.GridColumns.Count
            Dim col As GridColumn = Me.GridColumns(x - 1)
            For y As Integer = 1 To Me.GridRows.Count
                Dim cell As DataGridViewCell = Me.Rows(y).Cells(x)
                cell.Style.ForeColor = col.ForeColor
                cell.Style.Font = MatrixFont
                cell.Style.SelectionForeColor = col.ForeColor
                cell.ReadOnly = True
            Next
        Next
        Call set_cellstyle()
    End Sub

    ''' <summary>
    ''' Copia negli appunti il contenuto delle celle selezionate, una riga per linea.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub copy_selected_cells()
        Dim reval As String = ""

        For y = 0 To Me.RowCount - 1
            For x = 0 To Me.ColumnCount - 1
                If Me.Rows(y).Cells(x).Selected Then
                    reval = reval & Me.Rows(y).Cells(x).Value.ToString & ";"
                End If
            Next
            ' Only strips the ";" that this row added. A row with no selection leaves reval ending
            ' in CRLF, and nothing is removed.
            If reval.EndsWith(";") Then
                reval = reval.Substring(0, reval.Length - 1)
            End If
            reval += vbCrLf
        Next
        ' The text is passed to Form_GridMod.ExcelClipboardCopyTxt.
        Form_GridMod.ExcelClipboardCopyTxt(reval)
    End Sub

#Region "Selection management"
#Region "Combo Selection"

    ''' <summary>
    ''' Unselects every cell, including the header row and header column, since the inclusive bounds
    ''' cover all Count + 1 rows and columns.
    ''' </summary>
    Private Sub deselect_entire_line()
        For y As Integer = 0 To GridRows.Count
            For x As Integer = 0 To Me.GridColumns.Count
                Me.Rows(y).Cells(x).Selected = False
            Next
        Next
    End Sub

    ''' <summary>
    ''' Selects data cells only. Headers stay unselected.
    ''' </summary>
    Private Sub select_all_cells()
        For y As Integer = 1 To GridRows.Count
            For x As Integer = 1 To GridColumns.Count
                Me.Rows(y).Cells(x).Selected = True
            Next
        Next
    End Sub

    ''' <summary>
    ''' True only when every data cell is selected. It returns at the first unselected cell.
    ''' </summary>
    Private Function get_current_selection() As Boolean
        For row As Integer = 1 To GridRows.Count
            For col As Integer = 1 To GridColumns.Count
                If Me.Rows(row).Cells(col).Selected = False Then Return False

            Next
        Next
        Return True
    End Function

    Private Sub set_last_selected_cellCell(ByVal row As Integer, ByVal col As Integer, Optional ByVal new_selection As Boolean = True)
        'FUNZIONE CHE SETTA LA CELLA CHE PER ULTIMO è STATA SELEZIONATA TENENDO DESTRO O SINISTRO UNA EVENTUALE SELEZIONE VARIA.
        If row <= 0 Then Exit Sub
        If col <= 0 Then Exit Sub

    End Sub

#End Region

#End Region

#End Region


#Region "Paste From ExcelGrid"

    ''' <summary>
    ''' Parsed text block: Values holds the cells row by row, size_h is the number of rows and
    ''' size_w is the stride between rows.
    ''' </summary>
    Private Class container_sizeNvalues
        Public size_h As Integer = 0
        Public size_w As Integer = 0
        Public Values As New List(Of String)
    End Class


    ''' <summary>
    ''' Splits on CRLF, dropping empty lines, then on ";" keeping empty fields, and stores the
    ''' values trimmed. size_w comes from the last row parsed. A snapshot row "1;2;" yields three
    ''' fields because of the trailing ";", so the stride is 3 and the trailing empty field is never
    ''' read for a 2-column grid.
    ''' </summary>
    Private Function get_content_d_string_grid(ByVal content As String) As container_sizeNvalues
        Dim delim As String() = {vbCrLf}
        Dim rows() As String = content.Split(delim, StringSplitOptions.RemoveEmptyEntries)
        Dim reval As New container_sizeNvalues
        With reval
            .size_h = rows.Length
            For i = 0 To rows.Length - 1
                Dim row() As String = rows(i).Split(New String() {";"}, StringSplitOptions.None)
                reval.size_w = row.Length
                For j = 0 To row.Length - 1
                    If row(j).Trim = "" Then
                        reval.Values.Add("")
                    Else
                        reval.Values.Add(row(j).Trim)
                    End If
                Next
            Next
        End With
        Return reval
    End Function

    Private Function Get_Del_Content() As container_sizeNvalues
        Dim content As String = Clipboard.GetText
        Return get_content_d_string_grid(content)
    End Function

    ''' <summary>
    ''' Splits lines on runs of spaces. The first line gets an extra leading "" and sets size_w to
    ''' its field count plus one. Later lines are added as they are. "1 2 3" then "10 a b c" gives
    ''' size_w 4 and the values "", 1, 2, 3, 10, a, b, c.
    ''' </summary>
    Private Function get_content_d_string_CANapeMap(ByVal content As String) As container_sizeNvalues
        Dim delim As String() = {vbCrLf}
        Dim rows() As String = content.Split(delim, StringSplitOptions.RemoveEmptyEntries)
        Dim reval As New container_sizeNvalues
        Dim first_line As Boolean = False
        With reval
            .size_h = rows.Length
            For i As Integer = 0 To rows.Length - 1
                Dim row() As String = rows(i).Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                ' first_line becomes True after the first row, so only that row gets the
                ' placeholder.
                If first_line = False Then
                    reval.size_w = row.Length + 1
                    .Values.Add("")
                End If

                For j = 0 To row.Length - 1
                    If row(j).Trim = "" Then
                        reval.Values.Add("")
                    Else
                        reval.Values.Add(row(j).Trim)
                    End If
                Next
                first_line = True
            Next
        End With
        Return reval
    End Function

#End Region

End Class
