/*
 * Hosts a designable panel on which ASAP2 tree nodes become pairs of a caption label and a data
 * control. Single-value adjustable objects get a check box, combo box or numeric up-down, and
 * single-value measurements get a bordered label. Item geometry, fonts and padding are kept in
 * _panel.CurrentOptions in config units tied to Config.ContainerWidth, converted to control pixels
 * by ApplyConfig, ScaleContent and the option dialogs, and converted back after every edit. A
 * ResizeControl keeps selection, moving and resizing in design mode, and its ResizeBoxMoved event
 * writes control bounds back into the options. Values arrive through the read and restore
 * overrides, which set controls while SkipMod is raised, and leave through AdjustablesToWrite and
 * MapVectorsToWrite when the user edits a control.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using ASAP2Lib;
using ASAP2Lib.Sections;
using MyApp.BaseForm.Controls;
using MyApp.Forms;
using MyApp.Utils;
using MyApp.MeasurementValue;
using MyApp.FormConfig;
using MyApp.Actions;
using M48Lib.Communication.Data;
using MyApp.Calibration2;
using static ASAP2Lib.ASAP2_SectionsForm;
using static CommonLib.Utils;
using TreeNode = ASAP2Lib.ASAP2_SectionsForm.TreeNode;

namespace MyApp.BaseForm
{
    /// <summary>
    /// Panel window that hosts a user-built set of parameter editors and live readouts. It also
    /// filters application messages so the mouse wheel reaches the child control under the cursor.
    /// </summary>
    public class CustomPanelForm : BaseForm, System.Windows.Forms.IMessageFilter
    {
        /// <summary>
        /// Child control that holds every caption and data control. Its CurrentOptions is the
        /// working copy of the options; Config.CurrentCustomPanelOptions is only updated from it in
        /// CollectConfig.
        /// </summary>
        private CustomPanelControl _panel;
        /// <summary>
        /// Finds each item's caption and data controls by label, and holds the selection, the
        /// resize target, design mode and the grid, anchor, padding and margin values pushed by
        /// ApplyConfig.
        /// </summary>
        private ResizeControl _resizer;
        /// <summary>
        /// True from a left mouse down in design mode until the next left mouse up. While it is
        /// true, Paint draws only the rubber-band marker and no selection outlines.
        /// </summary>
        private bool _rectangleSelection;
        /// <summary>
        /// Panel client point where the rubber-band drag began. MouseMove measures the marker from
        /// this point.
        /// </summary>
        private Point _rectangleSelectionStart;
        /// <summary>
        /// Normalized rubber-band rectangle in panel client coordinates. MouseUp tests data control
        /// bounds against it to build the selection.
        /// </summary>
        private Rectangle _rectangleMarker;
        /// <summary>
        /// Raised only while SetComboBoxText rebinds a combo box. Rebinding fires
        /// SelectedIndexChanged, and this flag stops that event from queuing a write.
        /// </summary>
        private bool _comboBoxUpdate;
        /// <summary>
        /// Set by CreateReleaseVersion. Once set, it blocks rectangle selection, the panel and item
        /// option dialogs, deletion by key or menu, the item context menu and drag-drop.
        /// </summary>
        private bool _release;
        private ToolStripMenuItem _customPanelParamsOption;
        /// <summary>
        /// Clone of the panel options in control units that the options window edits.
        /// WindowOptionsChanged reads it, so it depends on an earlier _panel_MouseDoubleClick
        /// having filled it.
        /// </summary>
        private FormConfigCustomPanel.CustomPanelOptions _tempCustomPanelOptions;
        /// <summary>
        /// Index into PanelItems of the item whose caption was last right-clicked. It is -1 when
        /// that label is not found. The send and request paths both read it.
        /// </summary>
        private int _sendToPageMaxValue;

        public override Size GetDefaultSize() => new Size(300, 200);

        /// <summary>
        /// Works on a clone of the given config. The saved options are copied to the panel before
        /// any control exists, the controls are created, and only then does ApplyConfig move them,
        /// because ApplyConfig finds controls through the resizer.
        /// </summary>
        public CustomPanelForm(ASAP2 p_current_asap2, int send_to_page_max_value, FormConfig.IFormConfig config) : base(p_current_asap2, send_to_page_max_value)
        {
            // The clone keeps edits made in this window away from the caller's config object. A
            // config that does not implement ICloneable fails this cast.
            this.Config = (FormConfigCustomPanel)((ICloneable)config).Clone();

            // An empty item list marks a new panel, which gets a placeholder title and no unit
            // text.
            if (this.Config.Items.Count() == 0)
            {
                this.Config.Title = "Custom name";
                this.TitleUnitText = "";
            }

            this._panel = new CustomPanelControl();
            this._panel.Dock = DockStyle.Fill;
            // Fills the panel's working options, including PanelItems, from the saved config. The
            // loop below and ApplyConfig both read these options.
            Reflection.CopyProperties(((FormConfigCustomPanel)(this.Config)).CurrentCustomPanelOptions, this._panel.CurrentOptions, null);

            this.panelBase.Controls.Add(this._panel);
            this._resizer = new ResizeControl(this._panel);
            // The resizer raises this event after it moves or resizes a control. The handler
            // stores the new bounds in config units.
            this._resizer.ResizeBoxMoved += _resizer_ResizeBoxMoved;

            // Each saved node gets its two controls at (0,0). The returned PanelItem is not kept,
            // because ApplyConfig then places every control from the PanelItems copied above,
            // matched by label.
            foreach (TreeNode test_node in this.Config.Items)
            {
                this.Add(test_node, new Point(0, 0));
            }

            // This has to follow the loop, because ApplyConfig needs the controls to be present
            // for GetItemText and GetItemData.
            this.ApplyConfig();

            this.UpdateFormTitleAndCommonProperties();
            this._panel.MouseClick += new MouseEventHandler(_panel_MouseClick);
            this._panel.MouseDown += new MouseEventHandler(_panel_MouseDown);
            this._panel.MouseMove += new MouseEventHandler(_panel_MouseMove);
            this._panel.MouseUp += new MouseEventHandler(_panel_MouseUp);
            this._panel.Paint += new PaintEventHandler(_panel_Paint);
            this._panel.MouseDoubleClick += _panel_MouseDoubleClick;

            // The form now sees every message of the application thread, and PreFilterMessage acts
            // on mouse-wheel messages only.
            Application.AddMessageFilter(this);
        }

        /// <summary>
        /// Opens the panel-wide options window. The menu item also calls this handler, passing a
        /// null MouseEventArgs, and the handler does not read its arguments.
        /// </summary>
        private void _panel_MouseDoubleClick(object sender, MouseEventArgs e)
        {
            if (this._release)
            {
                return;
            }
            // The window edits a clone, so the live options stay as they are until
            // WindowOptionsChanged copies the clone in. CopyOptionsFromForm converts the clone to
            // control units first.
            this._tempCustomPanelOptions = (FormConfigCustomPanel.CustomPanelOptions)this._panel.CurrentOptions.Clone();
            {
                this.CopyOptionsFromForm(this._tempCustomPanelOptions);
            }
            this.HandleWindowOptions<FormConfigCustomPanel.CustomPanelOptions>(this._tempCustomPanelOptions);
        }

        /// <summary>
        /// Draws in this order: the grid in design mode, then either the rubber-band marker or red
        /// outlines around selected items, but never both.
        /// </summary>
        private void _panel_Paint(object sender, PaintEventArgs e)
        {
            if (this._resizer.DesignMode)
            {
                /* Draw grid */
                if (this._resizer.AlignToGrid)
                {
                    using (var pen = new Pen(Brushes.LightGray, 0.5f))
                    {
                        // Number of vertical lines from the clip width. For example, a width of
                        // 300 with GridValue 10 gives 30 lines, at x = 0, 10 and so on up to 290.
                        // GridValue has to be non-zero here because it divides the width.
                        var maxX = e.ClipRectangle.Width / this._resizer.GridValue;
                        for (int x = 0; x < maxX; x += 1)
                        {
                            e.Graphics.DrawLine(pen, x * this._resizer.GridValue, 0, x * this._resizer.GridValue, e.ClipRectangle.Height);
                        }

                        var maxY = e.ClipRectangle.Height / this._resizer.GridValue;
                        for (int y = 0; y < maxY; y += 1)
                        {
                            e.Graphics.DrawLine(pen, 0, y * this._resizer.GridValue, e.ClipRectangle.Width, y * this._resizer.GridValue);
                        }
                    }
                }
            }

            // While a drag is under way, only the focus rectangle is drawn, and the method returns
            // before the selection outlines.
            if (this._rectangleSelection)
            {
                ControlPaint.DrawFocusRectangle(e.Graphics, this._rectangleMarker, Color.Black, Color.Transparent);
                return;
            }

            // Each selected item gets two dashed red rectangles, one for its caption and one for
            // its data control, each inflated by 4 px on every side. Bounds (10,10,80,20) are
            // drawn as (6,6,88,28).
            var redPen = new Pen(Color.Red);
            redPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dash;

            foreach (var item in this._resizer.SelectedItems)
            {
                Control txt = this._resizer.GetItemText(item);
                Control data = this._resizer.GetItemData(item);

                // Labels in the selection whose controls cannot be found are skipped.
                if (data != null && txt != null)
                {
                    var data_rec = data.Bounds;
                    var text_rect = txt.Bounds;
                    data_rec.Inflate(4, 4);
                    text_rect.Inflate(4, 4);
                    e.Graphics.DrawRectangle(redPen, text_rect);
                    e.Graphics.DrawRectangle(redPen, data_rec);
                }
            }

            redPen.Dispose();
        }
        
        /// <summary>
        /// Ends a rubber-band drag. The selection is replaced, not extended, by the labels of all
        /// items whose data control intersects the marker.
        /// </summary>
        private void _panel_MouseUp(object sender, MouseEventArgs e)
        {
            if (e.Button != MouseButtons.Left)
            {
                return;
            }

            // Clearing the flag before Refresh lets Paint draw the outlines of the new selection
            // instead of the marker.
            this._rectangleSelection = false;
            this._resizer.SelectedItems = new List<string>();
            this._resizer.SelectedItems.Clear();

            foreach (TreeNode node in this.Config.Items)
            {
                Control ctrl = this._resizer.GetItemData(node.Label);
                if (ctrl is null)
                {
                    continue;
                }

                // Only the data control is tested. A rectangle that covers just an item's caption
                // does not select that item.
                if (ctrl.Bounds.IntersectsWith(this._rectangleMarker))
                {
                    this._resizer.SelectedItems.Add(node.Label);
                }
            }
            // Refresh repaints at once, so the red outlines appear without waiting for the next
            // paint.
            this._panel.Refresh();
        }

        /// <summary>
        /// Stretches the marker to the cursor. Normalizing it keeps the rectangle valid when the
        /// drag goes up or to the left of the start point.
        /// </summary>
        private void _panel_MouseMove(object sender, MouseEventArgs e)
        {
            if (this._rectangleSelection == true)
            {
                this._rectangleMarker = GetNormalizedRectangle(this._rectangleSelectionStart, e.Location);
                this._panel.Refresh();
            }
        }

        /// <summary>
        /// A rubber-band drag starts only for the left button, outside release mode and with design
        /// mode on. The marker starts as a zero-size rectangle at the press point.
        /// </summary>
        private void _panel_MouseDown(object sender, MouseEventArgs e)
        {
            if (e.Button != MouseButtons.Left)
            {
                return;
            }
            if (this._release)
            {
                return;
            }
            if (this._resizer.DesignMode == false)
            {
                return;
            }
            this._rectangleSelection = true;
            this._rectangleSelectionStart = e.Location;
            this._rectangleMarker = GetNormalizedRectangle(this._rectangleSelectionStart, this._rectangleSelectionStart);
        }

        /// <summary>
        /// Orders the coordinates so width and height are never negative. For example, (50,40) and
        /// (10,20) swap to x1=10, x2=50, y1=20, y2=40, which gives Rectangle(10,20,40,20).
        /// </summary>
        public static Rectangle GetNormalizedRectangle(int x1, int y1, int x2, int y2)
        {
            if (x2 < x1)
            {
                var tmp = x2;
                x2 = x1;
                x1 = tmp;
            }
            if (y2 < y1)
            {
                var tmp = y2;
                y2 = y1;
                y1 = tmp;
            }
            return new Rectangle(x1, y1, x2 - x1, y2 - y1);
        }

        public static Rectangle GetNormalizedRectangle(Point p1, Point p2)
        {
            return GetNormalizedRectangle(p1.X, p1.Y, p2.X, p2.Y);
        }

        /// <summary>
        /// Handles a rectangle with negative size by using its two corners. For example,
        /// (50,40,-40,-20) has corners (50,40) and (10,20) and becomes (10,20,40,20).
        /// </summary>
        public static Rectangle GetNormalizedRectangle(Rectangle r)
        {
            return GetNormalizedRectangle(r.X, r.Y, r.X + r.Width, r.Y + r.Height);
        }

        /// <summary>
        /// Lays out every item again in pixels for the given panel width, reading the config-unit
        /// values. The stored options are not changed. The resizer's selection is cleared first.
        /// </summary>
        public override void ScaleContent(int panel_width)
        {
            this._resizer.ClearSelection();

            foreach (FormConfigCustomPanel.CustomPanelOptions.PanelItem panel_item in this._panel.CurrentOptions.PanelItems)
            {
                // An item whose caption control is missing is skipped whole, including its data
                // control. The cast assumes every caption is a CustomPanelTextLabel.
                Control text_ctrl = this._resizer.GetItemText(panel_item.Node.Label);
                if (text_ctrl != null)
                {
                    var txt = (MyApp.BaseForm.Controls.CustomPanelTextLabel)text_ctrl;
                    txt.Font = MyApp.FormConfig.FormConfigBase.GetControlFont(panel_item.TextFont, panel_width);
                    txt.Location = MyApp.FormConfig.FormConfigBase.RoundControlLocation(panel_item.TextLocationX, panel_item.TextLocationY, panel_width);
                    txt.TextPadding = MyApp.FormConfig.FormConfigBase.RoundControlPadding(panel_item.TextPadding, panel_width);
                    txt.TextHelpSpace = MyApp.FormConfig.FormConfigBase.GetControlCoord(panel_item.TextHelpSpace, panel_width);

                    // The same variable now holds the data control, which gets the data font,
                    // location and size scaled to panel_width.
                    text_ctrl = this._resizer.GetItemData(panel_item.Node.Label);
                    text_ctrl.Font = MyApp.FormConfig.FormConfigBase.GetControlFont(panel_item.DataFont, panel_width);
                    text_ctrl.Location = MyApp.FormConfig.FormConfigBase.RoundControlLocation(panel_item.DataLocationX, panel_item.DataLocationY, panel_width);
                    text_ctrl.Size = MyApp.FormConfig.FormConfigBase.RoundControlSize(panel_item.DataWidth, panel_item.DataHeight, panel_width);
                }
            }
        }

        /// <summary>
        /// Refreshes language-dependent text. Captions come from Config.Items, and check-box
        /// warnings and combo texts come from the panel items. _translator may be null, and the raw
        /// text is then used.
        /// </summary>
        public override void UpdateTranslations()
        {

            foreach (var item in this.Config.Items)
            {

                // Casting null yields null, so an item with no caption passes through the cast and
                // is skipped by the null check below.
                var lbl = (CustomPanelTextLabel)this._resizer.GetItemText(item.Label);
                if (lbl != null)
                {
                    lbl.Text = item.TranslationWithUnit();
                    lbl.HelpMessage = item.HelpMessage;
                }
            }


            foreach (var item in this._panel.CurrentOptions.PanelItems)
            {

                var ctrl = this._resizer.GetItemData(item.Node.Label);
                if (ctrl == null)
                {
                    continue;
                }

                if (ctrl is CustomPanelDataCheckBox)
                {
                    // A set warning is translated when a translator exists. A null or empty
                    // warning becomes "".
                    if (!string.IsNullOrEmpty(item.CheckBoxWarningMessageOnFalse))
                    {
                        ((CustomPanelDataCheckBox)ctrl).WarningMessageOnFalse = this._translator == null ? item.CheckBoxWarningMessageOnFalse : this._translator.GetLBL(item.CheckBoxWarningMessageOnFalse);
                    }
                    else
                    {
                        ((CustomPanelDataCheckBox)ctrl).WarningMessageOnFalse = "";
                    }
                    if (!string.IsNullOrEmpty(item.CheckBoxWarningMessageOnTrue))
                    {
                        ((CustomPanelDataCheckBox)ctrl).WarningMessageOnTrue = this._translator == null ? item.CheckBoxWarningMessageOnTrue : this._translator.GetLBL(item.CheckBoxWarningMessageOnTrue);
                    }
                    else
                    {
                        ((CustomPanelDataCheckBox)ctrl).WarningMessageOnTrue = "";
                    }
                }
                else if (ctrl is CustomPanelDataComboBox)
                {
                    // Rebinding the combo updates its display texts to the current language, while
                    // the keys remain the raw combo values.
                    this.SetComboBoxText((CustomPanelDataComboBox)ctrl, item.Node.Label);
                }
            }

        }


        /// <summary>
        /// Binds a combo box to the combo values of the adjustable object with this label, with the
        /// raw value as key and the translated text as display. The loop body runs at most once
        /// because it ends in break. An unknown label leaves the combo as it is.
        /// </summary>
        private void SetComboBoxText(CustomPanelDataComboBox comboBox, string label)
        {
            var measure = _current_asap2.Get_AdjustableObject(label);

            while (measure != null)
            {
                string selected = "";

                // The current key is saved so the selection can be restored after DataSource is
                // replaced.
                if (comboBox.SelectedValue != null)
                {
                    selected = comboBox.SelectedValue.ToString();
                }

                // Raised before DataSource changes, because rebinding fires SelectedIndexChanged
                // and that handler returns while the flag is set.
                this._comboBoxUpdate = true;
                Dictionary<string, string> output = new Dictionary<string, string>();

                
                var combo_values = measure.Combo_Values();

                foreach (var item in combo_values)
                {
                    // Combo values have to be distinct, because Dictionary.Add throws on a
                    // repeated key.
                    output.Add(item, _translator == null ? item : _translator.GetLBL(item));
                }

                comboBox.DisplayMember = "Value";
                comboBox.ValueMember = "Key";

                // A BindingSource over a dictionary lists KeyValuePair entries, which is why "Key"
                // and "Value" are used as the member names above.
                comboBox.DataSource = new BindingSource(output, null);

                // On the first binding nothing was selected, so the combo keeps whatever entry the
                // binding selected.
                if (!string.IsNullOrEmpty(selected))
                {
                    comboBox.SelectedValue = selected;
                }

                this._comboBoxUpdate = false;
                break;
            }
        }

        /// <summary>
        /// A click on the bare panel drops the resizer selection. Clicks on child controls go to
        /// their own handlers.
        /// </summary>
        private void _panel_MouseClick(object sender, MouseEventArgs e)
        {
            this._resizer?.ClearSelection();
        }

        /// <summary>
        /// The base class runs first, and then the flag blocks editing in this form.
        /// </summary>
        public override void CreateReleaseVersion()
        {
            base.CreateReleaseVersion();
            this._release = true;
        }
        //-----------------------------------------------------------------

        private void _resizer_ResizeBoxMoved(object sender, EventArgs e)
        {
            // Runs after the resizer moves or resizes a control. Every item, not only the moved
            // one, has its caption location and data location and size rewritten in config units
            // for ContainerWidth, and then base.ModifyAspect is called.
            if (this._resizer == null)
            {
                return;
            }
            foreach (FormConfigCustomPanel.CustomPanelOptions.PanelItem m in this._panel.CurrentOptions.PanelItems)
            {
                Control control_text = this._resizer.GetItemText(m.Node.Label);
                Control control_data = null;
                if (control_text != null)
                {
                    var control_location = FormConfigBase.GetConfigLocation(control_text.Location, this.Config.ContainerWidth);
                    m.SetTextLocation(control_location);
                    // The data control is looked up only when the caption exists, and it is
                    // assumed to exist as well.
                    control_data = this._resizer.GetItemData(m.Node.Label);
                    control_location = FormConfigBase.GetConfigLocation(control_data.Location, this.Config.ContainerWidth);
                    var control_rect = FormConfigBase.GetConfigSize(control_data.Size, this.Config.ContainerWidth);
                    m.SetDataRectangle(control_location, control_rect);
                }
            }
            base.ModifyAspect();
        }

        /// <summary>
        /// Returns true when this form has handled the key. Only Delete is handled. In release mode
        /// it breaks out and returns false. With no resize target the key is consumed without a
        /// prompt.
        /// </summary>
        public override bool HandleCmdKey(ref Message msg, Keys key)
        {
            switch (key)
            {
                case Keys.Delete:
                    if (this._release)
                    {
                        break;
                    }
                    string label = this._resizer.GetTargetItemName();

                    if (label == "")
                    {
                        return true;
                    }

                    // The default button is Yes, so pressing Enter at the prompt deletes the item.
                    if (MessageBox.Show("Delete target?", "", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1) == DialogResult.No)
                    {
                        return true;
                    }
                    // Removal order: the resizer's controls, the config node, the panel item, then
                    // the base form's node. The context menu's delete entry follows the same
                    // sequence.
                    this._resizer.DeleteTarget(label);
                    this.Config.Items.RemoveByLabel(label);
                    this._panel.CurrentOptions.PanelItems.RemoveByLabel(label);
                    this.RemoveNode(label);
                    this._resizer?.ClearSelection();
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Reuses the double-click handler. That handler ignores its event arguments, so passing
        /// null is accepted.
        /// </summary>
        private void customPanelParamsOption_Clicked(object sender, EventArgs e)
        {
            this._panel_MouseDoubleClick(this, null);
        }

        /// <summary>
        /// Flips the menu check mark and design mode together. Invalidate repaints so the grid
        /// appears or disappears.
        /// </summary>
        private void TitleBarToggleDesignMode_Clicked(object sender, EventArgs e)
        {
            var menu_item = (ToolStripMenuItem)sender;
            menu_item.Checked = menu_item.Checked == false;
            this._resizer.DesignMode = menu_item.Checked;
            this._panel.Invalidate();
        }


        /// <summary>
        /// Converts option values from config units to control units for ContainerWidth, using the
        /// GetControl helpers. These are the counterparts of the GetConfig helpers in
        /// CopyOptionsToForm. It covers the scalars and each item's fonts, positions, data size,
        /// padding and help space.
        /// </summary>
        private void CopyOptionsFromForm(FormConfigCustomPanel.CustomPanelOptions options)
        {
            options.GridValue = FormConfigBase.GetControlCoord(options.GridValue, this.Config.ContainerWidth);
            options.AnchorValue = FormConfigBase.GetControlCoord(options.AnchorValue, this.Config.ContainerWidth);
            options.PanelPaddingLeft = FormConfigBase.GetControlCoord(options.PanelPaddingLeft, this.Config.ContainerWidth);
            options.PanelPaddingTop = FormConfigBase.GetControlCoord(options.PanelPaddingTop, this.Config.ContainerWidth);
            options.DataControlsMarginLeft = FormConfigBase.GetControlCoord(options.DataControlsMarginLeft, this.Config.ContainerWidth);
            options.DataControlsMarginTop = FormConfigBase.GetControlCoord(options.DataControlsMarginTop, this.Config.ContainerWidth);
            options.TextControlsMarginLeft = FormConfigBase.GetControlCoord(options.TextControlsMarginLeft, this.Config.ContainerWidth);
            options.TextControlsMarginTop = FormConfigBase.GetControlCoord(options.TextControlsMarginTop, this.Config.ContainerWidth);
            foreach (var item in options.PanelItems)
            {
                item.TextFont = FormConfigBase.GetControlFont(item.TextFont, this.Config.ContainerWidth);
                // Location and size are stored with SetTextLocation and SetDataRectangle, so X and
                // Y are converted together as a pair.
                var controlLocation = FormConfigBase.GetControlLocation(item.TextLocationX, item.TextLocationY, this.Config.ContainerWidth);
                item.SetTextLocation(controlLocation);

                item.DataFont = FormConfigBase.GetControlFont(item.DataFont, this.Config.ContainerWidth);
                controlLocation = FormConfigBase.GetControlLocation(item.DataLocationX, item.DataLocationY, this.Config.ContainerWidth);
                var controlRect = FormConfigBase.GetControlSize(item.DataWidth, item.DataHeight, this.Config.ContainerWidth);
                item.SetDataRectangle(controlLocation, controlRect);

                item.TextPadding = FormConfigBase.GetControlPadding(item.TextPadding, this.Config.ContainerWidth);
                item.TextHelpSpace = FormConfigBase.GetControlCoord(item.TextHelpSpace, this.Config.ContainerWidth);
            }
        }

        /// <summary>
        /// Inverse of CopyOptionsFromForm. It turns values edited in control units back into config
        /// units before ApplyConfig reads them. Both directions use Config.ContainerWidth, not the
        /// panel's current width.
        /// </summary>
        private void CopyOptionsToForm(FormConfigCustomPanel.CustomPanelOptions options)
        {
            options.GridValue = FormConfigBase.GetConfigCoord(options.GridValue, this.Config.ContainerWidth);
            options.AnchorValue = FormConfigBase.GetConfigCoord(options.AnchorValue, this.Config.ContainerWidth);
            options.PanelPaddingLeft = FormConfigBase.GetConfigCoord(options.PanelPaddingLeft, this.Config.ContainerWidth);
            options.PanelPaddingTop = FormConfigBase.GetConfigCoord(options.PanelPaddingTop, this.Config.ContainerWidth);
            options.DataControlsMarginLeft = FormConfigBase.GetConfigCoord(options.DataControlsMarginLeft, this.Config.ContainerWidth);
            options.DataControlsMarginTop = FormConfigBase.GetConfigCoord(options.DataControlsMarginTop, this.Config.ContainerWidth);
            options.TextControlsMarginLeft = FormConfigBase.GetConfigCoord(options.TextControlsMarginLeft, this.Config.ContainerWidth);
            options.TextControlsMarginTop = FormConfigBase.GetConfigCoord(options.TextControlsMarginTop, this.Config.ContainerWidth);
            foreach (var item in options.PanelItems)
            {
                item.TextFont = FormConfigBase.GetConfigFont(item.TextFont, this.Config.ContainerWidth);
                var controlLocation = FormConfigBase.GetConfigLocation(item.TextLocationX, item.TextLocationY, this.Config.ContainerWidth);
                item.SetTextLocation(controlLocation);

                item.DataFont = FormConfigBase.GetConfigFont(item.DataFont, this.Config.ContainerWidth);
                controlLocation = FormConfigBase.GetConfigLocation(item.DataLocationX, item.DataLocationY, this.Config.ContainerWidth);
                var controlRect = FormConfigBase.GetConfigSize(item.DataWidth, item.DataHeight, this.Config.ContainerWidth);
                item.SetDataRectangle(controlLocation, controlRect);

                item.TextPadding = FormConfigBase.GetConfigPadding(item.TextPadding, this.Config.ContainerWidth);
                item.TextHelpSpace = FormConfigBase.GetConfigCoord(item.TextHelpSpace, this.Config.ContainerWidth);
            }
        }

        /// <summary>
        /// Applies the options edited in the window. It clones _tempCustomPanelOptions so later
        /// edits to that object do not reach the live options, converts the clone to config units
        /// and lays everything out again.
        /// </summary>
        public override void WindowOptionsChanged()
        {
            this._resizer?.ClearSelection();
            this._panel.CurrentOptions = (FormConfigCustomPanel.CustomPanelOptions)this._tempCustomPanelOptions.Clone();
            {
                this.CopyOptionsToForm(this._panel.CurrentOptions);
            }
            this.ApplyConfig();
        }

        /// <summary>
        /// Pushes CurrentOptions into the panel, the resizer and every item's controls.
        /// UpgradeValue picks how stored values are read. With 0, values are used directly as
        /// pixels and then rewritten in place as config units. With 1, positions and fonts are
        /// already config units but padding and help space are not. Any other value treats
        /// everything as config units.
        /// </summary>
        private void ApplyConfig()
        {
            /* Common */
            this._panel.BackColor = this._panel.CurrentOptions.PanelBackColor;

            /* Resizer */
            var up_val = this._panel.CurrentOptions.UpgradeValue;
            // Old-format branch. The (int) casts truncate, so a stored GridValue of 10.6 gives a
            // grid of 10, and the option is then stored as GetConfigCoord(10, ContainerWidth).
            if (up_val == 0)
            {
                this._resizer.AlignToGrid = this._panel.CurrentOptions.AlignToGrid;
                this._resizer.GridValue = (int)this._panel.CurrentOptions.GridValue;
                this._resizer.AnchorValue = (int)this._panel.CurrentOptions.AnchorValue;
                this._resizer.PanelPaddingLeft = (int)this._panel.CurrentOptions.PanelPaddingLeft;
                this._resizer.PanelPaddingTop = (int)this._panel.CurrentOptions.PanelPaddingTop;
                this._resizer.DataControlsMarginLeft = (int)this._panel.CurrentOptions.DataControlsMarginLeft;
                this._resizer.DataControlsMarginTop = (int)this._panel.CurrentOptions.DataControlsMarginTop;
                this._resizer.TextControlsMarginLeft = (int)this._panel.CurrentOptions.TextControlsMarginLeft;
                this._resizer.TextControlsMarginTop = (int)this._panel.CurrentOptions.TextControlsMarginTop;
                this._panel.CurrentOptions.GridValue = FormConfigBase.GetConfigCoord(this._resizer.GridValue, this.Config.ContainerWidth);
                this._panel.CurrentOptions.AnchorValue = FormConfigBase.GetConfigCoord(this._resizer.AnchorValue, this.Config.ContainerWidth);
                this._panel.CurrentOptions.PanelPaddingLeft = FormConfigBase.GetConfigCoord(this._resizer.PanelPaddingLeft, this.Config.ContainerWidth);
                this._panel.CurrentOptions.PanelPaddingTop = FormConfigBase.GetConfigCoord(this._resizer.PanelPaddingTop, this.Config.ContainerWidth);
                this._panel.CurrentOptions.DataControlsMarginLeft = FormConfigBase.GetConfigCoord(this._resizer.DataControlsMarginLeft, this.Config.ContainerWidth);
                this._panel.CurrentOptions.DataControlsMarginTop = FormConfigBase.GetConfigCoord(this._resizer.DataControlsMarginTop, this.Config.ContainerWidth);
                this._panel.CurrentOptions.TextControlsMarginLeft = FormConfigBase.GetConfigCoord(this._resizer.TextControlsMarginLeft, this.Config.ContainerWidth);
                this._panel.CurrentOptions.TextControlsMarginTop = FormConfigBase.GetConfigCoord(this._resizer.TextControlsMarginTop, this.Config.ContainerWidth);
            }
            else
            {
                this._resizer.AlignToGrid = this._panel.CurrentOptions.AlignToGrid;
                // Config units are scaled to ContainerWidth and rounded to whole pixels for the
                // resizer.
                this._resizer.GridValue = FormConfigBase.RoundControlCoord(this._panel.CurrentOptions.GridValue, this.Config.ContainerWidth);
                this._resizer.AnchorValue = FormConfigBase.RoundControlCoord(this._panel.CurrentOptions.AnchorValue, this.Config.ContainerWidth);
                this._resizer.PanelPaddingLeft = FormConfigBase.RoundControlCoord(this._panel.CurrentOptions.PanelPaddingLeft, this.Config.ContainerWidth);
                this._resizer.PanelPaddingTop = FormConfigBase.RoundControlCoord(this._panel.CurrentOptions.PanelPaddingTop, this.Config.ContainerWidth);
                this._resizer.DataControlsMarginLeft = FormConfigBase.RoundControlCoord(this._panel.CurrentOptions.DataControlsMarginLeft, this.Config.ContainerWidth);
                this._resizer.DataControlsMarginTop = FormConfigBase.RoundControlCoord(this._panel.CurrentOptions.DataControlsMarginTop, this.Config.ContainerWidth);
                this._resizer.TextControlsMarginLeft = FormConfigBase.RoundControlCoord(this._panel.CurrentOptions.TextControlsMarginLeft, this.Config.ContainerWidth);
                this._resizer.TextControlsMarginTop = FormConfigBase.RoundControlCoord(this._panel.CurrentOptions.TextControlsMarginTop, this.Config.ContainerWidth);
            }

            /* Panel items */
            foreach (var item in this._panel.CurrentOptions.PanelItems)
            {
                // Items whose caption is missing are skipped. When a caption exists, the data
                // control is assumed to exist too.
                var txt = this._resizer.GetItemText(item.Node.Label);
                if (txt != null)
                {
                    //get label
                    var lbl = (CustomPanelTextLabel)txt;
                    //setup label color
                    lbl.BackColor = item.TextBackColor;
                    lbl.ForeColor = item.TextForeColor;

                    //setup label location
                    if (this._panel.CurrentOptions.UpgradeValue == 0)
                    {
                        // Point.Round rounds to the nearest integer, so (12.6, 7.4) places the
                        // caption at (13, 7). That pixel point is then converted back and stored
                        // as the item's config location.
                        lbl.Location = Point.Round(new PointF((float)item.TextLocationX, (float)item.TextLocationY));

                        var lblLocation = FormConfigBase.GetConfigLocation(lbl.Location, this.Config.ContainerWidth);
                        item.SetTextLocation(lblLocation);

                        lbl.Font = item.TextFont;
                        item.TextFont = FormConfigBase.GetConfigFont(lbl.Font, this.Config.ContainerWidth);

                        lbl.TextPadding = item.TextPadding.Round();
                        item.TextPadding = FormConfigBase.GetConfigPadding(item.TextPadding, this.Config.ContainerWidth);

                        lbl.TextHelpSpace = item.TextHelpSpace;
                        item.TextHelpSpace = FormConfigBase.GetConfigCoord(lbl.TextHelpSpace, this.Config.ContainerWidth);
                    }
                    else
                    {
                        lbl.Location = FormConfigBase.RoundControlLocation(item.TextLocationX, item.TextLocationY, this.Config.ContainerWidth);
                        lbl.Font = FormConfigBase.GetControlFont(item.TextFont, this.Config.ContainerWidth);

                        // Value 1 marks options whose locations and fonts were already scaled.
                        // Only padding and help space are still pixels here, and they are
                        // converted in place.
                        if (this._panel.CurrentOptions.UpgradeValue == 1)
                        {
                            lbl.TextPadding = item.TextPadding.Round();
                            item.TextPadding = FormConfigBase.GetConfigPadding(item.TextPadding, this.Config.ContainerWidth);

                            lbl.TextHelpSpace = item.TextHelpSpace;
                            item.TextHelpSpace = FormConfigBase.GetConfigCoord(lbl.TextHelpSpace, this.Config.ContainerWidth);
                        }
                        else
                        {
                            // Fully converted options: padding and help space are scaled from
                            // config units to the current width.
                            lbl.TextPadding = FormConfigBase.RoundControlPadding(item.TextPadding, this.Config.ContainerWidth);
                            lbl.TextHelpSpace = FormConfigBase.RoundControlCoord(item.TextHelpSpace, this.Config.ContainerWidth);
                        }
                    }

                    var data = this._resizer.GetItemData(item.Node.Label);

                    //setup data color
                    data.BackColor = item.DataBackColor;
                    data.ForeColor = item.DataForeColor;
                    data.Font = item.DataFont;

                    //location
                    if (this._panel.CurrentOptions.UpgradeValue == 0)
                    {
                        data.Location = Point.Round(new PointF((float)item.DataLocationX, (float)item.DataLocationY));

                        var dataLocation = FormConfigBase.GetConfigLocation(data.Location, this.Config.ContainerWidth);
                        item.SetDataLocation(dataLocation);

                        data.Font = item.DataFont;
                        item.DataFont = FormConfigBase.GetConfigFont(data.Font, this.Config.ContainerWidth);
                    }
                    else
                    {
                        data.Location = FormConfigBase.RoundControlLocation(item.DataLocationX, item.DataLocationY, this.Config.ContainerWidth);
                        data.Font = FormConfigBase.GetControlFont(item.DataFont, this.Config.ContainerWidth);
                    }

                    //size
                    if (this._panel.CurrentOptions.UpgradeValue == 0)
                    {
                        // Size.Round rounds each dimension to the nearest integer before the size
                        // is stored back in config units.
                        data.Size = Size.Round(new SizeF((float)item.DataWidth, (float)item.DataHeight));
                        var dataSize = FormConfigBase.GetConfigSize(data.Size, this.Config.ContainerWidth);
                        item.SetDataSize(dataSize);
                    }
                    else
                    {
                        data.Size = FormConfigBase.RoundControlSize(item.DataWidth, item.DataHeight, this.Config.ContainerWidth);
                    }

                    // Type-specific styling follows the runtime type of the data control that Add
                    // chose for the item.
                    if (data is CustomPanelDataNumericUpDown)
                    {
                        ((CustomPanelDataNumericUpDown)data).TextAlign = item.NumericUpDownAlignment;
                        ((CustomPanelDataNumericUpDown)data).BorderStyle = item.NumericUpDownBorderStyle;
                    }
                    else if (data is CustomPanelDataCheckBox)
                    {
                        ((CustomPanelDataCheckBox)data).FillBackColor = item.CheckBoxFillBackColor;
                        ((CustomPanelDataCheckBox)data).BackColorOnDisable = item.CheckBoxBackColorOnDisable;
                        ((CustomPanelDataCheckBox)data).BackColorOnFalse = item.CheckBoxBackColorOnFalse;
                        ((CustomPanelDataCheckBox)data).BackColorOnTrue = item.CheckBoxBackColorOnTrue;
                        ((CustomPanelDataCheckBox)data).BackColorOnTrue = item.CheckBoxBackColorOnTrue;
                        ((CustomPanelDataCheckBox)data).BorderColor = item.CheckBoxBorderColor;
                        ((CustomPanelDataCheckBox)data).BorderSize = item.CheckBoxBorderSize;
                        ((CustomPanelDataCheckBox)data).WarningMessageOnFalse = item.CheckBoxWarningMessageOnFalse;
                        ((CustomPanelDataCheckBox)data).WarningMessageOnTrue = item.CheckBoxWarningMessageOnTrue;
                    }
                    else if (data is CustomPanelDataLabel)
                    {
                        ((CustomPanelDataLabel)data).TextAlign = item.LabelAlignment;
                        ((CustomPanelDataLabel)data).BorderColor = item.LabelBorderColor;
                        ((CustomPanelDataLabel)data).BorderSize = item.LabelBorderSize;
                        ((CustomPanelDataLabel)data).BorderRadius = item.LabelBorderRadius;
                    }
                    else if (data is CustomPanelDataComboBox)
                    {
                        ((CustomPanelDataComboBox)data).FlatStyle = item.ComboBoxFlatStyle;
                    }
                }
            }

            // Every stored value is now in config units, so later calls take the scaled branches
            // and the conversion above happens only once per loaded options.
            this._panel.CurrentOptions.UpgradeValue = 2;
        }

        /// <summary>
        /// Copies the working options back into Config. Until this runs, edits made in the window
        /// exist only in _panel.CurrentOptions.
        /// </summary>
        public override void CollectConfig()
        {
            Reflection.CopyProperties(this._panel.CurrentOptions, ((FormConfigCustomPanel)this.Config).CurrentCustomPanelOptions, null);
        }

        public bool PreFilterMessage(ref Message m)
        {
            // Mouse-wheel messages are sent on to the window under the point, when that window
            // belongs to this application and is not the target already. Returning true drops the
            // original message.
            if (m.Msg == 0x020A && _user32_available) //WM_MOUSEWHEEL
            {
                IntPtr hWnd;
                try
                {
                    // Mouse-wheel LParam carries the screen X in the low 16 bits and Y in the higher
                    // bits. For example, 0x00320064 gives (100, 50).
                    hWnd = WindowFromPoint(new Point((short)((int)m.LParam.ToInt64() & 0xFFFF), (int)m.LParam.ToInt64() >> 16));

                    // Control.FromHandle returns non-null only for windows of this process that
                    // are WinForms controls, so wheel messages are never sent to foreign windows.
                    if (hWnd != IntPtr.Zero && hWnd != m.HWnd && Control.FromHandle(hWnd) != null)
                    {
                        SendMessage(hWnd, m.Msg, m.WParam, m.LParam);
                        return true;
                    }
                }
                catch (Exception ex) when (ex is DllNotFoundException || ex is EntryPointNotFoundException)
                {
                    // Without user32 (Mono on Linux) messages go their normal way.
                    _user32_available = false;
                }
            }
            // Returning false lets the message continue through normal dispatch.
            return false;
        }

        /// <summary>
        /// Static, so every instance shares it. After the first DllNotFoundException or
        /// EntryPointNotFoundException, forwarding stays off for the rest of the process.
        /// </summary>
        private static bool _user32_available = true;

        // Add single node
        public override void AddNode(TreeNode node, Point location)
        {
            // The drop point arrives in screen coordinates and becomes a panel client point. Every
            // later position is relative to the panel.
            location = this._panel.PointToClient(location);

            if (node == null)
            {
                MessageBox.Show("No tree item to add");
                return;
            }
            if (node.HasChildren)
            {
                MessageBox.Show("Tree item has children");
                return;
            }
            // ContainsNode on PanelItems rejects a node that is already on the panel, so each
            // label appears at most once.
            if (this._panel.CurrentOptions.PanelItems.ContainsNode(node))
            {
                MessageBox.Show("Node already exists");
                return;
            }

            if (_current_asap2 == null)
            {
                MessageBox.Show("Any object to add");
                return;
            }

            // Add returns null for objects it cannot show, such as unknown labels or objects with
            // more than one value. Nothing is stored then, and no message is shown.
            var panelItem = this.Add(node, location);
            if (panelItem is null)
            {
                return;
            }

            // Add built the item in pixels, and it is converted here to config units before
            // storing, in line with the other stored items.
            var configLocation = FormConfigBase.GetConfigLocation(panelItem.TextLocationX, panelItem.TextLocationY, this.Config.ContainerWidth);
            var dataLocation = FormConfigBase.GetConfigLocation(panelItem.DataLocationX, panelItem.DataLocationY, this.Config.ContainerWidth);
            var dataSize = FormConfigBase.GetConfigSize(panelItem.DataWidth, panelItem.DataHeight, this.Config.ContainerWidth);
            panelItem.SetTextLocation(configLocation);
            panelItem.SetDataRectangle(dataLocation, dataSize);

            panelItem.TextFont = FormConfigBase.GetConfigFont(panelItem.TextFont, this.Config.ContainerWidth);
            panelItem.DataFont = FormConfigBase.GetConfigFont(panelItem.DataFont, this.Config.ContainerWidth);
            panelItem.TextPadding = FormConfigBase.GetConfigPadding(panelItem.TextPadding, this.Config.ContainerWidth);
            panelItem.TextHelpSpace = FormConfigBase.GetConfigCoord(panelItem.TextHelpSpace, this.Config.ContainerWidth);

            // Both collections are extended together. Config.Items drives the value paths, and
            // PanelItems drives layout and styling.
            this._panel.CurrentOptions.PanelItems.Add(panelItem);
            this.Config.Items.Add(node);

            base.AddNode(node);
        }

        /// <summary>
        /// Builds the caption and data controls for one node and adds them to the panel. The
        /// returned PanelItem holds pixel positions, and the caller stores or drops it. The result
        /// is null for null nodes, nodes with children, a missing ASAP2 model, unknown labels or
        /// any object with a value count other than one.
        /// </summary>
        FormConfigCustomPanel.CustomPanelOptions.PanelItem Add(TreeNode node, Point location)
        {
            if (node == null)
            {
                return null;
            }
            if (node.HasChildren)
            {
                return null;
            }
            if (this._current_asap2 == null)
            {
                return null;
            }

            FormConfigCustomPanel.CustomPanelOptions.PanelItem panelItem = null;
            Control dataLabel;
            CustomPanelTextLabel lblParent;

            // Adjustable objects become editors, and measurements (the else branch) become
            // read-only data labels.
            if (node.IsMeasurement == false)
            {
                var measure = this._current_asap2.Get_AdjustableObject(node.Label);
                if (measure == null)
                {
                    return null;
                }
                if (measure.NumberOfValues() != 1)
                {
                    return null;
                }

                // A combo that could be a check box becomes a check box, any other combo becomes a
                // drop-down list, and a non-combo becomes a numeric up-down.
                if (measure.Is_Combo())
                {
                    if (measure.Could_Be_CheckBox())
                    {
                        // The handlers capture node and measure. MouseDown decides whether the
                        // click may change the value, and MouseClick writes the value.
                        dataLabel = new CustomPanelDataCheckBox()
                        {
                            Name = "Dat_" + measure.Get_Name(),
                            Location = location,
                            Font = FormConfigCustomPanel.CustomPanelOptions.PanelItem.DEFAULT_DATA_FONT(),
                            Size = FormConfigCustomPanel.CustomPanelOptions.PanelItem.DEFAULT_DATA_SIZE(),
                            FillBackColor = true,
                            BackColorOnDisable = Color.LightGray,
                            BackColorOnFalse = Color.White,
                            BackColorOnTrue = Color.White,
                            BorderColor = Color.DarkGray,
                            BorderSize = 1f,
                            BorderStyle = System.Windows.Forms.BorderStyle.None,
                            WarningMessageOnFalse = "",
                            WarningMessageOnTrue = "",
                            Tag = measure
                        };

                        ((CustomPanelDataCheckBox)dataLabel).MouseDown += (s, args) => Chkparent_MouseDown(s, node);
                        ((CustomPanelDataCheckBox)dataLabel).MouseClick += (s, args) => CustomPanelCheckBox_MouseClick(s, node, measure);
                    }
                    else
                    {
                        // DropDownList allows only the listed keys to be chosen.
                        dataLabel = new CustomPanelDataComboBox()
                        {
                            Name = "Dat_" + measure.Get_Name(),
                            Location = location,
                            Font = FormConfigCustomPanel.CustomPanelOptions.PanelItem.DEFAULT_DATA_FONT(),
                            Size = FormConfigCustomPanel.CustomPanelOptions.PanelItem.DEFAULT_DATA_SIZE(),
                            BackColor = FormConfigCustomPanel.CustomPanelOptions.PanelItem.DEFAULT_DATA_BACK_COLOR(),
                            ForeColor = FormConfigCustomPanel.CustomPanelOptions.PanelItem.DEFAULT_DATA_FORE_COLOR(),
                            AutoSize = false,
                            FlatStyle = FormConfigCustomPanel.CustomPanelOptions.PanelItem.DEFAULT_COMBOBOX_FLATSTYLE(),
                            Tag = measure,
                            DropDownStyle = ComboBoxStyle.DropDownList
                        };

                        // The combo is filled before the SelectedIndexChanged handler is attached,
                        // so the initial binding queues no write.
                        this.SetComboBoxText((CustomPanelDataComboBox)dataLabel, node.Label);
                        ((CustomPanelDataComboBox)dataLabel).SelectedIndexChanged += (s, args) => CustomPanelCombobox_SelectedIndexChanged(s, node, measure);
                        dataLabel.MouseClick += Cmbparent_MouseClick;
                    }
                }
                else  
                {
                    // Minimum and Maximum come from the object's limits, and the step is one unit
                    // of the last shown decimal. For example, 2 decimal places give Increment
                    // 1/10^2 = 0.01.
                    dataLabel = new CustomPanelDataNumericUpDown()
                    {
                        Name = "Dat_" + measure.Get_Name(),
                        Location = location,
                        Font = FormConfigCustomPanel.CustomPanelOptions.PanelItem.DEFAULT_DATA_FONT(),
                        Size = FormConfigCustomPanel.CustomPanelOptions.PanelItem.DEFAULT_DATA_SIZE(),
                        BackColor = FormConfigCustomPanel.CustomPanelOptions.PanelItem.DEFAULT_DATA_BACK_COLOR(),
                        ForeColor = FormConfigCustomPanel.CustomPanelOptions.PanelItem.DEFAULT_DATA_FORE_COLOR(),
                        AutoSize = false,
                        Tag = measure,
                        Minimum = measure.Get_LowerLimit(),
                        Maximum = measure.Get_UpperLimit(),
                        DecimalPlaces = (int)measure.Get_DecimalPlaces(),
                        Increment = (decimal)(1.0 / Math.Pow(10.0, (double)measure.Get_DecimalPlaces())),
                        BorderStyle = FormConfigCustomPanel.CustomPanelOptions.PanelItem.DEFAULT_NUMUPDOWN_BORDERSTYLE(),
                        TextAlign = FormConfigCustomPanel.CustomPanelOptions.PanelItem.DEFAULT_NUMUPDOWN_ALIGNMENT(),
                        UpDownAlign = LeftRightAlignment.Left
                    };

                    ((CustomPanelDataNumericUpDown)dataLabel).ValueModified += (s, args) => NumericUpDown1_ValueModified(s, node, measure);
                    dataLabel.MouseClick += Numparent_MouseClick;
                    ((CustomPanelDataNumericUpDown)dataLabel).SkipMod = false;
                }

                // The caption shows the object's title. Its height comes from measuring below,
                // while its width keeps the control's default.
                lblParent = new CustomPanelTextLabel
                {
                    Name = "Itm_" + measure.Get_Name(),
                    Font = FormConfigCustomPanel.CustomPanelOptions.PanelItem.DEFAULT_TEXT_FONT(),
                    BackColor = FormConfigCustomPanel.CustomPanelOptions.PanelItem.DEFAULT_TEXT_BACK_COLOR(),
                    ForeColor = FormConfigCustomPanel.CustomPanelOptions.PanelItem.DEFAULT_TEXT_FORE_COLOR(),
                    Text = measure.Get_Title(),
                    Tag = measure
                };

                /* autosize is not good..*/
                using (var graphics = CreateGraphics())
                {
                    // The text is measured with a 300 px wrap width, and its height is rounded up,
                    // so 15.3 becomes 16.
                    var clientSize = graphics.MeasureString(lblParent.Text, lblParent.Font, 300);
                    // The label is then placed 5 px right of the data control and centered on it.
                    // With a data control 20 px high and a caption 16 px high, the Y offset is
                    // |20-16|/2 = 2.
                    lblParent.Height = (int)Math.Ceiling(clientSize.Height);
                }

                /* set label on center */
                lblParent.Location = new Point(location.X + dataLabel.Width + 5, location.Y + Math.Abs(dataLabel.Height - lblParent.Height) / 2);


                // Captions move only and open the item menu on right-click and the item options
                // window on double-click.
                lblParent.MouseClick += Ctrl_Label_MouseClick;
                lblParent.MouseUp += TextLabel_MouseUp;
                lblParent.MouseDoubleClick += TextLabel_MouseDoubleClick;

                // The PanelItem records the pixel positions and data size chosen here.
                panelItem = new FormConfigCustomPanel.CustomPanelOptions.PanelItem(node, lblParent.Location, dataLabel.Location, dataLabel.Size);
            }
            else /* numeric or texts */
            {
                // Measurement branch. Only single-value measurements are shown.
                var measure = this._current_asap2.Get_MeasurementObject(node.Label);
                if (measure == null)
                {
                    return null;
                }
                if (measure.NumberOfValues() != 1)
                {
                    return null;
                }
                dataLabel = new CustomPanelDataLabel()
                {
                    Name = "Dat_" + measure.Get_Name(),
                    Location = location,
                    Size = FormConfigCustomPanel.CustomPanelOptions.PanelItem.DEFAULT_DATA_SIZE(),
                    Font = FormConfigCustomPanel.CustomPanelOptions.PanelItem.DEFAULT_DATA_FONT(),
                    BackColor = FormConfigCustomPanel.CustomPanelOptions.PanelItem.DEFAULT_DATA_BACK_COLOR(),
                    ForeColor = FormConfigCustomPanel.CustomPanelOptions.PanelItem.DEFAULT_DATA_FORE_COLOR(),
                    BorderSize = FormConfigCustomPanel.CustomPanelOptions.PanelItem.DEFAULT_LABEL_BORDER_SIZE(),
                    BorderColor = FormConfigCustomPanel.CustomPanelOptions.PanelItem.DEFAULT_LABEL_BORDER_COLOR(),
                    BorderRadius = FormConfigCustomPanel.CustomPanelOptions.PanelItem.DEFAULT_LABEL_BORDER_RADIUS(),
                    TextAlign = FormConfigCustomPanel.CustomPanelOptions.PanelItem.DEFAULT_LABEL_ALIGNMENT(),
                    Tag = measure
                };

                // Measurement labels can be moved and resized in both directions.
                dataLabel.MouseClick += Ctrl_Label_Data_MouseClick;

                lblParent = new CustomPanelTextLabel()
                {
                    Name = "Itm_" + measure.Get_Name(),
                    Text = measure.Get_Title(),
                    Font = FormConfigCustomPanel.CustomPanelOptions.PanelItem.DEFAULT_TEXT_FONT(),
                    BackColor = FormConfigCustomPanel.CustomPanelOptions.PanelItem.DEFAULT_TEXT_BACK_COLOR(),
                    ForeColor = FormConfigCustomPanel.CustomPanelOptions.PanelItem.DEFAULT_TEXT_FORE_COLOR(),
                    Tag = measure
                };

                /* autosize is not good..*/
                using (var graphics = CreateGraphics())
                {
                    var clientSize = graphics.MeasureString(lblParent.Text, lblParent.Font, 300);
                    lblParent.Height = (int)Math.Ceiling(clientSize.Height);
                }
                /* set label on center */
                lblParent.Location = new Point(location.X + dataLabel.Width + 5, location.Y + Math.Abs(dataLabel.Height - lblParent.Height) / 2);

                lblParent.MouseClick += Ctrl_Label_MouseClick;
                lblParent.MouseUp += TextLabel_MouseUp;
                lblParent.MouseDoubleClick += TextLabel_MouseDoubleClick;

                panelItem = new FormConfigCustomPanel.CustomPanelOptions.PanelItem(node, lblParent.Location, dataLabel.Location, dataLabel.Size);
            }

            // Data and text controls are found again by name, "Dat_" or "Itm_" followed by the
            // object name.
            this._panel.Controls.Add(dataLabel);
            this._panel.Controls.Add(lblParent);

            return panelItem;

        }

        /// <summary>
        /// Copies a received PanelItem's style onto the item at _sendToPageMaxValue, keeping the
        /// target's identity and position. An object of the wrong type or an out-of-range index is
        /// caught, a message is shown, and the layout is still applied again.
        /// </summary>
        public override void EvalObjectPropertiesCopiedRequest(object obj)
        {
            if (obj == null)
            {
                return;
            }
            if (this._sendToPageMaxValue == -1)
            {
                return;
            }

            // These properties stay with the target item, so only styling such as colors, fonts
            // and borders moves across.
            var skip = new string[6] { "Node", "TextLocationX", "TextLocationY", "DataLocationX", "DataLocationY", "Tag" };

            try
            {
                Reflection.CopyProperties((FormConfigCustomPanel.CustomPanelOptions.PanelItem)obj, this._panel.CurrentOptions.PanelItems[this._sendToPageMaxValue], skip);
            }
            catch (Exception)
            {
                MessageBox.Show("Communication format changed.");
            }
            this.ApplyConfig();
            this.ModifyAspect();
        }

        /// <summary>
        /// A right-click on a caption records the item index and opens its context menu. Outside
        /// release mode this works whether design mode is on or off.
        /// </summary>
        private void TextLabel_MouseUp(object sender, MouseEventArgs e)
        {
            if (this._release)
            {
                return;
            }
       
            if (e.Button == MouseButtons.Right)
            {
                // The item name is recovered by removing the "Itm_" prefix from the label's
                // control name.
                var label = ((CustomPanelTextLabel)sender).Name.Replace("Itm_", "");

                // IndexOf looks the item up by label. The send and request entries below act on
                // this stored index, not on the sender.
                this._sendToPageMaxValue = this._panel.CurrentOptions.PanelItems.IndexOf(label);

                var contextMenuStripNodeModal = new System.Windows.Forms.ContextMenuStrip();

                /* Copy panel item */
                contextMenuStripNodeModal.Items.Add(new ToolStripMenuItem("Copy panel item") { Enabled = false });
                /* Send panel item copy to (replace) page */
                contextMenuStripNodeModal.Items.Add("-");
                // Send copies this item out through the base form. Request asks for a copy to be
                // applied to the stored index.
                contextMenuStripNodeModal.Items.Add(new ToolStripMenuItem("Send panel item copy to", null, customPanelItemSendTo_Clicked));
                contextMenuStripNodeModal.Items.Add(new ToolStripMenuItem("Request panel item copy from", null, customPanelItemRequestFrom_Clicked));
                contextMenuStripNodeModal.Items.Add("-");
                /* Show panel item option window */
                contextMenuStripNodeModal.Items.Add(new ToolStripMenuItem("Panel items options", null, (object x7, EventArgs xe) => {
                    TextLabel_MouseDoubleClick(sender, e);
                }));

                /* Delete Panel Item */
                contextMenuStripNodeModal.Items.Add("-");
                // The lambda captures label, so the entry deletes the item that was right-clicked,
                // whatever the resizer target is.
                contextMenuStripNodeModal.Items.Add(new ToolStripMenuItem("Delete panel item", null, (object x7, EventArgs xe) => {
                    if ((MessageBox.Show("Delete target?", "", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1) == DialogResult.No))
                    {
                        return;
                    }

                    this._resizer.DeleteTarget(label);
                    this.Config.Items.RemoveByLabel(label);
                    this._panel.CurrentOptions.PanelItems.RemoveByLabel(label);
                    this.RemoveNode(label);
                    this._resizer?.ClearSelection();
                }));

                // The click point is in caption coordinates and is converted to screen coordinates
                // for the menu.
                contextMenuStripNodeModal.Show(((CustomPanelTextLabel)sender).PointToScreen(e.Location));
            }
        }

        /// <summary>
        /// Opens a modal options window for one item. The window edits a copy converted to control
        /// units. Frm_OptionsChanged receives the index captured here and stores the result.
        /// </summary>
        private void TextLabel_MouseDoubleClick(object sender, MouseEventArgs e)
        {
            if (this._release)
            {
                return;
            }

            var name = ((CustomPanelTextLabel)sender).Name.Replace("Itm_", "");
            var idx = this._panel.CurrentOptions.PanelItems.IndexOf(name);
            if (idx == -1)
            {
                return;
            }

            // The copy keeps the stored item unchanged until OptionsChanged fires.
            var item = new FormConfigCustomPanel.CustomPanelOptions.PanelItem();
            Reflection.CopyProperties(this._panel.CurrentOptions.PanelItems[idx], item, null);

            var controlLocation = FormConfigBase.GetControlLocation(item.TextLocationX, item.TextLocationY, this.Config.ContainerWidth);
            var dataLocation = FormConfigBase.GetControlLocation(item.DataLocationX, item.DataLocationY, this.Config.ContainerWidth);
            var dataSize = FormConfigBase.RoundControlSize(item.DataWidth, item.DataHeight, this.Config.ContainerWidth);
            item.SetTextLocation(controlLocation);
            item.SetDataRectangle(dataLocation, dataSize);

            item.TextFont = FormConfigBase.GetControlFont(item.TextFont, this.Config.ContainerWidth);
            item.DataFont = FormConfigBase.GetControlFont(item.DataFont, this.Config.ContainerWidth);
            item.TextPadding = FormConfigBase.GetControlPadding(item.TextPadding, this.Config.ContainerWidth);
            item.TextHelpSpace = FormConfigBase.GetControlCoord(item.TextHelpSpace, this.Config.ContainerWidth);
            // The window opens at the cursor and is modal to this form.
            var frm = new WindowOptionsForm(item);
            frm.OptionsChanged += (s, args) => Frm_OptionsChanged(idx, args);
            frm.Location = Cursor.Position;
            frm.ShowDialog(this);
        }

        /// <summary>
        /// Copies the edited item over the stored one and converts it back to config units. The
        /// same style is then copied to every selected item, and everything is laid out again.
        /// </summary>
        private void Frm_OptionsChanged(int index, WindowOptionsForm.OptionsChangedEventArgs e)
        {
            var item = this._panel.CurrentOptions.PanelItems[index];
            Reflection.CopyProperties((FormConfigCustomPanel.CustomPanelOptions.PanelItem)e.ObjectChanged, item, null);

            // The (int) casts truncate fractional control coordinates, so 12.7 becomes 12 before
            // conversion to config units.
            var textLocation = FormConfigBase.GetConfigLocation((int)item.TextLocationX, (int)item.TextLocationY, this.Config.ContainerWidth);
            var dataLocation = FormConfigBase.GetConfigLocation((int)item.DataLocationX, (int)item.DataLocationY, this.Config.ContainerWidth);
            var dataSize = FormConfigBase.GetConfigSize((int)item.DataWidth, (int)item.DataHeight, this.Config.ContainerWidth);
            item.SetTextLocation(textLocation);
            item.SetDataRectangle(dataLocation, dataSize);
            item.TextFont = FormConfigBase.GetConfigFont(item.TextFont, this.Config.ContainerWidth);
            item.DataFont = FormConfigBase.GetConfigFont(item.DataFont, this.Config.ContainerWidth);
            item.TextPadding = FormConfigBase.GetConfigPadding(item.TextPadding, this.Config.ContainerWidth);
            item.TextHelpSpace = FormConfigBase.GetConfigCoord(item.TextHelpSpace, this.Config.ContainerWidth);

            var skip = new string[6] { "Node", "TextLocationX", "TextLocationY", "DataLocationX", "DataLocationY", "Tag" };

            // Style changes, in config units as converted above, also go to every selected item,
            // except for identity and position.
            foreach (var panelItem in this._panel.CurrentOptions.PanelItems)
            {
                if (this._resizer.SelectedItems.Contains(panelItem.Node.Label))
                {
                    // The edited item is included when it is itself selected, in which case it is
                    // copied onto itself.
                    Reflection.CopyProperties(item, panelItem, skip);
                }
            }
            this.ApplyConfig();
            this.ModifyAspect();
        }

        /// <summary>
        /// Builds the title-bar menu entries: the design-mode toggle and the panel options entry,
        /// which is also kept in a field.
        /// </summary>
        public override List<ToolStripMenuItem> GetWindowOptions()
        {
            this._customPanelParamsOption = new ToolStripMenuItem("Panel items options", null, customPanelParamsOption_Clicked);
            this._customPanelParamsOption.Enabled = true;

            return new List<ToolStripMenuItem>()
                    {
                        new ToolStripMenuItem("Start design mode", null, TitleBarToggleDesignMode_Clicked)
                        , _customPanelParamsOption
                    };
        }

        /// <summary>
        /// Both imports live in user32, so they exist only where that library does.
        /// PreFilterMessage catches the load failure.
        /// </summary>
        [DllImport("user32.dll")]
        private static extern IntPtr WindowFromPoint(Point p);

        [DllImport("user32.dll")]
        private static extern IntPtr SendMessage(IntPtr hWnd, int Msg, IntPtr wParam, IntPtr lParam);

        /// <summary>
        /// Passes this form to the inherited RequestObjectPropertiesCopied. Incoming items are
        /// applied by EvalObjectPropertiesCopiedRequest at the index recorded by the last
        /// right-click.
        /// </summary>
        private void customPanelItemRequestFrom_Clicked(object sender, EventArgs e)
        {
            this.RequestObjectPropertiesCopied(this);
        }

        /* Right click on textLabel*/
        private void customPanelItemSendTo_Clicked(object sender, EventArgs e)
        {
            // Nothing is sent when the last right-clicked label was not found.
            if (this._sendToPageMaxValue == -1)
            {
                return;
            }

            // A separate PanelItem is filled from the stored one and handed to the base form.
            var source_item = new FormConfigCustomPanel.CustomPanelOptions.PanelItem();
            Reflection.CopyProperties(this._panel.CurrentOptions.PanelItems[this._sendToPageMaxValue], source_item, null);

            //sending in parent form
            this.SetObjectPropertiesCopied(source_item);
        }

        /// <summary>
        /// Decides before the click whether it may change the value. Outside design mode it always
        /// may. In design mode only a check box that is already the resizer target, with its data
        /// control targeted, may change. The first click on another check box only selects it. The
        /// resize boxes are shown in every case.
        /// </summary>
        private void Chkparent_MouseDown(Object sender, TreeNode node) // Show mod for check box
        {
            var is_chk_design_mode = this._resizer.DesignMode;

            if (is_chk_design_mode == false)
            {
                ((CustomPanelDataCheckBox)sender).SkipMod = false;
            }
            else
            {
                var isTargetControl = this._resizer.GetTargetItemName() == node.Label;
                if (!isTargetControl)
                {
                    ((CustomPanelDataCheckBox)sender).SkipMod = true;
                }
                else if (!this._resizer.IsTargetData())
                {
                    ((CustomPanelDataCheckBox)sender).SkipMod = true;
                }
                else
                {
                    ((CustomPanelDataCheckBox)sender).SkipMod = false;
                }
            }

            // Check boxes can be moved and resized in both directions.
            this._resizer.ShowResizeBoxes(((CustomPanelDataCheckBox)sender), ResizeControl.BoxMode.ALL);//ShowMod

        }

        /// <summary>
        /// Combo boxes and up-downs can be moved and resized in width only, captions can only be
        /// moved, and measurement labels get all handles.
        /// </summary>
        private void Cmbparent_MouseClick(object sender, MouseEventArgs e) // Show mod for combobox
        {
            this._resizer.ShowResizeBoxes((CustomPanelDataComboBox)sender, ResizeControl.BoxMode.WIDTH_AND_MOVE);
        }

        private void Numparent_MouseClick(object sender, MouseEventArgs e) // Show mod for numeric up down
        {
            this._resizer.ShowResizeBoxes((CustomPanelDataNumericUpDown)sender, ResizeControl.BoxMode.WIDTH_AND_MOVE);
        }

        private void Ctrl_Label_MouseClick(object sender, MouseEventArgs e) // Show mod for txtlabel
        {
            this._resizer.ShowResizeBoxes((CustomPanelTextLabel)sender, ResizeControl.BoxMode.ONLY_MOVE);
        }

        private void Ctrl_Label_Data_MouseClick(object sender, MouseEventArgs e) // Show mod for data
        {
            this._resizer.ShowResizeBoxes((CustomPanelDataLabel)sender, ResizeControl.BoxMode.ALL);
        }

        /// <summary>
        /// Stores the user's new value in the tree node without a suffix and queues it for writing
        /// under the node's label.
        /// </summary>
        private void NumericUpDown1_ValueModified(object sender, TreeNode node, T_CHARACTERISTIC measure)    /* changed value */
        {
            var currVal = ((CustomPanelDataNumericUpDown)sender).CurrentValue;

            node.UpdateAdjustableValue(measure, currVal, "");

            this.AdjustablesToWrite.Add(new AdjustableToWrite(node.Label, currVal));
        }

        private void CustomPanelCombobox_SelectedIndexChanged(object sender, TreeNode node, T_CHARACTERISTIC measure)     /* changed index */
        {
            // Ignores the changes caused by SetComboBoxText rebinding and by values the program sets
            // with SkipMod on, such as a value read from the ECU.
            if (this._comboBoxUpdate || ((CustomPanelDataComboBox)sender).SkipMod)
            {
                return;
            }

            // SelectedValue is the dictionary key, the raw combo value, so the untranslated value
            // is written.
            var selected = ((CustomPanelDataComboBox)sender).SelectedValue.ToString();

            node.UpdateAdjustableValue(measure, selected, "");

            this.AdjustablesToWrite.Add(new AdjustableToWrite(node.Label, selected));

        }

        /// <summary>
        /// Writes a value only when MouseDown left SkipMod off and IsSet() returns true. The
        /// physical value is looked up from IsTrue(), and an empty result writes nothing.
        /// </summary>
        private void CustomPanelCheckBox_MouseClick(object sender, TreeNode node, T_CHARACTERISTIC measure)
        {
            var skip_mod = ((CustomPanelDataCheckBox)sender).SkipMod;
            if (!skip_mod)
            {
                var checked_val = ((CustomPanelDataCheckBox)sender).IsSet();

                if (checked_val)
                {
                    var selected = measure.Combo_Value_Get_CheckBox_Phys(((CustomPanelDataCheckBox)sender).IsTrue());

                    if (!string.IsNullOrEmpty(selected))
                    {
                        node.UpdateAdjustableValue(measure, selected, "");

                        this.AdjustablesToWrite.Add(new AdjustableToWrite(node.Label, selected));
                    }
                }
            }
        }

        /// <summary>
        /// Applies a dependency to items whose label equals dep_item.Name. Unless vis_only is set,
        /// a non-empty LoadValue is pushed to a VALUE adjustable that is not ASCII, stored in the
        /// node and queued. Visibility and enabled state are set for every match.
        /// </summary>
        public override void AdjustDep(DepItem dep_item, bool vis_only = false)
        {
            foreach (var item in this.Config.Items)
            {
                var change = dep_item.Name == item.Label;

                if (!change)
                {
                    continue;
                }

                if (!vis_only)
                {
                    if (dep_item.LoadValue != "")
                    {
                        if (!item.IsMeasurement)
                        {
                            var selVal = dep_item.LoadValue;
                            var measure = _current_asap2.Get_AdjustableObject(item.Label);

                            if (measure != null)
                            {
                                if (measure.Is_Type_ASCII == false)
                                {
                                    if (measure.Is_Type_VALUE)
                                    {
                                        // The control type is chosen with the same tests that Add
                                        // used when building the item, so each cast matches the
                                        // control that was created.
                                        if (measure.Is_Combo() && measure.Could_Be_CheckBox())
                                        {
                                            ((CustomPanelDataCheckBox)this._resizer.GetItemData(item.Label)).SetState(measure.Combo_Value_Is_CheckBox_True(selVal));
                                        }
                                        else if (measure.Is_Combo())
                                        {
                                            ((CustomPanelDataComboBox)this._resizer.GetItemData(item.Label)).SetSelectedValue(selVal);
                                        }
                                        else
                                        {
                                            ((CustomPanelDataNumericUpDown)this._resizer.GetItemData(item.Label)).SetText(selVal);
                                        }
                                        // The node is updated and the write is queued for each
                                        // matching item with a non-empty load value.
                                        item.UpdateAdjustableValue(measure, selVal, "");

                                        this.AdjustablesToWrite.Add(new AdjustableToWrite(item.Label, selVal));
                                    }
                                }
                            }
                        }
                    }
                }
                this._resizer.SetVisible(item.Label, dep_item.Visible);
                this._resizer.SetEnabled(item.Label, dep_item.Enabled);
            }
        }

        /// <summary>
        /// Accepts a drop of exactly one tree node. DragEventArgs X and Y are screen coordinates,
        /// and AddNode converts them to panel coordinates.
        /// </summary>
        public override void BaseForm_DragDrop(object sender, DragEventArgs e)
        {
            if (this._release)
            {
                return;
            }

            var nodes = BaseForm.DragEventArgsToASAP2TreeNodes(e);

            /* check if number of nodes is 1*/
            if (nodes.Count != 1)
            {
                MessageBox.Show("To many tree items");
                return;
            }

            this.AddNodes(nodes, new Point(e.X, e.Y));
        }

        /// <summary>
        /// Shows a read measurement in the matching data labels. Combo values are translated and
        /// others are trimmed. Any exception ends the loop without a message, so later items are
        /// not updated in that call.
        /// </summary>
        public override void UpdateMeasurementReadValue(MeasurementRead item)
        {
            try
            {
                foreach (var t in this.Config.Items)
                {
                    if (!t.IsMeasurement)
                        continue;
                    if (t.Label != item.Section.P_Name)
                        continue;

                    t.UpdateMeasurementValue(item.Section, item.Values);

                    var ctrl = this._resizer.GetItemData(t.Label);

                    // A combo measurement is displayed through the translator when one exists.
                    if (t.IsCombo)
                        ((CustomPanelDataLabel)ctrl).Text = this._translator == null ? t.Value : this._translator.GetLBL(t.Value);
                    else ((CustomPanelDataLabel)ctrl).Text = t.Value.Trim();
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Restores a saved measurement value into matching nodes and labels. Unlike the read path,
        /// exceptions are not caught here.
        /// </summary>
        public override void RestoreMeasurementValueItem(MeasurementValueItem measurement_value_item)
        {

            foreach (var item in this.Config.Items)
            {
                if (!item.IsMeasurement)
                {
                    continue;
                }
                if (item.Label != measurement_value_item.Name)
                {
                    continue;
                }

                var measure = _current_asap2.Get_MeasurementObject(item.Label);
                if (measure == null)
                {
                    continue;
                }

                /*do we use 0 position of phys values array for now..*/
                item.UpdateMeasurementValue(measure, measurement_value_item.PhysValues[0]);
                var ctrl = this._resizer.GetItemData(item.Label);

                if (item.IsCombo)
                    ((CustomPanelDataLabel)ctrl).Text = this._translator == null ? item.Value : this._translator.GetLBL(item.Value);
                else ((CustomPanelDataLabel)ctrl).Text = item.Value.Trim();
            }
        }

        /// <summary>
        /// Lists every VALUE adjustable on the panel for reading. ASCII adjustables are read as map
        /// vectors instead, and measurements are not included.
        /// </summary>
        public override AdjustableToReadCollection CollectAdjustablesToRead()
        {
            AdjustableToReadCollection collection = new AdjustableToReadCollection();

            if (this._current_asap2 != null) //at first check if we have asap2 file
            {
                foreach (var ctrl in this.Config.Items)
                {
                    var adjust = this._current_asap2.Get_AdjustableObject(ctrl.Label);
                    if (adjust != null && adjust.Is_Type_VALUE)
                    {
                        collection.Add(new AdjustableToRead(ctrl.Label));
                    }
                }
            }

            return collection;
        }

        /// <summary>
        /// ASCII adjustables are read as map vectors built from their O_ASCII.C section.
        /// </summary>
        public override MapVectorToReadCollection CollectAdjustableMapVectorsToRead()
        {
            MapVectorToReadCollection collection = new MapVectorToReadCollection();

            if (this._current_asap2 != null) //at first check if we have asap2 file
            {
                foreach (var ctrl in this.Config.Items)
                {
                    var adjust = this._current_asap2.Get_AdjustableObject(ctrl.Label);
                    if (adjust != null && adjust.Is_Type_ASCII)
                    {
                        collection.Add(MapVectorToRead.BuildItem(adjust.O_ASCII.C));
                    }
                }
            }

            return collection;
        }

        //calibration 2
        public override CalibrationItemCollection CollectCalibration2Items()
        {
            // Builds calibration items from each node's displayed Value. The " (Mod)" marker is
            // removed, the text is trimmed, and for ASCII the trailing NUL characters are dropped.
            // For example, "12.5 (Mod)" is stored as "12.5" with the node's unit.
            CalibrationItemCollection collection = new CalibrationItemCollection();

            if (this._current_asap2 != null) //at first check if we have asap2 file
            {
                foreach (var node in this.Config.Items)
                {
                    var adjust = this._current_asap2.Get_AdjustableObject(node.Label);
                    if (adjust != null)
                    {
                        if (adjust.Is_Type_VALUE || adjust.Is_Type_ASCII)
                        {
                            var value = node.Value.Replace(" (Mod)", "").Trim();
                            if (adjust.Is_Type_ASCII)
                            {
                                value = value.TrimEnd('\0');
                            }
                            collection.Add(new CalibrationItem(node.Label, value, node.Unit));

                        }
                    }
                }
            }

            return collection;
        }

        /// <summary>
        /// Restores one calibration value into the node with the same label and queues a write. The
        /// loop body runs at most once because it ends in break. Only PhysValues[0] is used.
        /// </summary>
        public override void RestoreCalibration2Item(CalibrationItem calibration_item, bool add_mod_suffix)
        {
            foreach (TreeNode item in this.Config.Items)
            {
                if (item.Label != calibration_item.Name)
                {
                    continue;
                }

                var adjust = this._current_asap2.Get_AdjustableObject(item.Label);
                while (adjust != null)
                {
                    if (adjust.Is_Type_ASCII)
                    {
                        var text = calibration_item.PhysValues[0].Trim();
                        if (add_mod_suffix)
                        {
                            // The displayed text gets " (Mod)" when the value is marked as changed
                            // and a single space otherwise. The map vector write uses the trimmed
                            // text without either.
                            item.Value = text + " (Mod)";
                        }
                        else
                        {
                            item.Value = text + " ";
                        }

                        this.MapVectorsToWrite.Add(MapVectorToWrite.BuildWriteItem(adjust.O_ASCII, text));
                    }
                    else if (adjust.Is_Type_VALUE)
                    {
                        // The returned value is shown in the node and set into the control while
                        // SkipMod is raised, so the control's own change handlers do not queue a
                        // second write.
                        var value = item.UpdateAdjustableValue(adjust, calibration_item.PhysValues[0], add_mod_suffix ? " (Mod)" : "");
                        item.Value = value;
                        if (adjust.Is_Combo() && adjust.Could_Be_CheckBox())
                        {
                            ((CustomPanelDataCheckBox)this._resizer.GetItemData(item.Label)).SetState(
                                adjust.Combo_Value_Is_CheckBox_True(value));
                        }
                        else if (adjust.Is_Combo())
                        {
                            var ctrl = this._resizer.GetItemData(item.Label);
                            ((CustomPanelDataComboBox)ctrl).SkipMod = true;
                            ((CustomPanelDataComboBox)ctrl).SetSelectedValue(value);
                            ((CustomPanelDataComboBox)ctrl).SkipMod = false;
                        }
                        else
                        {
                            var ctrl = this._resizer.GetItemData(item.Label);
                            ((CustomPanelDataNumericUpDown)ctrl).SkipMod = true;
                            ((CustomPanelDataNumericUpDown)ctrl).Text = value;
                            ((CustomPanelDataNumericUpDown)ctrl).SkipMod = false;
                        }
                        this.AdjustablesToWrite.Add(new AdjustableToWrite(item.Label, value), true);
                    }
                    break;
                }
            }
        }

        /// <summary>
        /// Lists every non-ASCII adjustable's current value for writing, with a trailing " (Mod)"
        /// removed, so "3 (Mod)" is written as "3".
        /// </summary>
        public override AdjustableToWriteCollection ConvertValuesToAdjustablesToWrite()
        {
            AdjustableToWriteCollection collection = new AdjustableToWriteCollection();

            if (this._current_asap2 != null) //at first check if we have asap2 file
            {
                foreach (var node in this.Config.Items)
                {
                    var adjust = this._current_asap2.Get_AdjustableObject(node.Label);

                    if (adjust != null)
                    {
                        var value = node.Value;
                        if (value.EndsWith(" (Mod)"))
                        {
                            value = value.Replace(" (Mod)", "");
                        }
                        if (adjust.Is_Type_ASCII == false)
                        {
                            collection.Add(new AdjustableToWrite(node.Label, value));
                        }
                    }
                }
            }

            return collection;
        }

        /// <summary>
        /// This form contributes no map vectors to a full write.
        /// </summary>
        public override MapVectorToWriteCollection ConvertValuesToMapVectorsToWrite()
        {
            return new MapVectorToWriteCollection();
        }

        /// <summary>
        /// Applies a read VALUE adjustable to the matching nodes and controls. The control type
        /// follows the read section's combo and check-box tests. With add_to_write_list set, the
        /// node gets the " (Mod)" suffix and the value is queued again.
        /// </summary>
        public override void UpdateAdjustableReadValue(AdjustableRead item, bool add_to_write_list)
        {
            foreach (var t in this.Config.Items)
            {
                if (t.Label != item.Section.P_Name)
                    continue;
                if (!item.Section.Is_Type_VALUE)
                    continue;


                var value = t.UpdateAdjustableValue(item.Section, item.Values, add_to_write_list ? " (Mod)" : "");

                t.Value = value;

                if (item.Section.Is_Combo() && item.Section.Could_Be_CheckBox())
                {
                    var ctrl = this._resizer.GetItemData(t.Label);
                    var asp2_item = this._current_asap2.Get_AdjustableObject(t.Label);
                    if (asp2_item != null)
                    {
                        try
                        {
                            ((CustomPanelDataCheckBox)ctrl).SetState(asp2_item.Combo_Value_Is_CheckBox_True(value));
                        }
                        catch (Exception){}
                    }
                }
                else if (item.Section.Is_Combo())
                {
                    var ctrl = this._resizer.GetItemData(t.Label);
                    ((CustomPanelDataComboBox)ctrl).SkipMod = true;
                    ((CustomPanelDataComboBox)ctrl).SetSelectedValue(value);
                    ((CustomPanelDataComboBox)ctrl).SkipMod = false;
                }
                else
                {
                    var ctrl = this._resizer.GetItemData(t.Label);
                    ((CustomPanelDataNumericUpDown)ctrl).SkipMod = true;
                    ((CustomPanelDataNumericUpDown)ctrl).Text = value;
                    ((CustomPanelDataNumericUpDown)ctrl).SkipMod = false;
                }

                if (add_to_write_list)
                    this.AdjustablesToWrite.Add(new AdjustableToWrite(t.Label, value));
            }


        }

        /// <summary>
        /// Converts the read bytes to text with CommonLib.Utils.Convert.GetString and returns it as
        /// a one-element phys_values array. With add_to_write_list set, the node is marked " (Mod)"
        /// and a map vector write is queued.
        /// </summary>
        public override void UpdateMapVectorReadValue(MapVectorRead item, bool add_to_write_list, ref string[] phys_values)
        {
            foreach (var t in this.Config.Items)
            {
                if (t.Label != item.Name)
                    continue;

                var hex_text = CommonLib.Utils.Convert.GetString(item.Values);
                // phys_values is replaced for each matching item, so the caller receives the text
                // of the last match.
                phys_values = new string[1] { hex_text };

                if (!add_to_write_list)
                {
                    t.Value = hex_text;
                    continue;
                }

                t.Value = hex_text + " (Mod)";

                var measure = _current_asap2.Get_AdjustableObject(t.Label);
                this.MapVectorsToWrite.Add(MapVectorToWrite.BuildWriteItem(measure.O_ASCII, hex_text));
            }
        }

        /// <summary>
        /// Nothing to refresh here, because values are pushed in by the update methods.
        /// </summary>
        public override void RefreshData()
        {
        }

        /// <summary>
        /// When the connection drops, every measurement node is cleared. Adjustable values stay,
        /// and nothing happens on connect.
        /// </summary>
        public override void UpdateConnectedStatus(bool ecu_connected)
        {
            if (ecu_connected == false)
                foreach (var t in this.Config.Items)
                {
                    if (t.IsMeasurement)
                    {
                        t.ClearMeasurement();
                    }
                }
        }
    }
}
