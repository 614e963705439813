/*
 * Shows ASAP2 measurements and characteristics in a grid where each column is one node and each
 * row holds that node's object derived from the first-row object with an offset of row index times
 * the column's NextItemOffset. BaseForm_Create clones the configuration into a StructArrayControl,
 * scales fonts and column widths, and fills two parallel matrices, m_measurements_matrix and
 * m_characteristics_matrix. The collectors, restore methods and read-response handlers all walk
 * these matrices cell by cell, matching objects by P_Name. Checkbox changes and edit-dialog
 * results are queued in the inherited MeasurementsToWrite, AdjustablesToWrite and
 * MapVectorsToWrite lists. Whenever GridRows or GridColumns change, Init and BuildVariablesMatrix
 * run again so the matrices keep the grid's size.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using CommonLib.ExceptionHandling;
using MyApp.FormConfig;
using M48Lib.Communication.Data;
using CommonLib.MultiLanguages;
using MyApp.BaseForm.StructArray;
using ASAP2Lib.Sections;
using ASAP2Lib;
using MyApp.BaseForm.Controls;
using static CommonLib.Utils;
using System.Drawing;
using MyApp.MeasurementValue;
using MyApp.Help;
using MyApp.Calibration2;
using static ASAP2Lib.ASAP2_SectionsForm;
using CommonLib.Converters;
using CommonLib.Logging;


namespace MyApp.BaseForm
{
    /// <summary>
    /// The form's content is a single StructArrayControl docked to fill panelBase. Each instance
    /// works on its own clone of the configuration given to the constructor.
    /// </summary>
    public class StructArrayForm : BaseForm
    {
        #region Declaration

        /// <summary>
        /// The grid control is replaced by RebuildList. Its CurrentOptions.GridRows and GridColumns
        /// counts bound every loop in this form, so the matrices are valid only while they are
        /// sized from those same options.
        /// </summary>
        private StructArrayControl structArrayControl;

        // we need this field to stop OnChange events triggered while we update the window
        // Because OnChange events will trigger a data download from the ECU
        private bool       m_updating;

        // Measurements and Characteristics present in the DataGridView control
        // repeated for Rows. 
        // Because the Grid show cells foreach row
        // ex.
        // [Val1] [Val1] [Val1] [Val1] [Val1]
        // [Val2] [Val2] [Val2] [Val2] [Val2] 
        // [Val3] [Val3] [Val3] [Val3] [Val3] 
        // [Val4] [Val4] [Val4] [Val4] [Val4] 
        // [Val5] [Val5] [Val5] [Val5] [Val5] 
        //
        private T_MEASUREMENT[,]     m_measurements_matrix;
        /// <summary>
        /// This matrix has the same shape as m_measurements_matrix. A measurement column leaves
        /// this matrix null and a characteristic column leaves the other matrix null. So for any
        /// cell at most one of the two matrices holds an object.
        /// </summary>
        private T_CHARACTERISTIC[,]  m_characteristics_matrix;

        /// <summary>
        /// A new item is created on each GetWindowOptions call and kept here so
        /// UpdateConnectedStatus can enable or disable it later. It is null until the first call.
        /// </summary>
        private ToolStripMenuItem m_options_item;

        private FormConfigStructArray.StructArrayOptions new_options;

        /// <summary>
        /// Holds the last state passed to UpdateConnectedStatus. It is false until then, so an
        /// options item built before any status update starts disabled.
        /// </summary>
        private bool m_ecu_connected;
        #endregion
 
        /// <summary>
        /// Plain accessor for m_updating. Setting it has no side effects.
        /// </summary>
        public bool Updating
        {
            get { return m_updating; }
            set { m_updating = value; }
        }


        #region Measurements / Adjustables management

        // Fill the m_measurements_matrix matrix with Measurements objects
        private void BuildMeasurementsMatrix()
        {
            // The matrix is sized rows × columns from the control's current options. It is
            // replaced on each call, so the previous objects are dropped.
            m_measurements_matrix = new T_MEASUREMENT[this.structArrayControl.CurrentOptions.GridRows.Count, this.structArrayControl.CurrentOptions.GridColumns.Count];

            for (int j = 0; j < this.structArrayControl.CurrentOptions.GridColumns.Count; j++)
            {
                FormConfigStructArray.StructArrayOptions.GridColumn column = this.structArrayControl.CurrentOptions.GridColumns[j];

                // Only measurement columns are resolved here. Characteristic columns get null in
                // every row and are resolved by BuildCharacteristicsMatrix.
                if (column.Node.IsMeasurement)
                {
                    // With no ASAP2 loaded, every row of the column stays null. The collectors and
                    // handlers then skip these cells through their null checks.
                    if (_current_asap2 != null)
                    {
                        T_MEASUREMENT measurement = _current_asap2.Get_MeasurementObject(column.Node.Label);
                        if (measurement != null)
                        {
                            // first Row does not contains offset, so get original object.
                            m_measurements_matrix[0, j] = measurement;
                            // The base object's combo dictionary is stored on the column, so every
                            // row of the column shares the same value texts.
                            column.ComboDict = measurement.Combo_Values_Dict();
                            // Rows 1 and up get objects derived from the base object with an
                            // offset of i * NextItemOffset, cast to uint. For example, with
                            // NextItemOffset 8, row 3 uses offset 24. Row 0 keeps the undisplaced
                            // object.
                            for (int i = 1; i < this.structArrayControl.CurrentOptions.GridRows.Count; i++)
                            {
                                T_MEASUREMENT m = _current_asap2.Get_MeasurementObject(measurement, (uint)(i * column.NextItemOffset));
                                m_measurements_matrix[i, j] = m;
                            }
                        }
                        else
                        {
                            // no measurement present, fill with NULL values
                            for (int i = 0; i < this.structArrayControl.CurrentOptions.GridRows.Count; i++)
                            {
                                // The node's label is not found in the ASAP2, so the whole column
                                // stays empty rather than partly filled.
                                m_measurements_matrix[i, j] = null;
                            }
                        }
                    }
                    else
                    {
                        // no measurements loaded
                        for (int i = 0; i < this.structArrayControl.CurrentOptions.GridRows.Count; i++)
                        {
                            m_measurements_matrix[i, j] = null;
                        }
                    }
                }
                else
                {
                    // characteristics cells, skip this column (NULL)
                    for (int i = 0; i < this.structArrayControl.CurrentOptions.GridRows.Count; i++)
                    {
                        m_measurements_matrix[i, j] = null;
                    }
                }
            }
        }

        // Fill the m_characteristics_matrix matrix with Characteristics objects
        private void BuildCharacteristicsMatrix()
        {
            // Built the same way as the measurement matrix, with the roles reversed. Measurement
            // columns are null here, and characteristic columns are resolved through
            // Get_AdjustableObject.
            m_characteristics_matrix = new T_CHARACTERISTIC[this.structArrayControl.CurrentOptions.GridRows.Count, this.structArrayControl.CurrentOptions.GridColumns.Count];

            for (int j = 0; j < this.structArrayControl.CurrentOptions.GridColumns.Count; j++)
            {
                FormConfigStructArray.StructArrayOptions.GridColumn column = this.structArrayControl.CurrentOptions.GridColumns[j];

                if (column.Node.IsMeasurement)
                {
                    // measurement cells, skip this column (NULL)
                    for (int i = 0; i < this.structArrayControl.CurrentOptions.GridRows.Count; i++)
                    {
                        m_characteristics_matrix[i, j] = null;
                    }
                }
                else
                {
                    if (_current_asap2 != null)
                    {
                        T_CHARACTERISTIC adjustable = _current_asap2.Get_AdjustableObject(column.Node.Label);
                        if (adjustable != null)
                        {
                            // first Row does not contains offset, so get original object.
                            m_characteristics_matrix[0, j] = adjustable;
                            // The ComboDict assignment happens only in the branch that runs for
                            // the column's kind, so each column gets exactly one dictionary.
                            column.ComboDict = adjustable.Combo_Values_Dict();
                            for (int i = 1; i < this.structArrayControl.CurrentOptions.GridRows.Count; i++)
                            {
                                // Uses the same offset rule as for measurements: row i is derived
                                // from the row-0 characteristic with offset i * NextItemOffset.
                                T_CHARACTERISTIC m = _current_asap2.Get_AdjustableObject(adjustable, (uint)(i * column.NextItemOffset));
                                m_characteristics_matrix[i, j] = m;
                            }
                        }
                        else
                        {
                            // no adjustable present, fill with NULL values
                            for (int i = 0; i < this.structArrayControl.CurrentOptions.GridRows.Count; i++)
                            {
                                m_characteristics_matrix[i, j] = null;
                            }
                        }
                    }
                    else
                    {
                        // no measurements loaded
                        for (int i = 0; i < this.structArrayControl.CurrentOptions.GridRows.Count; i++)
                        {
                            m_characteristics_matrix[i, j] = null;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Both matrices are rebuilt together so they always share the current row and column
        /// counts. Callers run this after changing the options or calling Init.
        /// </summary>
        private void BuildVariablesMatrix()
        {
            BuildMeasurementsMatrix();
            BuildCharacteristicsMatrix();
        }
        #endregion

        /// <summary>
        /// Reads the row and column header texts from the control, replaces each with
        /// _translator.GetLBL of that text, and writes the lists back. With no translator, the
        /// headers keep their current text.
        /// </summary>
        public override void UpdateTranslations()
        {
            if (_translator != null)
            {
                // RowHeaders
                List<string> header_strings = this.structArrayControl.GetRowHeaderText();
                for (int i = 0; i < header_strings.Count; i++)
                {
                    header_strings[i] = _translator.GetLBL(header_strings[i]);
                }
                this.structArrayControl.SetRowHeaderText(header_strings);
                header_strings = this.structArrayControl.GetColHeaderText();
                for (int i = 0; i < header_strings.Count; i++)
                {
                    header_strings[i] = _translator.GetLBL(header_strings[i]);
                }
                this.structArrayControl.SetColHeaderText(header_strings);
            }
        }

        public override Size GetDefaultSize()
        {
            // Adds two borders in each direction and the title bar height to the minimum client
            // area. For example, with a border of 4 and a title bar of 30, the result is 478 ×
            // 488.
            return new Size(MIN_WIDTH + base.CalculatedBorderSize() * 2, MIN_HEIGHT + base.CalculatedBorderSize() * 2 + base.TitleBarHeight());
        }

        #region Constructor

        /// <summary>
        /// Minimum client-area size; used only by GetDefaultSize.
        /// </summary>
        private int MIN_WIDTH = 470;
        private int MIN_HEIGHT = 450;

        public StructArrayForm(ASAP2Lib.ASAP2 p_current_asap2, int send_to_page_max_value, FormConfig.IFormConfig config)
            : base(p_current_asap2, send_to_page_max_value)
        {
            // The form keeps a clone rather than the passed object. If config is not a
            // FormConfigStructArray, the cast throws and the form is not built.
            this.Config = (FormConfig.IFormConfig)(FormConfigStructArray)((ICloneable)config).Clone();

            // structArrayControl
            BaseForm_Create();

            UpdateFormTitleAndCommonProperties();
        }

        #endregion

        /// <summary>
        /// Creates a fresh control and is also used by RebuildList after the old control is
        /// disposed. The order is: register handlers, clone the options into the control, convert
        /// fonts and widths, call Init, build the matrices, then add the control to panelBase. The
        /// matrices depend on the options' row and column counts, so they are built only after the
        /// options are set.
        /// </summary>
        private void BaseForm_Create()
        {
            this.structArrayControl = new StructArrayControl();
            this.structArrayControl.Dock = System.Windows.Forms.DockStyle.Fill;

            // Register events
            BaseForm_MyRegisterEvents();

            // Set options
            FormConfigStructArray.StructArrayOptions options = ((FormConfigStructArray)this.Config).CurrentStructArrayOptions;
            // Writing row 0 of a matrix with zero rows would be out of range, so an empty
            // configuration gets one row. The row is added to the config's own options before they
            // are cloned.
            if (options.GridRows.Count == 0)
            {
                options.GridRows.AddFirst();
            }
            // The control gets its own clone. The config options can then stay in config units
            // while the control holds values scaled for the panel.
            this.structArrayControl.CurrentOptions = (FormConfigStructArray.StructArrayOptions)options.Clone();

            // Auto adjust properties if configuration is "virgin"
            if (options.UpgradeValue == 0)
            {
                // UpgradeValue 0 means the options were never converted. In that case the
                // control's current fonts and widths become the source and are converted into
                // config units. Otherwise the stored config values are scaled to ContainerWidth
                // and written into the control.
                this.AdjustFromControlToConfig(structArrayControl, options);
            }
            else
            {
                this.AdjustFromConfigToControl(options, this.structArrayControl, this.Config.ContainerWidth);
            }
            // set options upgrade to the structArrayControl
            structArrayControl.CurrentOptions.UpgradeValue = 1;
            // Both copies are marked as converted, so the next rebuild takes the scaling branch
            // instead of reading values back from the control.
            options.UpgradeValue = 1;

            structArrayControl.Init();

            BuildVariablesMatrix();

            // The control is added only after its matrices exist.
            panelBase.Controls.Add(this.structArrayControl);
        }

        /// <summary>
        /// Handlers are removed from the old control before it is disposed, so it no longer calls
        /// into this form. A new control is then built from this.Config, which carries any columns
        /// added since.
        /// </summary>
        public override void RebuildList()
        {
            if (this.structArrayControl != null)
            {
                BaseForm_MyUnRegisterEvents();
                this.structArrayControl.Dispose();
            }
            BaseForm_Create();
        }

        #region Scale

        /// <summary>
        /// Rescales the stored config options for a new panel width and writes the result into the
        /// live control.
        /// </summary>
        public override void ScaleContent(int panel_width)
        {
            this.AdjustFromConfigToControl((FormConfigStructArray.StructArrayOptions)((FormConfigStructArray)((FormConfigStructArray)this.Config)).CurrentStructArrayOptions, this.structArrayControl, panel_width);
        }

        /// <summary>
        /// Converts config-unit fonts and column widths into values for panel_width and writes them
        /// into control.CurrentOptions; options is only read. The loop counts options.GridColumns,
        /// so both option sets must have the same number of columns.
        /// </summary>
        public void AdjustFromConfigToControl(FormConfigStructArray.StructArrayOptions options, StructArrayControl control, int panel_width)
        {
            // Scale & Adjust
            FormConfigStructArray.StructArrayOptions current_o = control.CurrentOptions;

            Font f = FormConfigBase.GetControlFont(options.ColumnsHeaderFont, panel_width);
            current_o.ColumnsHeaderFont = f;
            f = FormConfigBase.GetControlFont(options.RowsHeaderFont, panel_width);
            current_o.RowsHeaderFont = f;
            f = FormConfigBase.GetControlFont(options.ColumnsHeaderFont, panel_width);
            current_o.ColumnsHeaderFont = f;
            // The matrix font is scaled the same way as the header fonts.
            control.CurrentOptions.MatrixFont = FormConfigBase.GetControlFont(options.MatrixFont, panel_width);
            for (int i = 0; i < options.GridColumns.Count; i++)
            {
                control.CurrentOptions.GridColumns[i].ColumnWidth = FormConfigBase.GetControlCoord(options.GridColumns[i].ColumnWidth, panel_width);
            }
        }

        /// <summary>
        /// The inverse of AdjustFromConfigToControl. It converts the control's current fonts and
        /// widths into config units relative to this.Config.ContainerWidth and overwrites the
        /// matching fields of options.
        /// </summary>
        public void AdjustFromControlToConfig(StructArrayControl control, FormConfigStructArray.StructArrayOptions options)
        {
            // Adjust before Scaling

            FormConfigStructArray.StructArrayOptions current_o = options;

            Font f = FormConfigBase.GetConfigFont(control.CurrentOptions.ColumnsHeaderFont, this.Config.ContainerWidth);
            current_o.ColumnsHeaderFont = f;
            f = FormConfigBase.GetConfigFont(control.CurrentOptions.RowsHeaderFont, this.Config.ContainerWidth);
            current_o.RowsHeaderFont = f;
            f = FormConfigBase.GetConfigFont(control.CurrentOptions.ColumnsHeaderFont, this.Config.ContainerWidth);
            current_o.ColumnsHeaderFont = f;
            options.MatrixFont = FormConfigBase.GetConfigFont(control.CurrentOptions.MatrixFont, this.Config.ContainerWidth);
            for (int i = 0; i < options.GridColumns.Count; i++)
            {
                // Column i of options takes its width from column i of the control. This relies on
                // both lists holding the same columns in the same order.
                options.GridColumns[i].ColumnWidth = FormConfigBase.GetConfigCoord(control.CurrentOptions.GridColumns[i].ColumnWidth, this.Config.ContainerWidth);
            }
        }

        #endregion

        #region Events

        /// <summary>
        /// Every handler added here is removed in BaseForm_MyUnRegisterEvents, so the two lists
        /// must stay in step when handlers are added or removed.
        /// </summary>
        private void BaseForm_MyRegisterEvents()
        {
            this.structArrayControl.MatrixContentChanged += new StructArrayControl.MatrixContentChangedEventHandler(structArrayControl_MatrixContentChanged);
            this.structArrayControl.CellContentChanged += new StructArrayControl.CellContentChangedEventHandler(structArrayControl_CellContentChanged);
            this.structArrayControl.CheckboxCellChanged += new EventHandler<StructArrayControl.CheckboxCellChangedEventArgs>(structArrayControl_CheckboxCellChanged);
            this.structArrayControl.GridCellModRequested += new EventHandler<StructArrayControl.GridCellModRequestedEventArgs>(structArrayControl_GridCellModRequested);
        }

        private void BaseForm_MyUnRegisterEvents()
        {
            this.structArrayControl.MatrixContentChanged -= new StructArrayControl.MatrixContentChangedEventHandler(structArrayControl_MatrixContentChanged);
            this.structArrayControl.CellContentChanged -= new StructArrayControl.CellContentChangedEventHandler(structArrayControl_CellContentChanged);
            this.structArrayControl.CheckboxCellChanged -= new EventHandler<StructArrayControl.CheckboxCellChangedEventArgs>(structArrayControl_CheckboxCellChanged);
            this.structArrayControl.GridCellModRequested -= new EventHandler<StructArrayControl.GridCellModRequestedEventArgs>(structArrayControl_GridCellModRequested);
        }

        private void structArrayControl_MatrixContentChanged(object sender)
        {

        }

        private void structArrayControl_CellContentChanged(object sender, string new_value, int variablesMatrixColIndex)
        {

        }

        /// <summary>
        /// Turns the checked state into raw value 1 or 0, converts it to a physical string with the
        /// cell's own object, and queues it for writing. The event's indices are used directly on
        /// the matrices. A cell with no object queues nothing.
        /// </summary>
        private void structArrayControl_CheckboxCellChanged(object sender, StructArrayControl.CheckboxCellChangedEventArgs e)
        {
            int rowIndex = e.GridRowIndex;
            int colIndex = e.GridColIndex;
            T_MEASUREMENT m = m_measurements_matrix[rowIndex, colIndex];
            T_CHARACTERISTIC c = m_characteristics_matrix[rowIndex, colIndex];
            if (m != null)
            {
                // The checkbox is written as raw 1 or 0, and the object's INT_Value_to_PHYS gives
                // the text the write list expects.
                string pval = m.INT_Value_to_PHYS(e.IsChecked ? 1 : 0);
                this.MeasurementsToWrite.Add(new MeasurementToWrite(m.P_Name, pval));
            }
            else if (c != null)
            {
                string pval = c.INT_Value_to_PHYS(e.IsChecked ? 1 : 0);
                this.AdjustablesToWrite.Add(new AdjustableToWrite(c.P_Name, pval));
            }
        }


        /// <summary>
        /// Opens EditValueForm beside the clicked cell. If the user confirms, the entered text is
        /// applied to every selected cell of the selected kind and queued for writing.
        /// </summary>
        private void structArrayControl_GridCellModRequested(object sender, StructArrayControl.GridCellModRequestedEventArgs e)
        {
            // Rects and points
            Rectangle cell_rect = this.structArrayControl.GetCellDisplayRectangle(e.GridColIndex, e.GridRowIndex, true);

            // The point is the cell's bottom-right corner converted to screen coordinates, so the
            // dialog opens just past the clicked cell.
            Rectangle rect = cell_rect;
            Point p = rect.Location;
            p.X += rect.Width;
            p.Y += rect.Height;
            Point p2 = this.structArrayControl.PointToScreen(p);

            // matrix values 
            T_MEASUREMENT m = m_measurements_matrix[e.GridRowIndex - 1, e.GridColIndex - 1];
            T_CHARACTERISTIC c = m_characteristics_matrix[e.GridRowIndex - 1, e.GridColIndex - 1];

            // A mixed selection of measurements and adjustables ends the handler without a dialog.
            // For a measurement selection, the clicked cell's current text seeds the dialog;
            // otherwise the dialog starts empty.
            StructArrayControl.SelectionType selection = structArrayControl.GetSelectionType;
            string value = "";
            switch (selection)
            {
                case StructArrayControl.SelectionType.Measurements:
                    value = structArrayControl.GetValue(e.GridRowIndex - 1, e.GridColIndex - 1);
                    break;
                case StructArrayControl.SelectionType.Mixed:
                    return;
            }

            // Value Edit Dialog
            EditValueForm v;
            // The dialog is built for whichever object the clicked cell holds. A cell with neither
            // object ends the handler.
            if (m != null)
            {
                v = new EditValueForm(m, value, selection);
            }
            else if (c != null)
            {
                v = new EditValueForm(c, value, selection);
            }
            else
            {
                return;
            }
            v.SetStartPos(p2);

            DialogResult dr = v.ShowDialog();

            if (dr == DialogResult.OK)
            {
                // copy value
                value = v.CurrentValue;

                // Now mark selected cells

                int[,] selected_map = this.structArrayControl.GetSelectionMap();

                for (int ri = 0; ri < this.structArrayControl.CurrentOptions.GridRows.Count; ri++)
                {
                    for (int ci = 0; ci < this.structArrayControl.CurrentOptions.GridColumns.Count; ci++)
                    {
                        FormConfigStructArray.StructArrayOptions.GridColumn col = this.structArrayControl.CurrentOptions.GridColumns[ci];
                        switch ((StructArrayControl.SelectionType)selected_map[ri, ci])
                        {
                            case StructArrayControl.SelectionType.Measurements:
                                T_MEASUREMENT variablesMatrixmeasurement = m_measurements_matrix[ri, ci];
                                if (!col.ViewAsCheckbox)
                                {
                                    this.MeasurementsToWrite.Add(new MeasurementToWrite(variablesMatrixmeasurement.P_Name, value));
                                    this.structArrayControl.SetValue(ri, ci, value);
                                }
                                break;
                            case StructArrayControl.SelectionType.Adjustables:
                                T_CHARACTERISTIC variablesMatrixadjustable = m_characteristics_matrix[ri, ci];
                                if (!col.ViewAsCheckbox)
                                {
                                    // ASCII characteristics go to MapVectorsToWrite through their
                                    // O_ASCII object. All other characteristics use
                                    // AdjustablesToWrite by name. In both cases the cell shows the
                                    // new text at once.
                                    if (variablesMatrixadjustable.Is_Type_ASCII)
                                    {
                                        this.MapVectorsToWrite.Add(MapVectorToWrite.BuildWriteItem(variablesMatrixadjustable.O_ASCII, value));
                                        this.structArrayControl.SetValue(ri, ci, value);
                                    }
                                    else
                                    {
                                        this.AdjustablesToWrite.Add(new AdjustableToWrite(variablesMatrixadjustable.P_Name, value));
                                        this.structArrayControl.SetValue(ri, ci, value);
                                    }
                                }
                                break;
                            default:
                                break;
                        }
                    }
                }
            }
        }
        #endregion

        #region Collectors

        /// <summary>
        /// Returns an empty list unless selected_page_key belongs to this form's config. Each
        /// non-null measurement cell adds an entry. If an exception occurs, it is caught and the
        /// list built so far is returned.
        /// </summary>
        public override MeasurementToReadCollection CollectMeasurementsToRead(string selected_page_key)
        {
            MeasurementToReadCollection list_vars = new MeasurementToReadCollection();

            try
            {
                // send values only if this panel is about the selected group
                bool enabled = ((IFormConfigPageKey)this.Config).PageKeyIsIn(selected_page_key);
                if (enabled)
                {
                    // Controls
                    for (int i = 0; i < this.structArrayControl.CurrentOptions.GridRows.Count; i++)
                    {
                        for (int j = 0; j < this.structArrayControl.CurrentOptions.GridColumns.Count; j++)
                        {
                            T_MEASUREMENT measurement = m_measurements_matrix[i, j];
                            if (measurement != null)
                            {
                                // The entry added is the object looked up again by P_Name, not the
                                // matrix object itself.
                                list_vars.Add(_current_asap2.Get_MeasurementObject(measurement.P_Name));
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
            }
            return list_vars;
        }

        /// <summary>
        /// Not filtered by page key, unlike the measurement collector. ASCII characteristics are
        /// left out here because CollectAdjustableMapVectorsToRead collects them.
        /// </summary>
        public override AdjustableToReadCollection CollectAdjustablesToRead()
        {
            AdjustableToReadCollection list_vars = new AdjustableToReadCollection();

            try
            {
                // Controls
                for (int i = 0; i < this.structArrayControl.CurrentOptions.GridRows.Count; i++)
                {
                    for (int j = 0; j < this.structArrayControl.CurrentOptions.GridColumns.Count; j++)
                    {
                        T_CHARACTERISTIC adjustable = m_characteristics_matrix[i, j];
                        if (adjustable != null)
                        {
                            if (!adjustable.Is_Type_ASCII)
                            {
                                // Only the name is passed; the read request is built from P_Name
                                // alone.
                                list_vars.Add(new AdjustableToRead(adjustable.P_Name));
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
            }
            return list_vars;
        }


        /// <summary>
        /// Get a map Vector collection to be read (the ones of the current page)
        /// </summary>
        /// <returns></returns>
        public override MapVectorToReadCollection CollectAdjustableMapVectorsToRead()
        {
            MapVectorToReadCollection list_vars = new MapVectorToReadCollection();

            try
            {
                // Controls
                for (int i = 0; i < this.structArrayControl.CurrentOptions.GridRows.Count; i++)
                {
                    for (int j = 0; j < this.structArrayControl.CurrentOptions.GridColumns.Count; j++)
                    {
                        T_CHARACTERISTIC adjustable = m_characteristics_matrix[i, j];
                        if (adjustable != null)
                        {
                            if (adjustable.Is_Type_ASCII)
                            {
                                // The ASCII object's C is cast to M_VECTOR to build the map-vector
                                // read item.
                                list_vars.Add(MapVectorToRead.BuildItem((M_VECTOR)adjustable.O_ASCII.C));
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
            }

            return list_vars;
        }

        #endregion

        #region MeasurementValue

        /// <summary>
        /// Snapshots the displayed text of every measurement cell, with its name and unit, but only
        /// when selected_page_key belongs to this form.
        /// </summary>
        public override MeasurementValueItemCollection CollectMeasurementValueItems(string selected_page_key)
        {
            MeasurementValueItemCollection items = new MeasurementValueItemCollection();

            try
            {
                bool enabled = ((IFormConfigPageKey)this.Config).PageKeyIsIn(selected_page_key);
                if (enabled)
                {
                    // Controls
                    for (int i = 0; i < this.structArrayControl.CurrentOptions.GridRows.Count; i++)
                    {
                        for (int j = 0; j < this.structArrayControl.CurrentOptions.GridColumns.Count; j++)
                        {
                            T_MEASUREMENT measurement = m_measurements_matrix[i, j];
                            if (measurement != null)
                            {
                                string value = this.structArrayControl.GetValue(i, j);
                                // if col is hex convert to DEC
                                if (this.structArrayControl.CurrentOptions.GridColumns[j].Hexadecimal)
                                {
                                    try
                                    {
                                        // Hex cells are stored in physical form. The text is
                                        // trimmed, its first two characters are dropped, and the
                                        // rest is parsed in base 16. For example, a cell showing
                                        // 0x1A becomes 1A, then 26, which INT_Value_to_PHYS
                                        // converts. Text that fails to parse traces a warning and
                                        // skips only that cell.
                                        value = value.Trim().Remove(0, 2);
                                        // value in in hex
                                        long l = System.Convert.ToInt64(value, 16);
                                        value = measurement.INT_Value_to_PHYS(l);
                                    }
                                    catch (Exception hex_ex)
                                    {
                                        System.Diagnostics.Trace.TraceWarning("Invalid hexadecimal value for " + measurement.P_Name + ": " + hex_ex.Message);
                                        continue;
                                    }
                                }
                                items.Add(new MeasurementValueItem(measurement.P_Name, value, measurement.Get_Unit()));
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
            }

            return items;
        }

        /// <summary>
        /// Puts the item's first PhysValues entry into every measurement cell whose P_Name equals
        /// the item's Name. Hex columns show it through PHYS_to_HEX_String, and checkbox columns
        /// are left unchanged.
        /// </summary>
        public override void RestoreMeasurementValueItem(MeasurementValueItem measurement_value_item)
        {
            // Controls
            for (int rowIndex = 0; rowIndex < this.structArrayControl.CurrentOptions.GridRows.Count; rowIndex++)
            {
                for (int colIndex = 0; colIndex < this.structArrayControl.CurrentOptions.GridColumns.Count; colIndex++)
                {
                    T_MEASUREMENT measurement = m_measurements_matrix[rowIndex, colIndex];
                    string measurementPName = (measurement != null) ? measurement.P_Name : null;
                    bool ok = (measurementPName == measurement_value_item.Name);
                    if (ok)
                    {
                        string thisMeasurementValueItemPhysValues = measurement_value_item.PhysValues[0];
                        FormConfigStructArray.StructArrayOptions.GridColumn col = this.structArrayControl.CurrentOptions.GridColumns[colIndex];
                        if (col.Hexadecimal)
                        {
                            string hex = measurement.PHYS_to_HEX_String(thisMeasurementValueItemPhysValues);
                            this.structArrayControl.SetValue(rowIndex, colIndex, hex);
                        }
                        else if (!col.ViewAsCheckbox)
                        {
                            this.structArrayControl.SetValue(rowIndex, colIndex, thisMeasurementValueItemPhysValues);
                        }
                    }
                }
            }
            // refresh because update back color and sfumato states
            this.structArrayControl.UpdateSfumatoBackColor();
        }
        #endregion

        #region Calibration2

        /// <summary>
        /// Restores a saved value into every characteristic cell named calibration_item.Name and
        /// also queues it for writing. ASCII cells take the trimmed first value through the
        /// map-vector list. Other cells go to AdjustablesToWrite and are shown as hex, as a
        /// checkbox checked when the raw value is above zero, or as plain text.
        /// </summary>
        public override void RestoreCalibration2Item(CalibrationItem calibration_item, bool add_mod_suffix)
        {
            // Controls
            for (int rowIndex = 0; rowIndex < this.structArrayControl.CurrentOptions.GridRows.Count; rowIndex++)
            {
                for (int colIndex = 0; colIndex < this.structArrayControl.CurrentOptions.GridColumns.Count; colIndex++)
                {
                    T_CHARACTERISTIC adjustable = m_characteristics_matrix[rowIndex, colIndex];
                    string adjstablePName = (adjustable != null) ? adjustable.P_Name : null;
                    bool ok = (adjstablePName == calibration_item.Name);
                    if (ok)
                    {
                        string thisCalibrationItemPhysValues;
                        if (adjustable.Is_Type_ASCII)
                        {
                            thisCalibrationItemPhysValues = calibration_item.PhysValues[0].Trim();
                            this.MapVectorsToWrite.Add(MapVectorToWrite.BuildWriteItem(adjustable.O_ASCII, thisCalibrationItemPhysValues));
                            this.structArrayControl.SetValue(rowIndex, colIndex, thisCalibrationItemPhysValues);
                        }
                        else
                        {
                            thisCalibrationItemPhysValues = calibration_item.PhysValues[0];
                            // The physical text is queued before any hex conversion. So the write
                            // list holds the physical value even when the cell shows hex.
                            this.AdjustablesToWrite.Add(new AdjustableToWrite(adjustable?.P_Name, thisCalibrationItemPhysValues), true);
                            FormConfigStructArray.StructArrayOptions.GridColumn col = this.structArrayControl.CurrentOptions.GridColumns[colIndex];
                            if (col.Hexadecimal)
                            {
                                thisCalibrationItemPhysValues = adjustable.PHYS_to_HEX_String(thisCalibrationItemPhysValues);
                                this.structArrayControl.SetValue(rowIndex, colIndex, thisCalibrationItemPhysValues);
                            }
                            else if (col.ViewAsCheckbox)
                            {
                                long l = adjustable.PHYS_to_INT_Value(thisCalibrationItemPhysValues);
                                this.structArrayControl.SetChecked(rowIndex, colIndex, l > 0);
                            }
                            else
                            {
                                this.structArrayControl.SetValue(rowIndex, colIndex, thisCalibrationItemPhysValues);
                            }
                        }
                    }
                }
            }

            // refresh because update back color and sfumato states
            this.structArrayControl.UpdateSfumatoBackColor();
        }

        /// <summary>
        /// Builds one CalibrationItem per characteristic cell from its displayed text, with no
        /// page-key filter. ASCII text loses trailing NUL characters. Hex cells are converted back
        /// to physical values as in CollectMeasurementValueItems, and a cell that fails to parse is
        /// skipped with a trace warning.
        /// </summary>
        public override CalibrationItemCollection CollectCalibration2Items()
        {
            CalibrationItemCollection items = new CalibrationItemCollection();

            try
            {
                // Controls
                for (int i = 0; i < this.structArrayControl.CurrentOptions.GridRows.Count; i++)
                {
                    for (int j = 0; j < this.structArrayControl.CurrentOptions.GridColumns.Count; j++)
                    {
                        T_CHARACTERISTIC adjustable = m_characteristics_matrix[i, j];
                        if (adjustable != null)
                        {
                            string value = this.structArrayControl.GetValue(i, j);
                            if (adjustable.Is_Type_ASCII)
                            {
                                value = value.TrimEnd('\0');
                            }
                            else
                            {
                                // if col is hex convert to DEC
                                if (this.structArrayControl.CurrentOptions.GridColumns[j].Hexadecimal)
                                {
                                    try
                                    {
                                        value = value.Trim().Remove(0, 2);
                                        // value is in hex
                                        long l = System.Convert.ToInt64(value, 16);
                                        value = adjustable.INT_Value_to_PHYS(l);
                                    }
                                    catch (Exception hex_ex)
                                    {
                                        System.Diagnostics.Trace.TraceWarning("Invalid hexadecimal value for " + adjustable.P_Name + ": " + hex_ex.Message);
                                        continue;
                                    }
                                }
                            }
                            string name = adjustable.P_Name;
                            items.Add(new CalibrationItem(name, value, adjustable.Get_Unit()));
                        }
                    }
                }
            }
            catch (Exception ex)
            {
            }

            return items;
        }
        #endregion

        #region ResponseReaders

        /// <summary>
        /// Decodes a read response into every cell whose measurement has the same P_Name as the
        /// response's section. The column setting decides the display: hex text from the raw bytes,
        /// a checkbox checked when the integer is above zero, or the physical value.
        /// </summary>
        public override void UpdateMeasurementReadValue(MeasurementRead item)
        {
            // Controls
            for (int rowIndex = 0; rowIndex < this.structArrayControl.CurrentOptions.GridRows.Count; rowIndex++)
            {
                for (int colIndex = 0; colIndex < this.structArrayControl.CurrentOptions.GridColumns.Count; colIndex++)
                {
                    T_MEASUREMENT measurement = m_measurements_matrix[rowIndex, colIndex];
                    string measurementPname = (measurement != null) ? measurement.P_Name : null;
                    bool ok = (measurementPname == item.Section.P_Name);
                    if (ok)
                    {
						FormConfigStructArray.StructArrayOptions.GridColumn col = this.structArrayControl.CurrentOptions.GridColumns[colIndex];
						if (col.Hexadecimal)
						{
							this.structArrayControl.SetValue(rowIndex, colIndex, measurement.Bytes_to_HEX_String(item.Values));
						}
						else if (col.ViewAsCheckbox)
						{
							long l = measurement.Bytes_to_INT_Value(item.Values, 0);
							this.structArrayControl.SetChecked(rowIndex, colIndex, (l>0));
						}
                        else
                        {
                            string measurementValue = measurement.Bytes_to_PHYS(item.Values, 0);
                            this.structArrayControl.SetValue(rowIndex, colIndex, measurementValue);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// The physical value is decoded first even for hex and checkbox columns, because that text
        /// is what goes into AdjustablesToWrite when add_to_write_list is true. The back colours
        /// are refreshed after all cells are updated.
        /// </summary>
        public override void UpdateAdjustableReadValue(AdjustableRead item, bool add_to_write_list)
        {
            for (int rowIndex = 0; rowIndex < this.structArrayControl.CurrentOptions.GridRows.Count; rowIndex++)
            {
                for (int colIndex = 0; colIndex < this.structArrayControl.CurrentOptions.GridColumns.Count; colIndex++)
                {
                    T_CHARACTERISTIC adjustable = m_characteristics_matrix[rowIndex, colIndex];
                    string adjstablePName = (adjustable != null) ? adjustable.P_Name : null;
                    bool ok = (adjstablePName == item.Section.P_Name);
                    if (ok)
                    {
                        string adjustableValue = adjustable.Bytes_to_PHYS(item.Values, 0);
						FormConfigStructArray.StructArrayOptions.GridColumn col = this.structArrayControl.CurrentOptions.GridColumns[colIndex];
						if (col.Hexadecimal)
						{
							string hexValue = adjustable.Bytes_to_HEX_String(item.Values);
							this.structArrayControl.SetValue(rowIndex, colIndex, hexValue);
						}
						else if (col.ViewAsCheckbox)
						{
							long l = adjustable.Bytes_to_INT_Value(item.Values, 0);
							this.structArrayControl.SetChecked(rowIndex, colIndex, (l > 0));
						}
						else
						{
							this.structArrayControl.SetValue(rowIndex, colIndex, adjustableValue);
						}
                        if (add_to_write_list)
                        {
                            this.AdjustablesToWrite.Add(new AdjustableToWrite(item.Section.P_Name, adjustableValue));
                        }
                    }
                }
            }
            // refresh because update back color and sfumato states
            this.structArrayControl.UpdateSfumatoBackColor();
        }

        /// <summary>
        /// Matches characteristic cells by P_Name against item.Name, shows the response bytes as a
        /// string, and returns that string through phys_values as a one-element array. phys_values
        /// is left unchanged when no cell matches. With several matching cells, the last one sets
        /// it.
        /// </summary>
        public override void UpdateMapVectorReadValue(MapVectorRead item, bool add_to_write_list, ref string[] phys_values)
        {
            for (int rowIndex = 0; rowIndex < this.structArrayControl.CurrentOptions.GridRows.Count; rowIndex++)
            {
                for (int colIndex = 0; colIndex < this.structArrayControl.CurrentOptions.GridColumns.Count; colIndex++)
                {
                    T_CHARACTERISTIC adjustable = m_characteristics_matrix[rowIndex, colIndex];
                    string asciiName = (adjustable != null) ? adjustable.P_Name : null;
                    bool ok = (asciiName == item.Name);
                    if (ok)
                    {
                        string s = CommonLib.Utils.Convert.GetString(item.Values);
                        this.structArrayControl.SetValue(rowIndex, colIndex, s);
                        phys_values = new string[1];
                        phys_values[0] = s;
                        if (add_to_write_list)
                        {
                            // When requested, the shown text is queued again through the cell's
                            // O_ASCII object.
                            this.MapVectorsToWrite.Add(MapVectorToWrite.BuildWriteItem(adjustable.O_ASCII, s));
                        }
                    }
                }
            }
        }


        #endregion

        /// <summary>
        /// This form contributes no help entries, so an empty collection is returned.
        /// </summary>
        public override HelpItemCollection CollectHelpItems()
        {
            return new HelpItemCollection();
        }

        #region Windows Options

        /// <summary>
        /// Builds a new Options item on each call and replaces m_options_item. Only the most
        /// recently returned item follows later UpdateConnectedStatus calls.
        /// </summary>
        public override List<ToolStripMenuItem> GetWindowOptions()
        {
            this.m_options_item = new ToolStripMenuItem(Translator.Instance.GetLBL(LBLOptions.Options), null, this.evhOptionsClick);

            // if ecu is not connected do not allow
            this.m_options_item.Enabled = m_ecu_connected;

            return new List<ToolStripMenuItem>() { m_options_item };
        }

        /// <summary>
        /// Runs after the options changed. It converts the control's current values into the stored
        /// config options, calls Init on the control, rebuilds the matrices for the current rows
        /// and columns, and reapplies the header translations.
        /// </summary>
        public override void WindowOptionsChanged()
        {
            StructArrayControl sac = this.structArrayControl;
            FormConfigStructArray.StructArrayOptions current_options = ((FormConfigStructArray)this.Config).CurrentStructArrayOptions;
            this.AdjustFromControlToConfig(sac, current_options);

            sac.Init();

            this.BuildVariablesMatrix();

            this.UpdateTranslations();
        }

        /// <summary>
        /// Copies the control's scaled options into the config, then converts fonts and widths back
        /// to config units against ContainerWidth. The saved values are therefore in the same units
        /// that BaseForm_Create scales from.
        /// </summary>
        public override void CollectConfig()
        {
            ((FormConfigStructArray)this.Config).CurrentStructArrayOptions = (FormConfigStructArray.StructArrayOptions)this.structArrayControl.CurrentOptions.Clone();
            // Adjust Before Saving
            this.AdjustFromControlToConfig(this.structArrayControl, ((FormConfigStructArray)this.Config).CurrentStructArrayOptions);
        }
        #endregion

        /// <summary>
        /// Checks a node before adding it as a column. Each failed check shows a message and
        /// returns without reaching base.AddNode: nodes with children, nodes already present, no
        /// ASAP2 loaded, a label not found, or a characteristic that is neither VALUE nor ASCII. An
        /// accepted node becomes a new column, followed by Init and BuildVariablesMatrix.
        /// </summary>
        public override void AddNode(ASAP2Lib.ASAP2_SectionsForm.TreeNode node)
        {
            if (node != null)
            {
                if (node.HasChildren)
                {
                    MessageBox.Show(Translator.Instance.GetLBL(LBLErrors.Cannot_add_node_with_children));
                    return;
                }
                // check if node already present
                bool contains = this.structArrayControl.CurrentOptions.GridColumns.ContainsNode(node);
                if (contains)
                {
                    MessageBox.Show(Translator.Instance.GetLBL(LBLErrors.Node_already_present));
                    return;
                }
                if (_current_asap2 == null)
                {
                    MessageBox.Show(Translator.Instance.GetLBL(LBLErrors.Unloaded_ASAP2));
                    return;
                }
                if (!node.IsMeasurement)
                {
                    T_CHARACTERISTIC c = _current_asap2.Get_AdjustableObject(node.Label);
                    if (c == null)
                    {
                        MessageBox.Show(Translator.Instance.GetLBL(LBLErrors.Variable_not_present));
                        return;
                    }
                    // Only VALUE and ASCII characteristics can fill a single grid cell. Any other
                    // type is rejected here.
                    if (!(c.Is_Type_VALUE || c.Is_Type_ASCII))
                    {
                        MessageBox.Show(Translator.Instance.GetLBL(LBLErrors.Invalid_type));
                        return;
                    }
                }
                else
                {
                    T_MEASUREMENT m = _current_asap2.Get_MeasurementObject(node.Label);
                    if (m == null)
                    {
                        MessageBox.Show(Translator.Instance.GetLBL(LBLErrors.Variable_not_present));
                        return;
                    }
                }
                FormConfigStructArray.StructArrayOptions.GridColumn col = new FormConfigStructArray.StructArrayOptions.GridColumn(node);
                this.structArrayControl.CurrentOptions.GridColumns.Add(col);
                this.structArrayControl.Init();

                this.BuildVariablesMatrix();
            }
            else
            {
                MessageBox.Show("Invalid node.");
                return;
            }
            base.AddNode(node);
        }

        /// <summary>
        /// Converts the dropped data into ASAP2 tree nodes and passes them to base.AddNodes.
        /// </summary>
        public override void BaseForm_DragDrop(object sender, DragEventArgs e)
        {
            TreeNodes nodes = BaseForm.DragEventArgsToASAP2TreeNodes(e);
            base.AddNodes(nodes);
        }

        /// <summary>
        /// Only repaints the control; no values are read again.
        /// </summary>
        public override void RefreshData()
        {
            this.structArrayControl.Refresh();
        }

        /// <summary>
        /// Passes the control's live options, not the config copy, to the shared options handler.
        /// </summary>
        private void evhOptionsClick(object sender, EventArgs e)
        {
            //opzioni
            base.HandleWindowOptions<FormConfigStructArray.StructArrayOptions>(this.structArrayControl.CurrentOptions);
        }

        /// <summary>
        /// Stores the state so items created later start correctly, and updates the current item if
        /// one has already been created.
        /// </summary>
        public override void UpdateConnectedStatus(bool ecu_connected)
        {
            this.m_ecu_connected = ecu_connected;

            if ( this.m_options_item  != null )
            { 
                this.m_options_item.Enabled = ecu_connected;
            }
        }
    }
}
