/*
 * Shows a list of calibration parameters (ASAP2 adjustable objects of VALUE or ASCII type) and
 * lets the user edit, reorder, add by drag-and-drop and delete them. Config.Items is the shared
 * model: the drop handlers, AddNode and the Delete key change it, and RebuildList then refills the
 * ParameterControl from it. A cell edit runs through three list events in order: CellEditStarting
 * builds an editor control and sets _modified_cell_value, CellEditValidating marks the value as
 * validated, and CellEditFinishing stores the new value with the modification suffix on the node
 * and queues a write in AdjustablesToWrite or MapVectorsToWrite. The action overrides walk
 * Config.Items to collect values to read, write or back up, and push read results back into the
 * nodes. The list font and column widths are kept in the config relative to the container width
 * and converted back to pixels whenever the form is built or scaled.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using System.Drawing;

using M48Lib.Communication.Data;
using MyApp.BaseForm.Controls;
using BrightIdeasSoftware;
using static ASAP2Lib.ASAP2_SectionsForm;
using ASAP2Lib.Sections;
using MyApp.Actions;
using MyApp.FormConfig;
using MyApp.Interfaces;
using static CommonLib.Utils;
using MyApp.Calibration2;
using M48Lib.Communication;
using TreeNode = ASAP2Lib.ASAP2_SectionsForm.TreeNode;

namespace MyApp.BaseForm
{
    public class ParameterForm : BaseForm
    {
        /// <summary>
        /// The list control created in the constructor; every displayed row and column goes through
        /// it, while the item set itself lives in Config.Items.
        /// </summary>
        ParameterControl _list;
        /// <summary>
        /// Set by CreateReleaseVersion; while true, the Delete key is swallowed without asking or
        /// removing anything.
        /// </summary>
        bool _ignore_close_query;
        /// <summary>
        /// True from the end of a successful CellEditStarting until CellEditFinishing; while set,
        /// RefreshData skips rebuilding and HandleCmdKey lets Delete and Enter through to the
        /// editor control.
        /// </summary>
        bool _modified_cell_value;
        /// <summary>
        /// Reset when an edit starts and set by CellEditValidating; CellEditFinishing only applies
        /// the edited value when it is true, so an edit that finishes without the validating event
        /// leaves the node unchanged.
        /// </summary>
        bool _cell_value_validated;
        /// <summary>
        /// is true while the column widths are set by the form itself
        /// </summary>
        bool _ignore_colWidthChange = true;

        public const int DEFAULT_WIDTH = 600;

        #region create form
        /// <summary>
        /// Adds every row plus the fixed parts of the form. Example: 5 items, row height 20, title
        /// 25, border 4 and the 48-pixel header give 5*20 + 25 + 4*2 + 48 + 1 = 182.
        /// </summary>
        public override int GetEstimatedHeight()
        {
            return Config.Items.Count() * GetRowHeight() + GetTitleHeight() +
                GetBorderSize() * 2 + GetHeaderHeight() + 1;
        }

        /// <summary>
        /// Fixed header height used by GetEstimatedHeight.
        /// </summary>
        public override int GetHeaderHeight()
        {
            return 48;
        }

        /// <summary>
        /// Delegates to the list, so the value follows the current list font and is only valid once
        /// the constructor has created _list.
        /// </summary>
        public override int GetRowHeight()
        {
            return _list.GetRowHeight();
        }

        public override Size GetDefaultSize()
        {
            return new Size(49, 30);
        }

        /// <summary>
        /// Builds the list from the configured items and saved list state, hooks all list events,
        /// then either converts the list's pixel font and widths into relative config values or
        /// applies stored relative values as pixels.
        /// </summary>
        public ParameterForm(ASAP2Lib.ASAP2 p_current_asap2, int send_to_page_max_value, IFormConfig config) :
            base(p_current_asap2, send_to_page_max_value)
        {
            // The form works on its own clone of the passed config; the cast requires a
            // FormConfigParameter and throws InvalidCastException for any other config type.
            Config = (IFormConfig)((FormConfigParameter)config).Clone();
            UpdateFormTitleAndCommonProperties();
            // Keeps _list_ColumnWidthChanged from writing widths into the config while the columns
            // are being created and sized below.
            _ignore_colWidthChange = true;

            _list = new ParameterControl(Config.Items, ((FormConfigParameter)Config).ListState);
            _list.CellEditStarting += _list_CellEditStarting;
            _list.CellEditFinishing += _list_CellEditFinishing;
            _list.CellEditValidating += _list_CellEditValidating;
            _list.ColumnWidthChanged += _list_ColumnWidthChanged;
            _list.ColumnReordered += HandleColumnReordered;
            _list.ColumnWidthChanging += HandleColumnWidthChanging;
            _list.ModelCanDrop += UpdateDropTarget;
            _list.ModelDropped += ModelDropped;
            _list.FormatCell += _list_FormatCell;
            _list.HyperlinkClicked += _list_HyperlinkClicked;

            _list.BuildList(true);

            // A ListUpgradeValue of 0 marks a config whose font and column widths are not yet
            // stored relative to the container width: the list's current pixel values are
            // converted and saved. Otherwise the stored relative values are turned back into
            // pixels for the current width.
            if (((FormConfigParameter)Config).ListUpgradeValue == 0)
            {
                _list.Font = ((FormConfigParameter)Config).ListFont.FontValue;
                ((FormConfigParameter)Config).ListFont = FormConfigBase.GetConfigFont(_list.Font, (double)Config.ContainerWidth);

                // One entry per column, in AllColumns order; the else branch, ScaleContent and
                // _list_ColumnWidthChanged rely on this same index order.
                List<double> columns_width_list = new List<double>();
                foreach (ColumnHeader column in _list.AllColumns)
                {
                    columns_width_list.Add(FormConfigBase.GetConfigCoord(column.Width, (double)Config.ContainerWidth));
                }
                ((FormConfigParameter)Config).ColumnsWidth = columns_width_list;
            }
            else
            {
                _list.Font = FormConfigBase.GetControlFont(((FormConfigParameter)Config).ListFont, (double)Config.ContainerWidth);
                int widths_index = 0;
                foreach (OLVColumn column in _list.AllColumns)
                {
                    // ColumnsWidth needs at least as many entries as AllColumns, otherwise the
                    // index throws ArgumentOutOfRangeException.
                    column.Width = FormConfigBase.RoundControlCoord(((FormConfigParameter)Config).ColumnsWidth[widths_index++],
                        (double)Config.ContainerWidth);
                }
            }

            ((FormConfigParameter)Config).ListUpgradeValue = 1;

            // The list is added to the panel only after its font and widths are set.
            this.panelBase.Controls.Add(_list);

            _menu_main__font_Enable();
            // From here on, width changes made by the user are recorded in the config.
            _ignore_colWidthChange = false;
        }

 
        /// <summary>
        /// Recomputes the pixel font and every column width from the relative config values for a
        /// new panel width.
        /// </summary>
        public override void ScaleContent(int panel_width)
        {
            _list.Font = FormConfigBase.GetControlFont(((FormConfigParameter)Config).ListFont, (double)panel_width);
            // Guards the loop so these programmatic width changes are not written back to the
            // config as if the user had made them.
            _ignore_colWidthChange = true;
            int widths_index = 0;
            foreach (OLVColumn column in _list.AllColumns)
            {
                column.Width = FormConfigBase.RoundControlCoord(((FormConfigParameter)Config).ColumnsWidth[widths_index++],
                    (double)panel_width);
            }
            _ignore_colWidthChange = false;
        }
        #endregion

        #region Signals and queries

        /// <summary>
        /// Refills the list so cell texts are produced again with the new translations.
        /// </summary>
        public override void UpdateTranslations()
        {
            RebuildList();
        }

        /// <summary>
        /// A release version disables drag-and-drop and, through _ignore_close_query, deleting rows
        /// with the Delete key.
        /// </summary>
        public override void CreateReleaseVersion()
        {
            _list.DisableDragDrop();
            _ignore_close_query = true;
            base.CreateReleaseVersion();
        }

        #endregion

        #region Event handlers
        /// <summary>
        /// Open help file info about the ASAP2 object clicked
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        void _list_HyperlinkClicked(object sender, HyperlinkClickedEventArgs e)
        {
            // Hyperlink models are ASAP2 tree nodes; the node's label selects the help entry to
            // open.
            TreeNode node = (TreeNode)e.Model;
            OpenHelpItem(node.Label);
        }

        /// <summary>
        /// Highlight those comments that have a corresponding entry in the help file
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        void _list_FormatCell(object sender, FormatCellEventArgs e)
        {
            // Only the comment column is formatted; the physical value column and all other
            // columns keep their default look.
            if (e.ColumnIndex != _list.PhysicalColumnIndex())
            {
                if (e.ColumnIndex == _list.CommentColumnIndex())
                {
                    string gen_name = ((TreeNode)e.Model).Label;
                    // With no translator, com_name is null and the cell falls through to the plain
                    // list font.
                    string com_name = _translator?.GetCOM(gen_name);
                    if (!string.IsNullOrEmpty(com_name))
                    {
                        // A comment with a help entry becomes a link, underlined at the list's
                        // size; the early return keeps that font.
                        e.SubItem.Url = Commons.DESIRED_HELP_PAGE;
                        e.SubItem.Font = new Font(_list.Font.FontFamily, _list.Font.SizeInPoints, FontStyle.Underline);
                        return;
                    }
                    e.SubItem.Font = _list.Font;
                }
                return;
            }
        }

        /// <summary>
        /// Decides whether a drag may drop here. Each dragged node must be a leaf, not a
        /// measurement, and a VALUE or ASCII characteristic; a node already shown is accepted only
        /// when it comes from this same list, which is a reorder. The first failing node sets
        /// effect None with a message and ends the check.
        /// </summary>
        void UpdateDropTarget(object sender, ModelDropEventArgs e)
        {
            // Null when the dragged data cannot be turned into ASAP2 tree nodes, in which case the
            // drop is refused with no message.
            TreeNodes nodes = BaseForm.ModelDropEventArgsToASAP2TreeNodes(e);
            if (nodes == null)
            {
                e.Effect = DragDropEffects.None;
                e.InfoMessage = "";
                e.Handled = true;
                return;
            }
            foreach (TreeNode node in nodes)
            {
                if (node == null)
                {
                    e.Effect = DragDropEffects.None;
                    e.InfoMessage = Commons.MSG_DND_NO_OBJECT;
                    return;
                }
                if (node.HasChildren)
                {
                    e.Effect = DragDropEffects.None;
                    e.InfoMessage = Commons.MSG_DND_ONLY_SINGLE_OBJECT;
                    e.Handled = true;
                    return;
                }
                if (node.IsMeasurement)
                {
                    e.Effect = DragDropEffects.None;
                    e.InfoMessage = Commons.MSG_DND_MEASUREMENT_DRAGGED;
                    e.Handled = true;
                    return;
                }

                if (_current_asap2 == null)
                {
                    e.Effect = DragDropEffects.None;
                    e.InfoMessage = Commons.MSG_ASAP2_OBJECT_NOT_SET;
                    e.Handled = true;
                    return;
                }

                T_CHARACTERISTIC asap2_obj = _current_asap2.Get_AdjustableObject(node.Label);
                if (asap2_obj.Is_Type_VALUE || asap2_obj.Is_Type_ASCII)
                {
                    if (Config.Items.Contains(node))
                    {
                        // Dragging a shown node within this list is a reorder and is allowed; from
                        // any other source it would duplicate the row.
                        if (!e.SourceListView.Equals(sender))
                        {
                            e.Effect = DragDropEffects.None;
                            e.InfoMessage = Commons.MSG_ALREADY_SHOWN;
                            e.Handled = true;
                            return;
                        }
                    }
                }
                else
                {
                    e.Effect = DragDropEffects.None;
                    e.InfoMessage = Commons.MSG_INVALID_ASAP2_OBJECT_TYPE;
                    e.Handled = true;
                    return;
                }
            }
            // Reached only when every dragged node passed all checks.
            e.Effect = DragDropEffects.Move;
            e.InfoMessage = "";
        }

        /// <summary>
        /// Handles a drop: within this list it moves the dragged nodes to the drop position, from
        /// another source it inserts new VALUE or ASCII nodes that are not yet shown.
        /// </summary>
        void ModelDropped(object sender, ModelDropEventArgs e)
        {
            bool source_add_locally = e.SourceListView.Equals(sender);

            if (source_add_locally)
            {
                // Converts the drop target into an insertion index in Config.Items; a drop below
                // an item inserts after it.
                int idx = e.DropTargetIndex;
                if (e.DropTargetLocation == DropTargetLocation.BelowItem)
                {
                    idx++;
                }

                // Counts dragged nodes located before the insertion index, because removing them
                // shifts that index left. Example: items A,B,C,D; dropping A and B below D gives
                // idx 4 and i 2; after removal C,D remain, idx becomes 2 which equals Count, so
                // A,B are appended: C,D,A,B.
                int i = 0;
                TreeNodes source_nodes = BaseForm.ModelDropEventArgsToASAP2TreeNodes(e);
                foreach (TreeNode src_node in source_nodes)
                {
                    if (Config.Items.IndexOf(src_node.Label) < idx)
                    {
                        i++;
                    }
                }

                Config.Items.RemoveRangeByLabel(source_nodes);
                idx = idx - i;
                // An index outside the remaining items, such as the end of the list, appends
                // instead of inserting.
                if (idx < 0 || idx >= Config.Items.Count)
                {
                    Config.Items.AddRange(source_nodes);
                }
                else
                {
                    Config.Items.InsertRange(idx, source_nodes);
                }

                // The reordered items are shown again and the layout change is reported through
                // ModifyAspect.
                RebuildList();
                ModifyAspect();
            }
            else
            {
                // A DropTargetIndex of -1 appends; otherwise the nodes are inserted one after
                // another from that index, keeping their drag order.
                int idx = e.DropTargetIndex;
                bool add_node = false;
                foreach (TreeNode node in BaseForm.ModelDropEventArgsToASAP2TreeNodes(e))
                {
                    // Repeats the type filter of UpdateDropTarget; nodes of other types and nodes
                    // already shown are skipped without a message.
                    if (!node.IsMeasurement)
                    {
                        T_CHARACTERISTIC asap2_obj = _current_asap2.Get_AdjustableObject(node.Label);
                        if (asap2_obj.Is_Type_VALUE || asap2_obj.Is_Type_ASCII)
                        {
                            if (!Config.Items.Contains(node))
                            {
                                add_node = true;
                                if (idx == -1)
                                {
                                    Config.Items.Add(node);
                                }
                                else
                                {
                                    Config.Items.Insert(idx++, node);
                                }
                                // Calls the base AddNode directly, since this class's AddNode
                                // would find the node already in Config.Items and skip it.
                                base.AddNode(node);
                            }
                        }
                    }
                }
                // The list is rebuilt only if at least one node was added.
                if (add_node)
                {
                    RebuildList();
                }
            }
            e.Handled = true;
            e.RefreshObjects();
        }

        /// <summary>
        /// Column resize and reorder both mark the layout as changed through ModifyAspect.
        /// </summary>
        void HandleColumnWidthChanging(object sender, ColumnWidthChangingEventArgs e)
        {
            ModifyAspect();
        }

        void HandleColumnReordered(object sender, ColumnReorderedEventArgs e)
        {
            ModifyAspect();
        }

        /// <summary>
        /// Stores the user's column widths relative to the container width, in AllColumns order, so
        /// ScaleContent can restore them at any panel size.
        /// </summary>
        void _list_ColumnWidthChanged(object sender, ColumnWidthChangedEventArgs e)
        {
            if (_ignore_colWidthChange)
            {
                return;
            }
            List<double> columns_width_list = new List<double>();
            foreach (OLVColumn column in _list.AllColumns)
            {
                columns_width_list.Add(FormConfigBase.GetConfigCoord(column.Width, (double)Config.ContainerWidth));
            }
            ((FormConfigParameter)Config).ColumnsWidth = columns_width_list;
        }

        /// <summary>
        /// Builds the editor for a cell. The edit is cancelled for non-editable columns, disabled
        /// nodes, a missing ASAP2 description or an unknown object; otherwise the editor type and
        /// limits depend on the column and the object type.
        /// </summary>
        void _list_CellEditStarting(object sender, CellEditEventArgs e)
        {
            _cell_value_validated = false;

            if (!BaseListControl.IsEditableColumn(e.Column.Name))
            {
                e.Cancel = true;
                return;
            }

            TreeNode node = (TreeNode)e.ListViewItem.RowObject;

            if (!node.Enabled)
            {
                e.Cancel = true;
                return;
            }

            if (_current_asap2 == null)
            {
                e.Cancel = true;
                return;
            }

            T_CHARACTERISTIC asap2_obj = _current_asap2.Get_AdjustableObject(node.Label);
            if (asap2_obj == null)
            {
                e.Cancel = true;
                return;
            }

            // In the physical column, enumerations get a drop-down list, ASCII objects a text box
            // and all other objects a numeric editor limited to the object's physical limits.
            if (e.Column.Name == BaseListControl.PHYS_COL_NAME)
            {
                if (asap2_obj.Is_Combo())
                {
                    ComboBox combo = new ComboBox();
                    combo.Bounds = e.CellBounds;
                    combo.DropDownStyle = ComboBoxStyle.DropDownList;
                    combo.Items.AddRange(asap2_obj.Combo_Values());
                    // The displayed value, with the separator removed and trimmed, is looked up
                    // among the combo values to preselect the current entry.
                    combo.SelectedIndex = asap2_obj.Combo_Index(node.Value.Replace(Commons.ASAP2_SEPARATOR, "").Trim());

                    e.Control = combo;
                }
                else if (asap2_obj.Is_Type_ASCII)
                {
                    TextBox text = new TextBox();
                    text.Bounds = e.CellBounds;
                    // Starts from the text of the editor control the list supplied, with the
                    // separator removed and trimmed.
                    string value = ((TextBox)e.Control).Text.Replace(Commons.ASAP2_SEPARATOR, "").Trim();
                    text.Text = value;
                    e.Control = text;
                }
                else
                {
                    NumericUpDown num_upd = new NumericUpDown();
                    num_upd.Bounds = e.CellBounds;

                    num_upd.Minimum = asap2_obj.Get_LowerLimit();
                    num_upd.Maximum = asap2_obj.Get_UpperLimit();
                    num_upd.Hexadecimal = false;

                    decimal num_value;
                    // If parsing fails num_value stays 0, which the clamping below then moves into
                    // range; for limits 10 to 100 the editor starts at 10.
                    decimal.TryParse(node.Value.Replace(Commons.ASAP2_SEPARATOR, "").Trim(), out num_value);
                    // Clamping is needed because NumericUpDown throws ArgumentOutOfRangeException
                    // when Value is set outside Minimum and Maximum.
                    if (num_value < num_upd.Minimum)
                    {
                        num_upd.Value = num_upd.Minimum;
                    }
                    else
                    if (num_value > num_upd.Maximum)
                    {
                        num_upd.Value = num_upd.Maximum;
                    }
                    else
                    {
                        num_upd.Value = num_value;
                    }

                    // The number of decimals shown follows the object's format string.
                    num_upd.DecimalPlaces = (int)ASAP2Lib.Common.GetDecimalPlaces(asap2_obj.Get_FormatString());
                    // Selecting the whole text lets typing replace the current value.
                    num_upd.Select(0, num_upd.Text.Length);

                    e.Control = num_upd;
                }
            }
            else
            {
                // The integer and hex columns have no editor for ASCII objects.
                if (asap2_obj.Is_Type_ASCII)
                {
                    // not supported
                    e.Cancel = true;
                    return;
                }

                NumericUpDown num_upd = new NumericUpDown();
                num_upd.Bounds = e.CellBounds;

                // Enumeration limits are used as they are; for other objects the physical limits
                // are converted into raw integer limits.
                if (asap2_obj.Is_Combo())
                {
                    num_upd.Minimum = asap2_obj.Get_LowerLimit();
                    num_upd.Maximum = asap2_obj.Get_UpperLimit();
                }
                else
                {
                    num_upd.Minimum = asap2_obj.PHYS_to_INT_Value(asap2_obj.Get_LowerLimit().ToString());
                    num_upd.Maximum = asap2_obj.PHYS_to_INT_Value(asap2_obj.Get_UpperLimit().ToString());
                }

                // The same numeric editor serves both raw columns; only the hex column shows
                // hexadecimal digits.
                num_upd.Hexadecimal = e.Column.Name == BaseListControl.HEX_COL_NAME;

                decimal num_value;
                // The raw value is parsed and clamped like the physical value; a failed parse
                // starts from 0 before clamping.
                decimal.TryParse(node.IntValue, out num_value);
                if (num_value < num_upd.Minimum)
                {
                    num_upd.Value = num_upd.Minimum;
                }
                else
                if (num_value > num_upd.Maximum)
                {
                    num_upd.Value = num_upd.Maximum;
                }
                else
                {
                    num_upd.Value = num_value;
                }
                num_upd.DecimalPlaces = 0;
                num_upd.Select(0, num_upd.Text.Length);

                e.Control = num_upd;
            }
            // Only reached once an editor control has been set up, so the flag marks a real edit
            // in progress.
            _modified_cell_value = true;
        }

        void _list_CellEditValidating(object sender, CellEditEventArgs e)
        {
            _cell_value_validated = true;
        }


        /// <summary>
        /// Applies a validated edit to the node and the write queues, then cancels the list's own
        /// write-back and clears the edit flag.
        /// </summary>
        void _list_CellEditFinishing(object sender, CellEditEventArgs e)
        {
            if (!BaseListControl.IsEditableColumn(e.Column.Name))
            {
                return;
            }

            // Without a preceding CellEditValidating the edited value is dropped and only the row
            // is refreshed.
            if (_cell_value_validated)
            {
                TreeNode node = (TreeNode)e.ListViewItem.RowObject;
                T_CHARACTERISTIC asap2_obj = _current_asap2.Get_AdjustableObject(node.Label);

                string value = "";
                switch (e.Column.Name)
                {
                    case BaseListControl.PHYS_COL_NAME:
                        // The physical column's text comes from whichever editor was created:
                        // combo, text box or numeric editor.
                        value = BaseListControl.GetItemControlText(e);
                        break;
                    case BaseListControl.INT_COL_NAME:
                    case BaseListControl.HEX_COL_NAME:
                        decimal num_value = ((NumericUpDown)e.Control).Value;
                        // Raw integer and hex edits are converted back to physical text through
                        // the object; the decimal is truncated to long first.
                        value = asap2_obj.INT_Value_to_PHYS((long)num_value);
                        break;
                }
                // An empty value means nothing is stored or queued.
                if (value != "")
                {
                    // The modification suffix marks the node as changed but not yet written.
                    node.Value = value + Commons.MOD_SUFFIX;

                    // ASCII objects are queued as map vector writes, all others as adjustable
                    // writes by label.
                    if (asap2_obj.Is_Type_ASCII)
                    {
                        MapVectorsToWrite.Add(MapVectorToWrite.BuildWriteItem(asap2_obj.O_ASCII, value));
                    }
                    else
                    {
                        AdjustablesToWrite.Add(new AdjustableToWrite(node.Label, value));
                    }
                }
            }
            ((ObjectListView)sender).RefreshItem(e.ListViewItem);
            // Cancelling keeps the list from writing the editor value into the model itself, since
            // node.Value was already set above and the row refreshed.
            e.Cancel = true;
            // Ends the edit state so RefreshData and the Delete and Enter keys work normally
            // again.
            _modified_cell_value = false;
        }
        #endregion

        #region Functions
        /// <summary>
        /// Opens a font dialog preset with the stored relative font converted for the current
        /// container width; on OK the new font is stored in relative form, applied to the list and
        /// the list rebuilt, while Cancel changes nothing.
        /// </summary>
        protected override void _menu_main__font_Click(object sender, EventArgs e)
        {
            FontDialog font_dlg = new FontDialog();
            font_dlg.Font = FormConfigBase.GetControlFont(((FormConfigParameter)Config).ListFont, (double)Config.ContainerWidth);

            if (font_dlg.ShowDialog() != DialogResult.OK)
            {
                return;
            }
            ((FormConfigParameter)Config).ListFont.FontValue = FormConfigBase.GetConfigFont(font_dlg.Font, (double)Config.ContainerWidth);
            _list.Font = font_dlg.Font;
            _list.BuildList(true);
            base._menu_main__font_Click(sender, e);
        }

        /// <summary>
        /// Saves the current list state into the config so it can be used to rebuild the list.
        /// </summary>
        public override void CollectConfig()
        {
            ((FormConfigParameter)Config).ListState = GetListState();
        }

        /// <summary>
        /// it needs to be called before the destruction of the form
        /// </summary>
        /// <returns>current state of the list control</returns>
        public override byte[] GetListState()
        {
            return _list.SaveState();
        }
        #endregion

        #region ListView handling methods

        /// <summary>
        /// Adds a node only if it is not a measurement, is a VALUE or ASCII characteristic and is
        /// not yet shown; it goes into Config.Items and the list before the base class is told.
        /// </summary>
        public override void AddNode(TreeNode node)
        {
            if (!node.IsMeasurement)
            {
                T_CHARACTERISTIC asap2_obj = _current_asap2.Get_AdjustableObject(node.Label);
                if (asap2_obj.Is_Type_VALUE || asap2_obj.Is_Type_ASCII)
                {
                    if (!Config.Items.Contains(node))
                    {
                        Config.Items.Add(node);
                        _list.AddObject(node);
                        _list.BuildList(true);
                        base.AddNode(node);
                    }
                }
            }
        }

        #endregion

        #region Access for actions

        /// <summary>
        /// return LIST items
        /// </summary>
        /// <returns></returns>
        public override AdjustableToReadCollection CollectAdjustablesToRead()
        {
            // Only VALUE objects are collected here; ASCII objects go through
            // CollectAdjustableMapVectorsToRead. Labels unknown to the ASAP2 description are
            // skipped, and without a description the collection is empty.
            AdjustableToReadCollection list = new AdjustableToReadCollection();

            if (_current_asap2 != null)
            {
                foreach (TreeNode node in Config.Items)
                {
                    T_CHARACTERISTIC asap2_obj = _current_asap2.Get_AdjustableObject(node.Label);
                    if (asap2_obj != null)
                    {
                        if (asap2_obj.Is_Type_VALUE)
                        {
                            list.Add(new AdjustableToRead(node.Label));
                        }
                    }
                }
            }
            return list;
        }

        /// <summary>
        /// return LIST ASCII items
        /// </summary>
        /// <returns></returns>
        public override MapVectorToReadCollection CollectAdjustableMapVectorsToRead()
        {
            // Counterpart of CollectAdjustablesToRead for ASCII objects, read as map vectors built
            // from the object's O_ASCII.C.
            MapVectorToReadCollection list = new MapVectorToReadCollection();

            if (_current_asap2 != null)
            {
                foreach (TreeNode node in Config.Items)
                {
                    T_CHARACTERISTIC asap2_obj = _current_asap2.Get_AdjustableObject(node.Label);
                    if (asap2_obj != null)
                    {
                        if (asap2_obj.Is_Type_ASCII)
                        {
                            list.Add(MapVectorToRead.BuildItem(asap2_obj.O_ASCII.C));
                        }
                    }
                }
            }
            return list;
        }

        /// <summary>
        /// Builds backup items for every shown VALUE or ASCII object, using the displayed value
        /// with the separator removed and trimmed plus the node's unit.
        /// </summary>
        public override CalibrationItemCollection CollectCalibration2Items()
        {
            CalibrationItemCollection list = new CalibrationItemCollection();

            if (_current_asap2 != null)
            {
                foreach (TreeNode tree_node in Config.Items)
                {
                    T_CHARACTERISTIC adjustable_object = _current_asap2.Get_AdjustableObject(tree_node.Label);
                    if (adjustable_object != null)
                    {
                        if (adjustable_object.Is_Type_VALUE || adjustable_object.Is_Type_ASCII)
                        {
                            string node_value = tree_node.Value.Replace(Commons.ASAP2_SEPARATOR, "").Trim();
                            if (adjustable_object.Is_Type_ASCII)
                            {
                                // ascii strings should not have trailing null characters
                                node_value = node_value.TrimEnd('\0');
                            }
                            list.Add(new CalibrationItem(tree_node.Label, node_value, tree_node.Unit));
                        }
                    }
                }
            }
            return list;
        }

        /// <summary>
        /// Update a visible ASAP2 object based on a backup
        /// identify node based on name field of the backup
        /// </summary>
        /// <param name="calibration_item"></param>
        /// <param name="add_mod_suffix">true: add Commons.MOD_SUFFIX, false: add Commons.RES_SUFFIX</param>
        public override void RestoreCalibration2Item(CalibrationItem calibration_item, bool add_mod_suffix)
        {
            // Every node whose label matches the backup name is updated; only the first physical
            // value of the backup is used.
            foreach (TreeNode node in Config.Items)
            {
                if (node.Label == calibration_item.Name)
                {
                    T_CHARACTERISTIC adjustable_object = _current_asap2.Get_AdjustableObject(node.Label);
                    if (adjustable_object != null)
                    {
                        if (adjustable_object.Is_Type_ASCII)
                        {
                            // An ASCII value gets the modification or restore suffix as chosen by
                            // add_mod_suffix and is always queued as a map vector write.
                            string value = calibration_item.PhysValues[0].Trim();
                            if (add_mod_suffix)
                            {
                                node.Value = value + Commons.MOD_SUFFIX;
                            }
                            else
                            {
                                node.Value = value + Commons.RES_SUFFIX;
                            }
                            MapVectorsToWrite.Add(MapVectorToWrite.BuildWriteItem(adjustable_object.O_ASCII, value));
                        }
                        else
                        if (adjustable_object.Is_Type_VALUE)
                        {
                            // A VALUE object lets the node update its own displayed value; the
                            // separator is passed only in the modified case, and the returned text
                            // is queued as an adjustable write.
                            string value = node.UpdateAdjustableValue(adjustable_object,
                                calibration_item.PhysValues[0],
                                add_mod_suffix ? Commons.ASAP2_SEPARATOR : "");
                            AdjustablesToWrite.Add(new AdjustableToWrite(node.Label, value), true);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Collects the displayed values of all non-ASCII objects as writes; Replace removes every
        /// occurrence of the modification suffix, not only the trailing one tested by EndsWith.
        /// </summary>
        public override AdjustableToWriteCollection ConvertValuesToAdjustablesToWrite()
        {
            AdjustableToWriteCollection list = new AdjustableToWriteCollection();
            if (_current_asap2 != null)
            {
                foreach (TreeNode tree_node in Config.Items)
                {
                    T_CHARACTERISTIC adjustable_object = _current_asap2.Get_AdjustableObject(tree_node.Label);
                    if (adjustable_object != null)
                    {
                        string value = tree_node.Value;
                        if (value.EndsWith(Commons.MOD_SUFFIX))
                        {
                            value = value.Replace(Commons.MOD_SUFFIX, "");
                        }

                        if (!adjustable_object.Is_Type_ASCII)
                        {
                            list.Add(new AdjustableToWrite(tree_node.Label, value));
                        }
                    }
                }
            }
            return list;
        }

        /// <summary>
        /// Same as ConvertValuesToAdjustablesToWrite but for ASCII objects only, built as map
        /// vector writes.
        /// </summary>
        public override MapVectorToWriteCollection ConvertValuesToMapVectorsToWrite()
        {
            MapVectorToWriteCollection list = new MapVectorToWriteCollection();
            if (_current_asap2 != null)
            {
                foreach (TreeNode tree_node in Config.Items)
                {
                    T_CHARACTERISTIC adjustable_object = _current_asap2.Get_AdjustableObject(tree_node.Label);
                    if (adjustable_object != null)
                    {
                        string value = tree_node.Value;
                        if (value.EndsWith(Commons.MOD_SUFFIX))
                        {
                            value = value.Replace(Commons.MOD_SUFFIX, "");
                        }

                        if (adjustable_object.Is_Type_ASCII)
                        {
                            list.Add(MapVectorToWrite.BuildWriteItem(adjustable_object.O_ASCII, value));
                        }
                    }
                }
            }
            return list;
        }

        /// <summary>
        /// Applies a read result to every node whose label matches the section name, for VALUE
        /// sections only; when add_to_write_list is true the separator is passed and the updated
        /// value is also queued for writing.
        /// </summary>
        public override void UpdateAdjustableReadValue(AdjustableRead item, bool add_to_write_list)
        {
            foreach (TreeNode node in Config.Items)
            {
                if (node.Label == item.Section.P_Name)
                {
                    if (item.Section.Is_Type_VALUE)
                    {
                        string value = node.UpdateAdjustableValue(item.Section, item.Values,
                            add_to_write_list ? Commons.ASAP2_SEPARATOR : "");

                        if (add_to_write_list)
                        {
                            AdjustablesToWrite.Add(new AdjustableToWrite(node.Label, value));
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Converts the read bytes to a string and shows it on every matching node; phys_values is
        /// replaced by a one-element array holding that string and stays untouched when no node
        /// matches.
        /// </summary>
        public override void UpdateMapVectorReadValue(MapVectorRead item, bool add_to_write_list, ref string[] phys_values)
        {
            foreach (TreeNode node in Config.Items)
            {
                if (node.Label == item.Name)
                {
                    string value = CommonLib.Utils.Convert.GetString(item.Values);
                    phys_values = new string[1];
                    phys_values[0] = value;
                    if (add_to_write_list)
                    {
                        node.Value = value + Commons.MOD_SUFFIX;
                        T_CHARACTERISTIC asap2_obj = _current_asap2.Get_AdjustableObject(node.Label);
                        MapVectorsToWrite.Add(MapVectorToWrite.BuildWriteItem(asap2_obj.O_ASCII, value));
                    }
                    else
                    {
                        node.Value = value;
                    }
                }
            }
        }

        /// <summary>
        /// For each node named by dep_item, unless vis_only, a non-empty LoadValue on a non-ASCII
        /// VALUE object is shown as modified and queued; visibility and enabled state are always
        /// applied, and the list is rebuilt even if no node matched.
        /// </summary>
        public override void AdjustDep(DepItem dep_item, bool vis_only = false)
        {
            foreach (TreeNode node in Config.Items)
            {
                if (dep_item.Name == node.Label)
                {
                    if (!vis_only)
                    {
                        if (dep_item.LoadValue != "")
                        {
                            T_CHARACTERISTIC asap2_obj = _current_asap2.Get_AdjustableObject(node.Label);
                            if (asap2_obj != null)
                            {
                                if (!asap2_obj.Is_Type_ASCII && asap2_obj.Is_Type_VALUE)
                                {
                                    string value = dep_item.LoadValue;
                                    node.Value = value + Commons.MOD_SUFFIX;
                                    AdjustablesToWrite.Add(new AdjustableToWrite(node.Label, value));
                                }
                            }
                        }
                    }
                    node.Visible = dep_item.Visible;
                    node.Enabled = dep_item.Enabled;
                    ListSetObjectStatus(node, dep_item.Enabled);
                }
            }
            RebuildList();
        }

        /// <summary>
        /// When called off the UI thread, the same call is repeated on the list's thread through
        /// Invoke and this call returns.
        /// </summary>
        public void ListSetObjectStatus(TreeNode node, bool enabled)
        {
            if (_list.InvokeRequired)
            {
                this._list.Invoke(new Action(() => ListSetObjectStatus(node, enabled)));
                return;
            }
            if (enabled)
            {
                _list.EnableObject(node);
            }
            else
            {
                _list.DisableObject(node);
            }
        }

        /// <summary>
        /// A rebuild during a cell edit is skipped so the open editor is not disturbed.
        /// </summary>
        public override void RefreshData()
        {
            if (!_modified_cell_value)
            {
                _list.BuildList(true);
            }
        }

        #endregion

        #region ListView window

        /// <summary>
        /// Only visible nodes are added to the list; hidden nodes stay in Config.Items and reappear
        /// once AdjustDep makes them visible.
        /// </summary>
        public override void RebuildList()
        {
            _list.ClearObjects();
            _list.AddVisibleObjects(Config.Items);
            _list.BuildList(true);
        }

        /// <summary>
        /// Returns true when the key was consumed by this form, false to let normal processing
        /// continue.
        /// </summary>
        public override bool HandleCmdKey(ref Message msg, Keys key)
        {
            switch (key)
            {
                case Keys.Delete:
                    // During a cell edit Delete belongs to the editor control.
                    if (_modified_cell_value)
                    {
                        return false;
                    }
                    // In a release version Delete is consumed without doing anything.
                    if (_ignore_close_query)
                    {
                        return true;
                    }
                    if (_list.SelectedObjects.Count == 0)
                    {
                        return true;
                    }

                    // After a Yes answer the selected nodes are removed from the config by label,
                    // each is passed to RemoveNode, and the list is rebuilt.
                    if (MessageBox.Show(Commons.MSG_CONFIRM_DELETE,
                        Commons.MSGTTL_CONFIRM_DELETE, MessageBoxButtons.YesNo,
                        MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) == DialogResult.Yes)
                    {
                        Config.Items.RemoveRangeByLabel(_list.SelectedObjects);

                        foreach (TreeNode node in _list.SelectedObjects)
                        {
                            RemoveNode(node);
                        }
                        RebuildList();
                    }
                    return true;

                case Keys.Enter:
                    if (_modified_cell_value)
                    {
                        return false;
                    }

                    // Enter starts an edit only in edit mode, on column 1 of the first selected
                    // node; the loop returns on its first pass, and with no selection the key
                    // falls through unhandled.
                    if (!_list.EditMode)
                    {
                        return false;
                    }

                    foreach (TreeNode node in _list.SelectedObjects)
                    {
                        _list.StartCellEdit(_list.ModelToItem(node), 1);
                        return true;
                    }
                    break;
            }

            return false;
        }
        #endregion
    }
}
