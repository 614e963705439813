/*
 * Shows one selected map-like object in a CustomGrid and keeps the grid, the form's saved
 * configuration and the read and write queues in step. The constructor and RebuildList take the
 * first configured item, resolve it through _current_asap2 into _current_object (SetMapProperty),
 * build the grid, wire its change events, and then either seed the stored fonts from the grid or
 * apply the stored fonts to the grid. Grid change events append write items for C, X or Y to
 * MapVectorsToWrite. The Collect overrides report what to read, show, calibrate or list as help,
 * and the Update, Restore and AdjustDep overrides push incoming values into _current_object and
 * the grid. _selected_node, _current_object and _custom_grid are shared across the members, and
 * most of them expect SetMapProperty to have run first.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using ASAP2Lib.Sections;
using M48Lib;
using M48Lib.Communication.Data;
using max_Comm;
using MyApp.FormConfig;
using MyApp.MeasurementValue;
using MyApp.Calibration2;
using MyApp.Help;
using MyApp.Actions;

namespace MyApp.BaseForm
{
  public partial class MapNumericForm : BaseForm
  {
    const string HELP_INTERPOLA_TEXT = "Help Interpola";

    private int _horizontal_pad = 18;
    private int _vertical_pad = 28;

    /// <summary>
    /// The first entry of Config.Items, or null when the config has no items; its IsMeasurement
    /// flag picks the branch that most members below take.
    /// </summary>
    private ASAP2Lib.ASAP2_SectionsForm.TreeNode _selected_node;
    /// <summary>
    /// Set by SetMapProperty and left null when the node cannot be resolved or is not a supported
    /// kind; in that case the form shows an error title and builds no grid.
    /// </summary>
    private ASAP2Lib.I_BASE_MAP _current_object;
    /// <summary>
    /// Created only when _current_object resolves; RebuildList disposes it and creates a new one.
    /// </summary>
    private CustomGrid _custom_grid;

    /// <summary>
    /// One entry per point of C; SetAxisDescrabeInputValue sets every entry to the no-adjust text.
    /// </summary>
    private string[] _axis_desc_input_values;
    /// <summary>
    /// Starts as the Unknown text and is replaced by the translated text in UpdateTranslations;
    /// entries already copied into axis_desc_input_values keep the value they had when they were
    /// filled.
    /// </summary>
    private string _axis_desc_input_values_no_adjust = CommonLib.I18n.I18nBase.Unknown;

    private string[] axis_desc_input_values
    {
      get { return _axis_desc_input_values; }
      set { _axis_desc_input_values = value; }
    }

    private bool _app_enabled;

    public bool Updating
    {
      get { return _app_enabled; }
      set { _app_enabled = value; }
    }

    /// <summary>
    /// Falls back to the Unknown text when there is no translator, then relabels the column and row
    /// headers from the X and Y names, translated with GetLBL when a translator exists; BuildTitle
    /// turns that label into the header title, and Refresh repaints so the new text appears.
    /// </summary>
    public override void UpdateTranslations()
    {
      if (_translator == null)
        _axis_desc_input_values_no_adjust = CommonLib.I18n.I18nBase.Unknown;
      else
        _axis_desc_input_values_no_adjust = _translator.GetCOM("COMMON_AXIS_DESC_INPUT_VALUE_NO_ADJUST");

      _custom_grid.GridModHelpInterpolaText = _axis_desc_input_values_no_adjust;

      // update labels 
      if (_current_object.X != null)
      {
        _custom_grid.ColParName = _translator != null ? _translator.GetLBL(_current_object.X.Name) : _current_object.X.Name;
        _custom_grid.ColsHeaderTitle = _current_object.X.BuildTitle(_custom_grid.ColParName);
      }
      if (_current_object.Y != null)
      {
        _custom_grid.RowParName = _translator != null ? _translator.GetLBL(_current_object.Y.Name) : _current_object.Y.Name;
        _custom_grid.RowsHeaderTitle = _current_object.Y.BuildTitle(_custom_grid.RowParName);
      }

      _custom_grid.Refresh();
    }

    /// <summary>
    /// The width comes from the column count and the height from the row count, plus header and
    /// frame allowances. Example: 10 columns, 8 rows, both headers on gives width 10*56+55 = 615
    /// and height 8*43+54 = 398 before the border and title terms are added.
    /// </summary>
    public override Size GetDefaultSize()
    {
      int num_cols = _custom_grid.GridNumCols;
      int num_rows = _custom_grid.GridNumRows;
      int cell_width = 54;
      int header_width = 55;
      int width_plus = 56;
      int cell_height = 43;
      int width_value = 0;
      int height_value = 0;
      width_value = num_cols * width_plus;
      int height_value_temp = num_rows * cell_height;
      height_value = height_value_temp;
      if (_custom_grid.RowsHeaderOn)
        width_value += header_width;
      if (_custom_grid.ColsHeaderOn)
        height_value += cell_width;
      // Six title heights are added to the width only when there are 24 columns or fewer; wider
      // grids get the border allowance alone.
      width_value += GetBorderSize() * 6 + (num_cols <= 24 ? GetTitleHeight() * 6 : 0);
      height_value += GetBorderSize() * 6 + GetTitleHeight();
      return new Size(width_value, height_value);
    }

    public MapNumericForm(ASAP2Lib.ASAP2 p_current_asap2, int send_to_page_max_value, MyApp.FormConfig.IFormConfig config) :
      base(p_current_asap2, send_to_page_max_value)
    {
      // The form works on a clone of the passed config, so the writes below (title, fonts,
      // UpgradeValue) go to that clone rather than to the passed object.
      this.Config = (FormConfigMapNumeric)((ICloneable)config).Clone();

      // With no items there is nothing to resolve, so the form only shows the prompt title and
      // builds no grid.
      if (this.Config.Items.Count == 0)
      {
        _selected_node = null;
        _current_object = null;
        this.Config.Title = CommonLib.I18n.I18nBase.SelectObjectsGrid;
        TitleUnitText = "";
      }
      else
      {
        _selected_node = this.Config.Items[0];

        // Leaves _current_object null on any resolution failure, which is caught by the check that
        // follows.
        SetMapProperty();

        if (_current_object == null)
        {
          this.Config.Title = CommonLib.I18n.I18nBase.ObjGridError;
          TitleUnitText = "";
        }
        else
        {
          // Needs _current_object.C, so it can only run after the null check.
          SetAxisDescrabeInputValue();

          this.Config.Title = _current_object.C.Name;
          TitleUnitText = _current_object.C.Unit;
          try
          {
            _custom_grid = new CustomGrid(new GridModArgsA2L(_current_object));
            AntiDotAll();
            AddCustomGridEvents();

            // update size 
            FormConfigMapNumeric.MapNumericOptions options = ((FormConfigMapNumeric)this.Config).CurrentMapNumericOptions;
            // Applies the saved options to the new grid before the fonts are reconciled below.
            Reflection.CopyProperties(options, _custom_grid);
            // UpgradeValue 0 marks options whose fonts have not been stored in the width-relative
            // form yet: the grid's fonts are converted into the config. Otherwise the stored fonts
            // are scaled onto the grid for Config.ContainerWidth.
            if (options.UpgradeValue == 0)
            {
              AdjustFromControlToConfig(_custom_grid, options);
            }
            else
            {
              AdjustFromConfigToControl(options, _custom_grid, Config.ContainerWidth);
            }
            // Set to 1 so that later loads take the config-to-control path.
            options.UpgradeValue = 1;

            // Reached only when every step above succeeded; an exception in any of them skips this
            // Add and shows the GridError title instead.
            panelBase.Controls.Add(_custom_grid);
          }
          catch (Exception)
          {
            this.Config.Title = CommonLib.I18n.I18nBase.GridError;
            TitleUnitText = "";
          }
        }
      }

      // update form title
      UpdateFormTitleAndCommonProperties();

      // disable main menu rename options
      _menu_main__rename_Disable();
    }

    /// <summary>
    /// Rescales the grid fonts for a new panel width; does nothing when no grid exists.
    /// </summary>
    public override void ScaleContent(int panel_width)
    {
      if (_custom_grid != null)
        AdjustFromConfigToControl(((FormConfigMapNumeric)this.Config).CurrentMapNumericOptions, _custom_grid, panel_width);
    }

    /// <summary>
    /// Turns each stored font into a control font for the given panel width, so the three fonts
    /// scale together; AdjustFromControlToConfig performs the reverse step.
    /// </summary>
    public void AdjustFromConfigToControl(FormConfigMapNumeric.MapNumericOptions options, CustomGrid m, int panel_width)
    {
      m.CellsFont = FormConfigBase.GetControlFont(options.CellsFont, (double)panel_width);
      m.RowsHeaderFont = FormConfigBase.GetControlFont(options.RowsHeaderFont, (double)panel_width);
      m.ColsHeaderFont = FormConfigBase.GetControlFont(options.ColsHeaderFont, (double)panel_width);
    }

    /// <summary>
    /// Converts the grid's current fonts into the stored form against Config.ContainerWidth, not
    /// against the panel width passed to ScaleContent.
    /// </summary>
    public void AdjustFromControlToConfig(CustomGrid m, FormConfigMapNumeric.MapNumericOptions options)
    {
      options.CellsFont = FormConfigBase.GetConfigFont(m.CellsFont, Config.ContainerWidth);
      options.RowsHeaderFont = FormConfigBase.GetConfigFont(m.RowsHeaderFont, Config.ContainerWidth);
      options.ColsHeaderFont = FormConfigBase.GetConfigFont(m.ColsHeaderFont, Config.ContainerWidth);
    }

    /// <summary>
    /// Repeats the constructor's build sequence for the current Config.Items. CleanCustomGrid runs
    /// first so the previous grid's events are detached and the grid is disposed before a new one
    /// is created.
    /// </summary>
    public override void RebuildList()
    {
      CleanCustomGrid();
      if (Config.Items.Count == 0)
      {
        _selected_node = null;
        _current_object = null;
        this.Config.Title = CommonLib.I18n.I18nBase.SelectObjectsGrid;
        TitleUnitText = "";
      }
      else
      {
        _selected_node = this.Config.Items[0];
        SetMapProperty();
        if (_current_object == null)
        {
          this.Config.Title = CommonLib.I18n.I18nBase.ObjGridError;
          TitleUnitText = "";
        }
        else
        {
          SetAxisDescrabeInputValue();
          this.Config.Title = _current_object.C.Name;
          TitleUnitText = _current_object.C.Unit;

          try
          {
            _custom_grid = new CustomGrid(new GridModArgsA2L(_current_object));
            AntiDotAll();
            AddCustomGridEvents();

            // update size 
            FormConfigMapNumeric.MapNumericOptions options = ((FormConfigMapNumeric)this.Config).CurrentMapNumericOptions;
            Reflection.CopyProperties(options, _custom_grid);
            if (options.UpgradeValue == 0)
            {
              AdjustFromControlToConfig(_custom_grid, options);
            }
            else
            {
              AdjustFromConfigToControl(options, _custom_grid, Config.ContainerWidth);
            }
            options.UpgradeValue = 1;

            panelBase.Controls.Add(_custom_grid);
          }
          catch (Exception)
          {
            this.Config.Title = CommonLib.I18n.I18nBase.GridError;
            TitleUnitText = "";
          }
        }
      }

      // update form title
      UpdateFormTitleAndCommonProperties();
    }

    /// <summary>
    /// Offers Options, Copy and Paste in that order, each bound to one handler below.
    /// </summary>
    public override List<ToolStripMenuItem> GetWindowOptions()
    {
      List<ToolStripMenuItem> result = new List<ToolStripMenuItem>
      {
        new ToolStripMenuItem(CommonLib.I18n.I18nBase.Options, null, MenuSetOptions_Click),
        new ToolStripMenuItem(CommonLib.I18n.I18nBase.Copy, null, MenuCopyPropertysConfig_Click),
        new ToolStripMenuItem(CommonLib.I18n.I18nBase.Paste, null, menuPastePropertysConfig_Click)
      };
      return result;
    }

    private void MenuSetOptions_Click(object sender, EventArgs e)
    {
      // Passes the grid to the base class's window options handling, typed by MapNumericOptions.
      this.HandleWindowOptions<FormConfigMapNumeric.MapNumericOptions>(_custom_grid);
    }

    /// <summary>
    /// Snapshots the grid's current properties into a new options object and hands it to the base
    /// class as the copied properties.
    /// </summary>
    private void MenuCopyPropertysConfig_Click(object sender, EventArgs e)
    {
      FormConfigMapNumeric.MapNumericOptions options = new FormConfigMapNumeric.MapNumericOptions();
      Reflection.CopyProperties(_custom_grid, options);
      this.SetObjectPropertiesCopied(options);
    }

    private void menuPastePropertysConfig_Click(object sender, EventArgs e)
    {
      // Passes this form as the requester of previously copied properties.
      this.RequestObjectPropertiesCopied(this);
    }

    /// <summary>
    /// A null object means nothing to paste. An object of another type fails the cast inside the
    /// try, so only the message is shown; ModifyAspect runs in every non-null case.
    /// </summary>
    public override void EvalObjectPropertiesCopiedRequest(object obj)
    {
      if (obj == null)
      {
        return;
      }
      try
      {
        Reflection.CopyProperties((FormConfigMapNumeric.MapNumericOptions)obj, _custom_grid);
        AntiDotAll();
      }
      catch (Exception)
      {
        MessageBox.Show(CommonLib.I18n.I18nBase.SomePropertysCopiedNotAvailableThisForm);
      }

      this.ModifyAspect();
    }

    public override void WindowOptionsChanged()
    {
      // After the options dialog changes the grid, stores its fonts back into the config in the
      // width-relative form.
      this.AdjustFromControlToConfig(_custom_grid, ((FormConfigMapNumeric)this.Config).CurrentMapNumericOptions);
    }

    /// <summary>
    /// Does nothing without a grid. The font conversion runs after the property copy so that the
    /// font entries end up in the form produced by AdjustFromControlToConfig.
    /// </summary>
    public override void CollectConfig()
    {
      if (_custom_grid == null) return;
      Reflection.CopyProperties(_custom_grid, ((FormConfigMapNumeric)this.Config).CurrentMapNumericOptions);
      AdjustFromControlToConfig(_custom_grid, ((FormConfigMapNumeric)this.Config).CurrentMapNumericOptions);
    }

    // <DragAndDrop>
    public override void BaseForm_DragDrop(object sender, DragEventArgs e)
    {
    }

    /// <summary>
    /// Expects _selected_node to be set, which the callers ensure by checking Config.Items first. A
    /// measurement with at most one value stays null, so it gets no grid. A characteristic is
    /// checked as MAP, then CURVE, then VAL_BLK; any other type leaves _current_object null.
    /// </summary>
    private void SetMapProperty()
    {
      _current_object = null;

      if (_current_asap2 == null)
        return;

      if (_selected_node.IsMeasurement)
      {
        ASAP2Lib.Sections.T_MEASUREMENT tmp = _current_asap2.Get_MeasurementObject(_selected_node.Label);
        if (tmp == null)
          return;
        if (tmp.NumberOfValues() <= 1)
          return;
        _current_object = new ASAP2Lib.Sections.T_MEASUREMENT.C_MATRIX(tmp);
      }
      else
      {
        ASAP2Lib.Sections.T_CHARACTERISTIC ch = _current_asap2.Get_AdjustableObject(_selected_node.Label);
        if (ch == null)
          return;
        if (ch.Is_Type_MAP)
          _current_object = new ASAP2Lib.Sections.T_CHARACTERISTIC.C_MAP(ch);
        else if (ch.Is_Type_CURVE)
          _current_object = new ASAP2Lib.Sections.T_CHARACTERISTIC.C_CURVE(ch);
        else if (ch.Is_Type_VAL_BLK)
          _current_object = new ASAP2Lib.Sections.T_CHARACTERISTIC.C_VAL_BLK(ch);
      }
    }

    #region AXIS_DESC_INPUT_VALUES

    /// <summary>
    /// Sizes the array from NumPoints of C and fills each slot with the current no-adjust text.
    /// </summary>
    private void SetAxisDescrabeInputValue()
    {
      int num_cels = _current_object.C.NumPoints;
      axis_desc_input_values = new string[num_cels];

      for (int i = 0; i < num_cels; i += 1)
      {
        string v = _current_object.C.PhysValues[i];
        axis_desc_input_values[i] = _axis_desc_input_values_no_adjust;
      }
    }

    #endregion

    /// <summary>
    /// Detaches the handlers before disposing, so the old grid can no longer add items to
    /// MapVectorsToWrite.
    /// </summary>
    private void CleanCustomGrid()
    {
      if (_custom_grid != null)
      {
        RemoveCustomGridEvents();
        _custom_grid.Dispose();
      }
    }

    /// <summary>
    /// Every grid change event feeds a handler that queues write items; RemoveCustomGridEvents must
    /// list the same pairs.
    /// </summary>
    private void AddCustomGridEvents()
    {
      _custom_grid.AllGridChanged += new CustomGrid.AllGridChangedEventHandler(InvokeAllGrid_GridChanged);
      _custom_grid.MatrixContentChanged += new CustomGrid.MatrixContentChangedEventHandler(InvokeAllGridMatrixValues_Changed);
      _custom_grid.CellContentChanged += new CustomGrid.CellContentChangedEventHandler(InvokeCellValue_Changed);
      _custom_grid.HeaderColContentChanged += new CustomGrid.HeaderColContentChangedEventHandler(InvokeHeaderValuesCols_Changed);
      _custom_grid.HeaderRowContentChanged += new CustomGrid.HeaderRowContentChangedEventHandler(InvokeHeaderValuesRows_Changed);
      _custom_grid.RowContentChanged += new CustomGrid.RowContentChangedEventHandler(InvokeRowValues_Changed);
    }

    /// <summary>
    /// Removing with new delegate instances works because delegates compare equal when their target
    /// and method match.
    /// </summary>
    private void RemoveCustomGridEvents()
    {
      _custom_grid.AllGridChanged -= new CustomGrid.AllGridChangedEventHandler(InvokeAllGrid_GridChanged);
      _custom_grid.MatrixContentChanged -= new CustomGrid.MatrixContentChangedEventHandler(InvokeAllGridMatrixValues_Changed);
      _custom_grid.CellContentChanged -= new CustomGrid.CellContentChangedEventHandler(InvokeCellValue_Changed);
      _custom_grid.HeaderColContentChanged -= new CustomGrid.HeaderColContentChangedEventHandler(InvokeHeaderValuesCols_Changed);
      _custom_grid.HeaderRowContentChanged -= new CustomGrid.HeaderRowContentChangedEventHandler(InvokeHeaderValuesRows_Changed);
      _custom_grid.RowContentChanged -= new CustomGrid.RowContentChangedEventHandler(InvokeRowValues_Changed);
    }

    /// <summary>
    /// A whole-grid change queues C from the cells and, where present, X from the column headers
    /// and Y from the row headers.
    /// </summary>
    private void InvokeAllGrid_GridChanged(object sender)
    {
      // all Axis descriptions
      this.MapVectorsToWrite.Add(MapVectorToWrite.BuildItem(_current_object.C, _custom_grid.CellsInLine()));
      if (_current_object.X != null)
      {
        this.MapVectorsToWrite.Add(MapVectorToWrite.BuildItem(_current_object.X, _custom_grid.ColsHeaderValues));
      }
      if (_current_object.Y != null)
      {
        this.MapVectorsToWrite.Add(MapVectorToWrite.BuildItem(_current_object.Y, _custom_grid.RowsHeaderValues));
      }
    }

    private void InvokeAllGridMatrixValues_Changed(object sender)
    {
      this.MapVectorsToWrite.Add(MapVectorToWrite.BuildItem(_current_object.C, _custom_grid.CellsInLine()));
    }

    /// <summary>
    /// A single-cell edit queues just that value, with position passed to BuildItem.
    /// </summary>
    private void InvokeCellValue_Changed(object sender, string value, int position)
    {
      this.MapVectorsToWrite.Add(MapVectorToWrite.BuildItem(_current_object.C, new string[] { value }, position));
    }

    private void InvokeHeaderValuesCols_Changed(object sender)
    {
      if (_current_object.X != null)
      {
        this.MapVectorsToWrite.Add(MapVectorToWrite.BuildItem(_current_object.X, _custom_grid.ColsHeaderValues));
      }
    }

    private void InvokeHeaderValuesRows_Changed(object sender)
    {
      if (_current_object.Y != null)
      {
        this.MapVectorsToWrite.Add(MapVectorToWrite.BuildItem(_current_object.Y, _custom_grid.RowsHeaderValues));
      }
    }

    /// <summary>
    /// A row edit queues the row's values, with position passed to BuildItem.
    /// </summary>
    private void InvokeRowValues_Changed(object sender, string[] values, int position)
    {
      this.MapVectorsToWrite.Add(MapVectorToWrite.BuildItem(_current_object.C, values, position));
    }

    /// <summary>
    /// Returns an empty collection unless an ASAP2 is loaded, the page key matches and the node is
    /// a characteristic; then each axis that has an input quantity object adds that measurement,
    /// looked up by name.
    /// </summary>
    public override MeasurementToReadCollection CollectMeasurementsToRead(string selected_page_key)
    {
      MeasurementToReadCollection result = new MeasurementToReadCollection();
      if (_current_asap2 != null)
      {
        if (((IFormConfigPageKey)this.Config).PageKeyIsIn(selected_page_key))
        {
          if (!_selected_node.IsMeasurement)
          {
            ASAP2Lib.Sections.T_CHARACTERISTIC ch = _current_asap2.Get_AdjustableObject(_selected_node.Label);
            if (ch != null)
            {
              foreach (ASAP2Lib.Sections.T_AXIS_DESCR axis in ch.GetList_AXIS_DESCR())
              {
                if (axis.O_InputQuantity != null)
                {
                  result.Add(_current_asap2.Get_MeasurementObject(axis.P_InputQuantity));
                }
              }
            }
          }
        }
      }
      return result;
    }

    /// <summary>
    /// Only characteristic nodes add items: C, then X and Y when present. If any BuildItem throws,
    /// the label is shown in an error box and an empty collection is returned instead of a partial
    /// one.
    /// </summary>
    public override MapVectorToReadCollection CollectAdjustableMapVectorsToRead()
    {
      MapVectorToReadCollection result = new MapVectorToReadCollection();

      // only adjustable maps or arguments
      if (_selected_node != null && !_selected_node.IsMeasurement)
      {
        try
        {
          result.Add(MapVectorToRead.BuildItem(_current_object.C));
          if (_current_object.X != null)
          {
            result.Add(MapVectorToRead.BuildItem(_current_object.X));
          }
          if (_current_object.Y != null)
          {
            result.Add(MapVectorToRead.BuildItem(_current_object.Y));
          }
        }
        catch (Exception)
        {
          MessageBox.Show(CommonLib.I18n.I18nBase.ObjectErrorToRead + _selected_node.Label, "", MessageBoxButtons.OK, MessageBoxIcon.Error);
          return new MapVectorToReadCollection();
        }
      }

      return result;
    }

    /// <summary>
    /// Only measurement nodes with a resolved object add items, and only C, gated by the page key.
    /// </summary>
    public override MapVectorToReadCollection CollectMeasurementMapVectorsToRead(string selected_page_key)
    {
      MapVectorToReadCollection result = new MapVectorToReadCollection();

      // only measurements maps or arguments
      if (_current_object != null && _selected_node.IsMeasurement)
      {
        if (((IFormConfigPageKey)this.Config).PageKeyIsIn(selected_page_key))
        {
          result.Add(MapVectorToRead.BuildItem(_current_object.C));
        }
      }

      return result;
    }

    /// <summary>
    /// A measurement node reports the whole grid as one item under C's name. A characteristic
    /// reports one item per axis with its dot position value; unlike CollectMeasurementsToRead,
    /// this includes axes without an input quantity object.
    /// </summary>
    public override MeasurementValueItemCollection CollectMeasurementValueItems(string selected_page_key)
    {
      MeasurementValueItemCollection result = new MeasurementValueItemCollection();
      if (_current_asap2 != null)
      {
        if (_selected_node != null && ((IFormConfigPageKey)this.Config).PageKeyIsIn(selected_page_key))
        {
          if (_selected_node.IsMeasurement)
          {
            if (_current_object != null && _custom_grid != null)
              result.Add(new MeasurementValueItem(_current_object.C.Name,
                                                  _custom_grid.CellsInLine(),
                                                  _current_object.C.Unit));
          }
          else
          {
            ASAP2Lib.Sections.T_CHARACTERISTIC ch = _current_asap2.Get_AdjustableObject(_selected_node.Label);
            if (ch != null)
            {
              foreach (ASAP2Lib.Sections.T_AXIS_DESCR axis in ch.GetList_AXIS_DESCR())
              {
                string dot_value = _custom_grid.GetDotPosValue(axis.P_InputQuantity);
                result.Add(new MeasurementValueItem(axis.P_InputQuantity, dot_value, axis.Get_Unit()));
              }
            }
          }
        }
      }
      return result;
    }

    /// <summary>
    /// For a measurement, only an item named like C replaces the matrix values. For a
    /// characteristic, the first trimmed physical value moves the dot of every axis whose input
    /// quantity has the item's name.
    /// </summary>
    public override void RestoreMeasurementValueItem(MeasurementValueItem measurement_value_item)
    {
      if (_selected_node.IsMeasurement)
      {
        if (_current_object == null)
        {
          return;
        }
        // only target 
        if (_current_object.C.Name == measurement_value_item.Name)
        {
          _custom_grid.ChangeMatrixValues(measurement_value_item.PhysValues, true, false);
        }
      }
      else
      {
        if (_current_asap2 == null)
        {
          return;
        }
        ASAP2Lib.Sections.T_CHARACTERISTIC ch = _current_asap2.Get_AdjustableObject(_selected_node.Label);
        if (ch == null)
        {
          return;
        }
        foreach (ASAP2Lib.Sections.T_AXIS_DESCR axis in ch.GetList_AXIS_DESCR())
        {
          if (axis.P_InputQuantity == measurement_value_item.Name)
          {
            string n = measurement_value_item.PhysValues[0].Trim();
            _custom_grid.RefreshDotPos(axis.P_InputQuantity, n);
          }
        }
      }
    }

    /// <summary>
    /// Characteristics only: C from the cells, X from the column headers and Y from the row
    /// headers, each with its unit.
    /// </summary>
    public override CalibrationItemCollection CollectCalibration2Items()
    {
      CalibrationItemCollection result = new CalibrationItemCollection();
      if (_current_object != null && !_selected_node.IsMeasurement)
      {
        result.Add(new CalibrationItem(_current_object.C.Name,
                                       _custom_grid.CellsInLine(),
                                       _current_object.C.Unit));
        if (_current_object.X != null)
          result.Add(new CalibrationItem(_current_object.X.Name,
                                         _custom_grid.ColsHeaderValues,
                                         _current_object.X.Unit));
        if (_current_object.Y != null)
          result.Add(new CalibrationItem(_current_object.Y.Name,
                                         _custom_grid.RowsHeaderValues,
                                         _current_object.Y.Unit));
      }
      return result;
    }

    /// <summary>
    /// The item's name is compared with C, X and Y separately, so it is applied to each one whose
    /// name matches. Each applied change queues a write built from the grid's values after the
    /// change.
    /// </summary>
    public override void RestoreCalibration2Item(CalibrationItem calibration_item, bool add_mod_suffix)
    {
      if (!_selected_node.IsMeasurement)
      {
        if (_current_object == null)
        {
          return;
        }

        // master data or master/slave
        if (_current_object.C.Name == calibration_item.Name)
        {
          bool not_changed = _custom_grid.ChangeMatrixValues(calibration_item.PhysValues, true, false);
          this.MapVectorsToWrite.Add(MapVectorToWrite.BuildItem(_current_object.C, _custom_grid.CellsInLine()));
        }

        // shared data X or X/Y
        if (_current_object.X != null && _current_object.X.Name == calibration_item.Name)
        {
          _custom_grid.ChangeHeaderValues(calibration_item.PhysValues, CustomGrid.CellType.Column, false);
          this.MapVectorsToWrite.Add(MapVectorToWrite.BuildItem(_current_object.X, _custom_grid.ColsHeaderValues));
        }

        // shared data Y or X/Y
        if (_current_object.Y != null)
        {
          if (_current_object.Y.Name == calibration_item.Name)
          {
            _custom_grid.ChangeHeaderValues(calibration_item.PhysValues, CustomGrid.CellType.Row, false);
            this.MapVectorsToWrite.Add(MapVectorToWrite.BuildItem(_current_object.Y, _custom_grid.RowsHeaderValues));
          }
        }
      }
    }
    #region Dependent Value

    /// <summary>
    /// A visual-only call or a measurement node changes nothing. An empty LoadValue skips its
    /// target, so only dependents that carry a value update the grid and queue a write.
    /// </summary>
    public override void AdjustDep(DepItem dep_item, bool vis_only = false)
    {
      if (vis_only) return;
      if (_selected_node.IsMeasurement) return;
      if (_current_object == null) return;

      // master data or master/slave
      if (_current_object.C.Name == dep_item.Name)
      {
        if (dep_item.LoadValue != "")
        {
          bool not_changed = _custom_grid.ChangeMatrixValues(dep_item.LoadValueToArray(), true, false);
          this.MapVectorsToWrite.Add(MapVectorToWrite.BuildItem(_current_object.C, _custom_grid.CellsInLine()));
        }
      }

      // shared data X or X/Y
      if (_current_object.X != null && _current_object.X.Name == dep_item.Name)
      {
        if (dep_item.LoadValue != "")
        {
          _custom_grid.ChangeHeaderValues(dep_item.LoadValueToArray(), CustomGrid.CellType.Column, false);
          this.MapVectorsToWrite.Add(MapVectorToWrite.BuildItem(_current_object.X, _custom_grid.ColsHeaderValues));
        }
      }

      // shared data Y or X/Y
      if (_current_object.Y != null)
      {
        if (_current_object.Y.Name == dep_item.Name)
        {
          if (dep_item.LoadValue != "")
          {
            _custom_grid.ChangeHeaderValues(dep_item.LoadValueToArray(), CustomGrid.CellType.Row, false);
            this.MapVectorsToWrite.Add(MapVectorToWrite.BuildItem(_current_object.Y, _custom_grid.RowsHeaderValues));
          }
        }
      }
    }

    #endregion

    #region COM

    /// <summary>
    /// Builds a full write snapshot of C, X and Y from the grid; it is empty when no object is
    /// resolved.
    /// </summary>
    public override MapVectorToWriteCollection ConvertValuesToMapVectorsToWrite()
    {
      MapVectorToWriteCollection result = new MapVectorToWriteCollection();
      if (_current_object != null)
      {
        result.Add(MapVectorToWrite.BuildItem(_current_object.C, _custom_grid.CellsInLine()));
        if (_current_object.X != null)
        {
          result.Add(MapVectorToWrite.BuildItem(_current_object.X, _custom_grid.ColsHeaderValues));
        }
        if (_current_object.Y != null)
        {
          result.Add(MapVectorToWrite.BuildItem(_current_object.Y, _custom_grid.RowsHeaderValues));
        }
      }
      return result;
    }

    /// <summary>
    /// For characteristics, converts the raw bytes of a read measurement to physical text and moves
    /// the dot on every axis whose input quantity has that measurement's name.
    /// </summary>
    public override void UpdateMeasurementReadValue(MeasurementRead item)
    {
      if (!_selected_node.IsMeasurement)
      {
        if (_current_asap2 == null)
        {
          return;
        }
        ASAP2Lib.Sections.T_CHARACTERISTIC ch = _current_asap2.Get_AdjustableObject(_selected_node.Label);
        if (ch == null)
        {
          return;
        }
        foreach (ASAP2Lib.Sections.T_AXIS_DESCR axis in ch.GetList_AXIS_DESCR())
        {
          if (axis.P_InputQuantity == item.Section.P_Name)
          {
            string descr = item.Section.Bytes_to_PHYS(item.Values, (ushort)0);
            _custom_grid.SetDotPos(axis.P_InputQuantity, descr);
          }
        }
      }
    }

    /// <summary>
    /// Redraws the dot positions; does nothing when no grid exists.
    /// </summary>
    public override void RefreshData()
    {
      if (_custom_grid != null)
        _custom_grid.UpdateDotPos();
    }

    /// <summary>
    /// The bytes read are stored in the matching object, its physical values are refreshed, the
    /// grid is updated, and phys_values receives a copy. If the name matches more than one of C, X
    /// and Y, the later match (Y last) decides phys_values. add_to_write_list also queues a write
    /// of the updated values.
    /// </summary>
    public override void UpdateMapVectorReadValue(MapVectorRead item, bool add_to_write_list, ref string[] phys_values)
    {
      if (_current_object == null)
      {
        return;
      }
      // only target 
      if (_current_object.C.Name == item.Name)
      {
        _current_object.C.SetByteArray(item.Values);
        _current_object.C.RefreshPhysValues();
        _custom_grid.ChangeMatrixValues(_current_object.C.PhysValues, true, false);
        phys_values = new string[_current_object.C.PhysValues.Length];
        _current_object.C.PhysValues.CopyTo(phys_values, 0);
        if (add_to_write_list)
        {
          // DEPENDENTS
          this.MapVectorsToWrite.Add(MapVectorToWrite.BuildItem(_current_object.C, _custom_grid.CellsInLine()));
        }
      }
      // shared data X or X/Y
      if (_current_object.X != null && _current_object.X.Name == item.Name)
      {
        _current_object.X.SetByteArray(item.Values);
        _current_object.X.RefreshPhysValues();
        _custom_grid.ChangeHeaderValues(_current_object.X.PhysValues, CustomGrid.CellType.Column, false);
        phys_values = new string[_current_object.X.PhysValues.Length];
        _current_object.X.PhysValues.CopyTo(phys_values, 0);
        if (add_to_write_list)
        {
          // DEPENDENTS
          this.MapVectorsToWrite.Add(MapVectorToWrite.BuildItem(_current_object.X, _custom_grid.ColsHeaderValues));
        }
      }
      // shared data Y or X/Y
      if (_current_object.Y != null && _current_object.Y.Name == item.Name)
      {
        _current_object.Y.SetByteArray(item.Values);
        _current_object.Y.RefreshPhysValues();
        _custom_grid.ChangeHeaderValues(_current_object.Y.PhysValues, CustomGrid.CellType.Row, false);
        phys_values = new string[_current_object.Y.PhysValues.Length];
        _current_object.Y.PhysValues.CopyTo(phys_values, 0);
        if (add_to_write_list)
        {
          // DEPENDENTS
          this.MapVectorsToWrite.Add(MapVectorToWrite.BuildItem(_current_object.Y, _custom_grid.RowsHeaderValues));
        }
      }
    }

    #endregion

    #region Help

    /// <summary>
    /// Lists C, X and Y with their units, then the input quantity of every axis of the
    /// characteristic that has an input quantity object, each with its axis unit.
    /// </summary>
    public override HelpItemCollection CollectHelpItems()
    {
      HelpItemCollection result = new HelpItemCollection();
      if (_current_asap2 != null)
      {
        result.Add(new HelpItem(_current_object.C.Name, _current_object.C.Unit));

        if (_current_object.X != null)
        {
          result.Add(new HelpItem(_current_object.X.Name, _current_object.X.Unit));
        }
        if (_current_object.Y != null)
        {
          result.Add(new HelpItem(_current_object.Y.Name, _current_object.Y.Unit));
        }
        ASAP2Lib.Sections.T_CHARACTERISTIC ch = _current_asap2.Get_AdjustableObject(_selected_node.Label);
        if (ch != null)
        {
          foreach (ASAP2Lib.Sections.T_AXIS_DESCR axis in ch.GetList_AXIS_DESCR())
          {
            if (axis.O_InputQuantity != null)
            {
              result.Add(new HelpItem(axis.P_InputQuantity, axis.Get_Unit()));
            }
          }
        }
      }
      return result;
    }

    #endregion
  }
}
