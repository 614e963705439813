/*
 * Shows a configurable list of measurement nodes in an ObjectListView-based DataControl and lets
 * the user reorder them, add them by drag and drop, delete them and edit their values. The
 * constructor clones the supplied config, so the form owns its own copy of items, list font,
 * column widths and saved list state. Cell editing runs in three steps: CellEditStarting builds an
 * editor and sets _edit_start, CellEditValidating sets _cell_valid, and CellEditFinishing writes
 * the new value into the node and queues it in MeasurementsToWrite. Values read from the device
 * are pushed into the nodes, and RefreshData redraws the list only while no edit is open. The
 * _ignore_changes flag stops column width events raised by code from overwriting the
 * container-relative widths stored in the config.
 */
#region

using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using ASAP2Lib;
using static ASAP2Lib.ASAP2_SectionsForm;
using ASAP2Lib.Sections;
using BrightIdeasSoftware;
using CommonLib;
using M48Lib.Communication.Data;
using MyApp.Actions;
using MyApp.BaseForm.Controls;
using MyApp.FormConfig;
using MyApp.Interfaces;
using MyApp.MeasurementValue;
using DataControl = MyApp.BaseForm.Controls.DataControl;
using TreeNode = ASAP2Lib.ASAP2_SectionsForm.TreeNode;

#endregion

namespace MyApp.BaseForm
{
    public class DataForm : BaseForm

    {
        /// <summary>
        /// Hooks the list events and then loads font and column widths by one of two paths. When
        /// ListUpgradeValue is 0, the current control font and widths are converted into
        /// container-relative config values. Otherwise the stored config values are scaled to
        /// ContainerWidth. Setting the flag to 1 afterwards makes every later load take the second
        /// path.
        /// </summary>
        public DataForm(ASAP2 p_current_asap2, int send_to_page_max_value, IFormConfig config) : base(p_current_asap2,
            send_to_page_max_value)
        {
            // The casts need config to be a FormConfigData at runtime; any other type throws
            // InvalidCastException.
            Config = (IFormConfig) (FormConfigData) ((ICloneable) config).Clone();
            UpdateFormTitleAndCommonProperties();

            // Setting widths below raises ColumnWidthChanged; the flag stops those events from
            // rewriting ColumnsWidth while construction is still running.
            _ignore_changes = true;
  
            // These are the bytes that CollectConfig stored from child_list.SaveState; DataControl
            // uses them to restore the list layout.
            byte[] saveState = ((FormConfigData) Config).ListState;
            child_list = new DataControl(Config.Items, saveState);
            child_list.CellEditStarting += ChildList_CellEditStarting;
            child_list.CellEditFinishing += ChildList_CellEditFinishing;
            child_list.CellEditValidating += ChildList_CellEditValidating;

            child_list.ColumnWidthChanged += ChildList_ColumnWidthChanged;
            child_list.ColumnReordered += ChildList_ColumnReordered;
            child_list.ColumnWidthChanging += ChildList_ColumnWidthChanging;

            child_list.ModelCanDrop += ChildList_ModelCanDrop;
            child_list.ModelDropped += ChildList_ModelDropped;

            child_list.FormatCell += ChildList_FormatCell;
            child_list.HyperlinkClicked += ChildList_HyperlinkClicked;

            // The list is built before AllColumns is read, so the widths taken in the legacy
            // branch come from real columns.
            child_list.BuildList(true);
            if (((FormConfigData) Config).ListUpgradeValue == 0)
            {

#pragma warning disable 612
                child_list.Font = ((FormConfigData) Config).ListFont.FontValue;
                ((FormConfigData) Config).ListFont = FormConfigBase.GetConfigFont(child_list.Font,
                    Config.ContainerWidth);

                // One entry is kept per column, in AllColumns order; the else branch and
                // ScaleContent later read ColumnsWidth by that same position.
                List<double> all_columns_width = new List<double>();
                foreach (ColumnHeader column in child_list.AllColumns)
                {
                    all_columns_width.Add(FormConfigBase.GetConfigCoord(column.Width, Config.ContainerWidth));
                    #pragma warning restore 612
                }
#pragma warning disable 612, 618
                ((FormConfigData) Config).ColumnsWidth = all_columns_width;
#pragma warning restore 612, 618
            }
            else
            {
                child_list.Font = FormConfigBase.GetControlFont((Font)((FormConfigData)Config).ListFont, Config.ContainerWidth);
                
                // ColumnsWidth needs at least as many entries as AllColumns has columns, or the
                // indexing throws.
                int pos = 0;
                foreach (OLVColumn column in child_list.AllColumns)
                {
                    column.Width = FormConfigBase.RoundControlCoord(((FormConfigData) Config).ColumnsWidth[pos], Config.ContainerWidth);
                    pos += 1;
                }
            }

            ((FormConfigData) Config).ListUpgradeValue = 1;
            

            panelBase.Controls.Add(child_list);
            _menu_main__font_Enable();
            _menu_main__edit_mode_Enable();
            // From here on, width changes made by the user are written back into the config.
            _ignore_changes = false;
        }

        private DataControl child_list;
        /// <summary>
        /// Set by CellEditStarting and cleared by CellEditFinishing; while it is true, RefreshData
        /// skips rebuilds, Delete passes through and F2 does nothing.
        /// </summary>
        private bool _edit_start = false;
        /// <summary>
        /// Set by CreateReleaseVersion; it makes the Delete key a no-op.
        /// </summary>
        private bool _release_version = false;
        private bool _ignore_changes = false;
        public const int DEFAULT_WIDTH = 600;
        /// <summary>
        /// Reset when an edit starts and set by CellEditValidating; CellEditFinishing applies a
        /// value only when it is true.
        /// </summary>
        private bool _cell_valid = false;
        /// <summary>
        /// Example: row height 20, 5 items, title 25, border 2 and header 48 give 100 + 25 + 4 + 48
        /// + 1 = 178.
        /// </summary>
        public override Int32 GetEstimatedHeight()
        {
            return child_list.GetRowHeight()*((FormConfigData) Config).Items.Count() + GetTitleHeight() +
                   GetBorderSize()*2 + GetHeaderHeight() + 1;
        }

        /// <summary>
        /// Fixed header allowance, also used by GetEstimatedHeight.
        /// </summary>
        public override int GetHeaderHeight()
        {
            return (48);
        }

        public override int GetRowHeight()
        {
            return child_list.GetRowHeight();
        }

        public override Size GetDefaultSize()
        {
            return new Size(49, 30);
        }


        /// <summary>
        /// Rescales the font and every column width from the container-relative config values to
        /// the new panel width. _ignore_changes keeps the resulting width events from writing the
        /// scaled pixels back into ColumnsWidth.
        /// </summary>
        public override void ScaleContent(Int32 panel_width)
        {
            Font new_font = FormConfigBase.GetControlFont((Font)((FormConfigData)Config).ListFont, (Double)panel_width);
            child_list.Font = new_font;
            _ignore_changes = true;

            Int32 pos = 0;
            foreach (OLVColumn column in child_list.AllColumns)
            {
                column.Width = FormConfigBase.RoundControlCoord(((FormConfigData) Config).ColumnsWidth[pos], panel_width);
                pos += 1;
            }

            _ignore_changes = false;
        }

        /// <summary>
        /// A full rebuild makes each row render again with the current translator.
        /// </summary>
        public override void UpdateTranslations()
        {
            RebuildList();
        }

        /// <summary>
        /// Besides turning off drag and drop, the flag set here makes the Delete key ignore
        /// deletions.
        /// </summary>
        public override void CreateReleaseVersion()
        {
            child_list.DisableDragDrop();
            _release_version = true;
            base.CreateReleaseVersion();
        }


        /// <summary>
        /// Only comment cells get a Url (see FormatCell), so a click opens help for that row's
        /// label.
        /// </summary>
        private void ChildList_HyperlinkClicked(Object sender, HyperlinkClickedEventArgs e)
        {
            TreeNode node = (TreeNode) e.Model;
            base.OpenHelpItem(node.Label);
        }

        /// <summary>
        /// Physical-value cells turn red when IsOutDisplayRange is true and black otherwise; combo
        /// rows keep their current colour. Comment cells become an underlined link only when the
        /// translator returns a non-empty comment. With no translator, the comment is null and the
        /// plain list font is used.
        /// </summary>
        private void ChildList_FormatCell(Object sender, FormatCellEventArgs e)
        {
            if (e.ColumnIndex == child_list.PhysicalColumnIndex())
            {
                TreeNode node = (TreeNode) e.Model;
                if (node.IsCombo)
                {
                    return;
                }

                if (node.IsOutDisplayRange())
                {
                    e.SubItem.ForeColor = Color.Red;
                }
                else
                {
                    e.SubItem.ForeColor = Color.Black;
                }
            }
            else if (e.ColumnIndex == child_list.CommentColumnIndex())
            {
                string label = ((TreeNode) e.Model).Label;
                string comment = _translator?.GetCOM(label);
                if (!String.IsNullOrEmpty(comment))
                {
                    e.SubItem.Url = Commons.DESIRED_HELP_PAGE;
                    // A new underlined Font is created each time a matching cell is formatted.
                    e.SubItem.Font = new Font(child_list.Font.FontFamily, child_list.Font.SizeInPoints,
                        FontStyle.Underline);
                }
                else
                {
                    e.SubItem.Font = child_list.Font;
                }
            }
        }

        /// <summary>
        /// Checks every dragged node, and the first failing node rejects the whole drop with a
        /// message. Empty data, a node with children, a non-measurement node, or a node already in
        /// Items dragged from another list all fail. Dragging existing items within this list
        /// passes, so reordering works.
        /// </summary>
        private void ChildList_ModelCanDrop(object sender, ModelDropEventArgs e)
        {
            TreeNodes nodes = ModelDropEventArgsToASAP2TreeNodes(e);
            if (nodes == null)
            {
                e.Effect = DragDropEffects.None;
                e.InfoMessage = Commons.MSG_DND_NO_OBJECT;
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

                if (!node.IsMeasurement)
                {
                    e.Effect = DragDropEffects.None;
                    e.InfoMessage =
                        Commons.MSG_INVALID_ASAP2_OBJECT_TYPE;
                    e.Handled = true;
                    return;
                }

                if ((Config.Items.Contains(node)) &&
                    !(e.SourceListView.Equals(sender)))
                {
                    e.Effect = DragDropEffects.None;
                    e.InfoMessage = Commons.MSG_ALREADY_SHOWN;
                    e.Handled = true;
                    return;
                }
            }

            // Move is allowed only when every node passed the checks.
            e.Effect = DragDropEffects.Move;
            e.InfoMessage = "";
        }

        /// <summary>
        /// A drop from this same list reorders Items; a drop from another source inserts new
        /// measurement nodes.
        /// </summary>
        private void ChildList_ModelDropped(object sender, ModelDropEventArgs e)
        {
            Boolean is_from_same_list = e.SourceListView.Equals(sender);
            if (is_from_same_list)
            {
                // Example: Items [A,B,C,D], with A and B dropped below C (index 2). The position
                // becomes 3, and A and B both sit before it, so ajust is 2. After removal the list
                // is [C,D], insertion happens at 1, and the result is [C,A,B,D].
                Int32 pos_to_insert = e.DropTargetIndex;
                switch (e.DropTargetLocation)
                {
                    case DropTargetLocation.BelowItem:
                        ++pos_to_insert;
                        break;
                }

                // Counts dragged items that sit before the target, because removing them shifts
                // the target index left by that many.
                Int32 ajust = 0;
                TreeNodes drag_nodes = ModelDropEventArgsToASAP2TreeNodes(e);
                foreach (TreeNode node in drag_nodes)
                {
                    if (Config.Items.IndexOf(node.Label) < pos_to_insert)
                    {
                        ajust++;
                    }
                }

                Config.Items.RemoveRangeByLabel(drag_nodes);
                pos_to_insert -= ajust;

                // A position outside the shortened list falls back to appending at the end.
                if (pos_to_insert < 0 || pos_to_insert > Config.Items.Count)
                {
                    Config.Items.AddRange(drag_nodes);
                }
                else
                {
                    Config.Items.InsertRange(pos_to_insert, drag_nodes);
                }

                RebuildList();
                // A reorder calls ModifyAspect as column changes do; drops from another list do
                // not.
                ModifyAspect();
            }
            else
            {
                // A target index of -1 appends. Otherwise each added node goes at the next
                // position, so the dragged order is kept.
                Int32 pos_to_insert = e.DropTargetIndex;
                Boolean changed = false;

                TreeNodes drag_nodes = ModelDropEventArgsToASAP2TreeNodes(e);
                foreach (TreeNode node in drag_nodes)
                {
                    if (node.IsMeasurement)
                    {
                        // Nodes already shown are skipped, so a drop never creates duplicates.
                        if (Config.Items.Contains(node))
                        {
                            continue;
                        }

                        changed = true;
                        if (pos_to_insert == -1)
                        {
                            Config.Items.Add(node);
                        }
                        else
                        {
                            Config.Items.Insert(pos_to_insert++, node);
                        }

                        base.AddNode(node);
                    }
                }

                // The list is rebuilt only if at least one node was actually added.
                if (changed)
                {
                    RebuildList();
                }
            }

            e.Handled = true;
            e.RefreshObjects();
        }

        private void ChildList_ColumnWidthChanging(Object sender, ColumnWidthChangingEventArgs e)
        {
            ModifyAspect();
        }

        private void ChildList_ColumnReordered(Object sender, ColumnReorderedEventArgs e)
        {
            ModifyAspect();
        }

        /// <summary>
        /// Recomputes and stores every column width, not only the changed one, as
        /// container-relative values. It is skipped while code is setting widths.
        /// </summary>
        private void ChildList_ColumnWidthChanged(object sender, ColumnWidthChangedEventArgs e)
        {
            if (_ignore_changes)
            {
                return;
            }

            List<Double> all_columns_width = new List<Double>();
            foreach (OLVColumn column in child_list.AllColumns)
            {
                all_columns_width.Add(FormConfigBase.GetConfigCoord(column.Width, Config.ContainerWidth));
            }

            ((FormConfigData) Config).ColumnsWidth = all_columns_width;
        }


        /// <summary>
        /// Chooses an editor for the cell. It cancels for a non-editable column, a disabled node,
        /// or a label without a measurement object. The physical column gets a drop-down for combo
        /// measurements, or otherwise a NumericUpDown bounded by the physical limits with decimals
        /// from the format string. The int and hex columns get a whole-number NumericUpDown in raw
        /// units.
        /// </summary>
        [SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity")]
        void ChildList_CellEditStarting(Object sender, CellEditEventArgs e)
        {
            _cell_valid = false;
            Boolean is_editable = DataControl.IsEditableColumn(e.Column.Name);
            if (!is_editable)
            {
                e.Cancel = true;
                return;
            }

            TreeNode node = (TreeNode) e.ListViewItem.RowObject;
            if (!node.Enabled)
            {
                e.Cancel = true;
                return;
            }

            T_MEASUREMENT meas_class = _current_asap2.Get_MeasurementObject(node.Label);
            if (meas_class == null)
            {
                e.Cancel = true;
                return;
            }

            if (e.Column.Name == BaseListControl.PHYS_COL_NAME)
            {
                if (meas_class.Is_Combo())
                {
                    ComboBox cb = new ComboBox();
                    cb.Bounds = e.CellBounds;
                    cb.DropDownStyle = ComboBoxStyle.DropDownList;
                    cb.Items.AddRange(meas_class.Combo_Values());

                    // The separator is stripped and the text trimmed before the combo lookup.
                    cb.SelectedIndex = meas_class.Combo_Index(node.Value.Replace(Commons.ASAP2_SEPARATOR, "").Trim());

                    e.Control = cb;
                }
                else
                {
                    NumericUpDown value_editor2 = new NumericUpDown();
                    value_editor2.Bounds = e.CellBounds;
                    value_editor2.Minimum = meas_class.Get_LowerLimit();
                    value_editor2.Maximum = meas_class.Get_UpperLimit();
                    value_editor2.Hexadecimal = false;
                    // If parsing fails, v stays 0. Clamping is needed because NumericUpDown throws
                    // when Value is set outside Minimum and Maximum; for example, with limits
                    // 0..100, a parsed 150 becomes 100.
                    decimal v = 0;
                    decimal.TryParse(node.Value.Replace(Commons.ASAP2_SEPARATOR, "").Trim(), out v);
                    if (v < value_editor2.Minimum)
                    {
                        value_editor2.Value = value_editor2.Minimum;
                    }
                    else if (v > value_editor2.Maximum)
                    {
                        value_editor2.Value = value_editor2.Maximum;
                    }
                    else
                    {
                        value_editor2.Value = v;
                    }

                    value_editor2.DecimalPlaces = (Int32) Common.GetDecimalPlaces(meas_class.Get_FormatString());
                    value_editor2.Select(0, value_editor2.Text.Length);
                    e.Control = value_editor2;
                }
            }
            else
            {
                NumericUpDown value_editor = new NumericUpDown();
                value_editor.Bounds = e.CellBounds;
                // For combo measurements the limits are used as raw values directly; otherwise the
                // physical limits are converted through PHYS_to_INT_Value.
                if (meas_class.Is_Combo())
                {
                    value_editor.Minimum = meas_class.Get_LowerLimit();
                    value_editor.Maximum = meas_class.Get_UpperLimit();
                }
                else
                {
                    value_editor.Minimum = meas_class.PHYS_to_INT_Value(meas_class.Get_LowerLimit().ToString());
                    value_editor.Maximum = meas_class.PHYS_to_INT_Value(meas_class.Get_UpperLimit().ToString());
                }

                // Only the hex column shows the raw value in hexadecimal; the int column uses the
                // same editor in decimal.
                value_editor.Hexadecimal = e.Column.Name == BaseListControl.HEX_COL_NAME;
                decimal v;
                decimal.TryParse(node.IntValue, out v);
                if (v < value_editor.Minimum)
                {
                    value_editor.Value = value_editor.Minimum;
                }
                else if (v > value_editor.Maximum)
                {
                    value_editor.Value = value_editor.Maximum;
                }
                else
                {
                    value_editor.Value = v;
                }

                value_editor.DecimalPlaces = 0;
                value_editor.Select(0, value_editor.Text.Length);
                e.Control = value_editor;
            }

            _edit_start = true;
        }

        /// <summary>
        /// Only sets the flag; CellEditFinishing decides what to do with the value.
        /// </summary>
        private void ChildList_CellEditValidating(Object sender, CellEditEventArgs e)
        {
            _cell_valid = true;
        }

        /// <summary>
        /// On a validated edit, the physical text comes from the editor for the physical column, or
        /// from INT_Value_to_PHYS of the editor value for the int and hex columns. A non-empty
        /// result is shown with MOD_SUFFIX and queued for writing without the suffix.
        /// </summary>
        void ChildList_CellEditFinishing(Object sender, CellEditEventArgs e)
        {
            if (!DataControl.IsEditableColumn(e.Column.Name))
            {
                return;
            }

            if (_cell_valid)
            {
                TreeNode node = (TreeNode) e.ListViewItem.RowObject;

                T_MEASUREMENT meas_class = _current_asap2.Get_MeasurementObject(node.Label);
                String value = "";
                String column_name = e.Column.Name;
                if (column_name == BaseListControl.PHYS_COL_NAME)
                {
                    value = DataControl.GetItemControlText(e);
                }
                else if (column_name == BaseListControl.INT_COL_NAME ||
                         column_name == BaseListControl.HEX_COL_NAME)
                {
                    Decimal used_value = ((NumericUpDown) e.Control).Value;
                    // The cast to Int64 drops any fraction; these editors use 0 decimal places, so
                    // the value is whole.
                    value = meas_class.INT_Value_to_PHYS((Int64) used_value);
                }

                if (value != "")
                {
                    node.Value = value + Commons.MOD_SUFFIX;
                    base.MeasurementsToWrite.Add(new MeasurementToWrite(node.Label, value));
                }
            }

            ((ObjectListView) sender).RefreshItem(e.ListViewItem);
            // Cancelling stops ObjectListView from storing the editor value into the model itself;
            // the node was already updated above.
            e.Cancel = true;
            _edit_start = false;
        }


        /// <summary>
        /// The dialog opens with the config font scaled to the current width. On OK, the config
        /// keeps the container-relative font while the list gets the chosen font directly. The base
        /// handler runs whether or not OK was pressed.
        /// </summary>
        protected override void _menu_main__font_Click(Object sender, EventArgs e)
        {
            FontDialog dialog = new FontDialog();
            dialog.Font = FormConfigBase.GetControlFont((Font)((FormConfigData)Config).ListFont, 
                Config.ContainerWidth);

            if (dialog.ShowDialog() == DialogResult.OK)
            {
                ((FormConfigData)Config).ListFont.FontValue = FormConfigBase.GetConfigFont(dialog.Font, Config.ContainerWidth);
                child_list.Font = dialog.Font;
                child_list.BuildList(true);
            }

            base._menu_main__font_Click(sender, e);
        }
        /// <summary>
        /// Toggles the menu check and the list EditMode; F2 editing needs EditMode on.
        /// </summary>
        protected override void _menu_main__edit_mode_Click(Object sender, EventArgs e)
        {
            ToolStripMenuItem item = (ToolStripMenuItem) sender;
            item.Checked = !item.Checked;
            child_list.EditMode = item.Checked;
        }


        /// <summary>
        /// Stores the list layout bytes that the constructor later hands back to DataControl.
        /// </summary>
        public override void CollectConfig()
        {
            ((FormConfigData)Config).ListState = GetListState();
        }

        public override Byte[] GetListState()
        {
            return child_list.SaveState();
        }

        /// <summary>
        /// Accepts only measurement nodes that are not already in Items; each one is added to Items
        /// and the list and then passed to the base form.
        /// </summary>
        public override void AddNode(TreeNode node)
        {
            if (node.IsMeasurement)
            {
                if (!Config.Items.Contains(node))
                {
                    Config.Items.Add(node);
                    child_list.AddObject(node);
                    child_list.BuildList(true);
                    base.AddNode(node);
                }
            }
        }

        /// <summary>
        /// Updates every measurement node whose label matches the read section name. Nothing is
        /// redrawn here; RefreshData does that.
        /// </summary>
        public override void UpdateMeasurementReadValue(MeasurementRead item)
        {
            foreach (TreeNode node in Config.Items)
            {
                if (!node.IsMeasurement)
                {
                    continue;
                }

                if (node.Label == item.Section.P_Name)
                {
                    node.UpdateMeasurementValue(item.Section, item.Values);
                }
            }
        }

        /// <summary>
        /// Only the first physical value is applied, and a node whose label has no measurement
        /// object is skipped.
        /// </summary>
        public override void RestoreMeasurementValueItem(MeasurementValueItem measurement_value_item)
        {
            foreach (TreeNode node in Config.Items)
            {
                if (!node.IsMeasurement)
                {
                    continue;
                }

                if (node.Label == measurement_value_item.Name)
                {
                    T_MEASUREMENT meas_class = _current_asap2.Get_MeasurementObject(node.Label);
                    if (meas_class == null)
                    {
                        continue;
                    }

                    node.UpdateMeasurementValue(meas_class, measurement_value_item.PhysValues[0]);
                }
            }
        }

        /// <summary>
        /// Copies visibility and enabled state to each matching node. The rebuild that follows adds
        /// only visible objects, so hidden nodes stay in Items but leave the list.
        /// </summary>
        public override void AdjustDep(DepItem dep_item, Boolean vis_only = false)
        {
            foreach (TreeNode node in Config.Items)
            {
                if (dep_item.Name == node.Label)
                {
                    node.Visible = dep_item.Visible;
                    node.Enabled = dep_item.Enabled;
                    ListSetObjectStatus(node, dep_item.Enabled);
                }
            }

            RebuildList();
        }

        public void ListSetObjectStatus(TreeNode node, Boolean enabled)
        {

            // Invoke runs the change on the thread that owns the control when this is called from
            // another thread.
            if (child_list.InvokeRequired)
            {
                child_list.Invoke(new Action(() =>
                {
                    if (enabled)
                        child_list.EnableObject(node);
                    else
                        child_list.DisableObject(node);
                }));
                return;
            }
            else
            {
                if (enabled)
                    child_list.EnableObject(node);
                else
                    child_list.DisableObject(node);
            }
        }

        /// <summary>
        /// Rebuilds are skipped during an edit, so the open editor is not disturbed.
        /// </summary>
        public override void RefreshData()
        {
            if (!_edit_start)
            {
                child_list.BuildList(true);
            }
        }

        /// <summary>
        /// Clears the list and adds back the visible nodes from Items, so the list order always
        /// follows Items.
        /// </summary>
        public override void RebuildList()
        {
            child_list.ClearObjects();
            child_list.AddVisibleObjects(Config.Items);
            child_list.BuildList(true);
        }

        /// <summary>
        /// Returns true when the key is consumed. During an edit, Delete returns false so the
        /// editor receives it. In release mode or with nothing selected, Delete is consumed without
        /// effect; otherwise it asks for confirmation first. F2 starts editing column 1 of the
        /// first selected object only.
        /// </summary>
        public override Boolean HandleCmdKey(ref Message msg, Keys key)
        {
            Keys cmd = key;

            switch (cmd)
            {
                case Keys.Delete:
                    if (_edit_start)
                    {
                        break;
                    }

                    if (_release_version)
                    {
                        return true;
                    }

                    if (child_list.SelectedObjects.Count == 0)
                    {
                        return true;
                    }

                    if (MessageBox.Show(Commons.MSG_CONFIRM_DELETE,
                            "",
                            MessageBoxButtons.YesNo,
                            MessageBoxIcon.Question,
                            MessageBoxDefaultButton.Button1) == DialogResult.No)
                    {
                        return true;
                    }

                    // Selected nodes are removed from Items and the base form before the rebuild,
                    // so they do not reappear.
                    Config.Items.RemoveRangeByLabel(child_list.SelectedObjects);
                    foreach (TreeNode node in child_list.SelectedObjects)
                    {
                        base.RemoveNode(node);
                    }

                    RebuildList();
                    return true;
                case Keys.F2:
                    if (!_edit_start && child_list.EditMode)
                    {
                        foreach (TreeNode node in child_list.SelectedObjects)
                        {
                            child_list.StartCellEdit(child_list.ModelToItem(node), 1);
                            return true;
                        }
                    }

                    break;
            }

            return false;
        }

        /// <summary>
        /// Nothing changes while connected. On disconnect, every measurement node's value is
        /// cleared and the list is rebuilt.
        /// </summary>
        public override void UpdateConnectedStatus(Boolean ecu_connected)
        {
            if (ecu_connected)
            {
                return;
            }

            foreach (TreeNode node in Config.Items)
            {
                if (node.IsMeasurement)
                {
                    node.ClearMeasurement();
                }
            }

            child_list.BuildList(true);
        }
    }
}
