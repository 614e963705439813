/*
 * Shows the value of one measurement in a single LED-style control, titled with that measurement's
 * name and unit. The constructor sets the title from the first config item, creates the control
 * and copies the saved options onto it. It then converts the size-dependent options between config
 * units and control units relative to the container width. Readings update the config node, and
 * RefreshData or RestoreMeasurementValueItem push the node's value and its translated label to the
 * control. Options changed in the window are written back to the config through
 * WindowOptionsChanged and CollectConfig.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.Drawing;
using MyApp.FormConfig;
using ASAP2Lib;
using ASAP2Lib.Sections;
using CommonLib;
using CommonLibVB;

namespace MyApp.BaseForm
{
    public class LedDisplayForm : MyApp.BaseForm.BaseForm
    {
        /// <summary>
        /// Created in the constructor and filled from CurrentLedDisplayOptions.
        /// </summary>
        private MyApp.BaseForm.Controls.LedDisplayControl _led_display_control;

        public override Size GetDefaultSize()
        {
            return new Size(530, 440);
        }

        public LedDisplayForm(ASAP2Lib.ASAP2 p_current_asap2, int send_to_page_max_value, MyApp.FormConfig.IFormConfig config) :
            base(p_current_asap2, send_to_page_max_value)
        {
            Config = (FormConfigLedDisplay)config.Clone();

            // An empty config gets the resource title and no unit. Otherwise the title and unit
            // come from the first item's measurement, or the default title if that label is not in
            // the ASAP2.
            if (Config.Items.Count() == 0)
            {
                Config.Title = Properties.Resources.Name;
                TitleUnitText = "";
            }
            else
            {
                // Config.Items must be a List<TreeNode> at runtime, or this cast throws
                // InvalidCastException.
                T_MEASUREMENT m = _current_asap2.Get_MeasurementObject(((System.Collections.Generic.List<ASAP2_SectionsForm.TreeNode>)(Config.Items))[0].Label);

                if (m == null)
                {
                    Config.Title = Properties.Resources.Default;
                    TitleUnitText = "";
                }
                else
                {
                    Config.Title = m.P_Name;
                    TitleUnitText = m.Get_Unit();
                }
            }

            _led_display_control = new MyApp.BaseForm.Controls.LedDisplayControl() { Dock = DockStyle.Fill };
            _led_display_control.Init();

            FormConfigLedDisplay.LedDisplayOptions options = ((FormConfigLedDisplay)(Config)).CurrentLedDisplayOptions;

            // All matching properties are copied first. The scaled font, margin and radius are
            // then overwritten by one of the two conversions below.
            Reflection.CopyProperties(options, _led_display_control);

            // When UpgradeValue is 0, the control's current values are taken as correct and
            // converted into config units. Any other value means the config already holds config
            // units, which are scaled onto the control. Setting it to 7 afterwards sends the next
            // load down the config-to-control path.
            if (options.UpgradeValue == 0)
            {
                AdjustFromControlToConfig(_led_display_control, options);
            }
            else
            {
                AdjustFromConfigToControl(options, _led_display_control, Config.ContainerWidth);
            }
            options.UpgradeValue = 7;

            panelBase.Controls.Add(_led_display_control);
            UpdateFormTitleAndCommonProperties();

            _menu_main__rename_Disable();
        }

        /// <summary>
        /// Rescales the font, margin and corner radius for a new panel width, keeping their size
        /// relative to the panel.
        /// </summary>
        public override void ScaleContent(int panel_width)
        {
            AdjustFromConfigToControl(((FormConfigLedDisplay)(Config)).CurrentLedDisplayOptions, _led_display_control, panel_width);
        }

        /// <summary>
        /// Converts the three size-dependent options from config units to control units at the
        /// given width. AdjustFromControlToConfig is the reverse and always uses
        /// Config.ContainerWidth.
        /// </summary>
        public void AdjustFromConfigToControl(MyApp.FormConfig.FormConfigLedDisplay.LedDisplayOptions options,
            MyApp.BaseForm.Controls.LedDisplayControl m, int panel_width)
        {
            m.PhysValueFont = FormConfigBase.GetControlFont(options.PhysValueFont, panel_width);
            m.ShapeMargin = FormConfigBase.GetControlCoord(options.ShapeMargin, panel_width);
            m.RoundCornerRadius = FormConfigBase.GetControlCoord(options.RoundCornerRadius, panel_width);
        }

        public void AdjustFromControlToConfig(MyApp.BaseForm.Controls.LedDisplayControl m, MyApp.FormConfig.FormConfigLedDisplay.LedDisplayOptions options)
        {
            options.PhysValueFont = FormConfigBase.GetConfigFont(m.PhysValueFont, Config.ContainerWidth);
            options.ShapeMargin = FormConfigBase.GetConfigCoord(m.ShapeMargin, Config.ContainerWidth);
            options.RoundCornerRadius = FormConfigBase.GetConfigCoord(m.RoundCornerRadius, Config.ContainerWidth);
        }

        public override List<ToolStripMenuItem> GetWindowOptions()
        {
            List<ToolStripMenuItem> tools = new List<ToolStripMenuItem>();

            ToolStripMenuItem localeSub = new ToolStripMenuItem(Properties.Resources.WindowOptionsCaption, null, OptionsItem_Click);

            tools.Add(localeSub);

            return tools;
        }

        public override void WindowOptionsChanged()
        {
            // After the options dialog, the control holds the new values. They are converted back
            // into config units, and the control is repainted.
            AdjustFromControlToConfig(_led_display_control, ((FormConfigLedDisplay)(Config)).CurrentLedDisplayOptions);
            _led_display_control.Invalidate();
        }

        public override void CollectConfig()
        {
            // The order matters here: the raw copy also writes the three scaled properties, and
            // the conversion that follows replaces them with config-unit values.
            Reflection.CopyProperties(_led_display_control, ((FormConfigLedDisplay)(Config)).CurrentLedDisplayOptions);

            AdjustFromControlToConfig(_led_display_control, ((FormConfigLedDisplay)(Config)).CurrentLedDisplayOptions);
        }

        public override void AddNode(ASAP2_SectionsForm.TreeNode node)
        {
            if (node == null)
            {
                return;
            }

            if (node.HasChildren)
            {
                //Without Folders
                return;
            }

            if (!node.IsMeasurement)
            {
                return;
            }

            // Dropping the node that is already shown does nothing.
            if (Config.Items.Contains(node))
            {
                return;
            }
            else
            {
                T_MEASUREMENT m = _current_asap2.Get_MeasurementObject(node.Label);

                if (m == null)
                {
                    return;
                }

                // The title follows the newly shown measurement and is refreshed before the node
                // is stored.
                Config.Title = m.P_Name;
                TitleUnitText = m.Get_Unit();
                UpdateFormTitleAndCommonProperties();

                // Config.Items is kept to one entry here: the first node is added, and each later
                // one replaces index 0.
                if (Config.Items.Count() == 0)
                {
                    ((System.Collections.Generic.List<ASAP2_SectionsForm.TreeNode>)(Config.Items)).Add(node);
                }
                else
                {
                    ((System.Collections.Generic.List<ASAP2_SectionsForm.TreeNode>)(Config.Items))[0] = node;
                }
            }

            _led_display_control.Init();

            base.AddNode(node);
        }
        public override void BaseForm_DragDrop(object sender, DragEventArgs e)
        {
            ASAP2_SectionsForm.TreeNodes nodes = BaseForm.DragEventArgsToASAP2TreeNodes(e);

            AddNodes(nodes);
        }

        public override void UpdateMeasurementReadValue(M48Lib.Communication.Data.MeasurementRead item)
        {
            // Any exception from the lookup or from decoding the reading is discarded, so a bad
            // reading never reaches the caller.
            try
            {
                ASAP2_SectionsForm.TreeNode node = Config.Items.FindMeasurementByLabel(item.Section.P_Name);

                if (node != null)
                {
                    node.UpdateMeasurementValue(item.Section, item.Values);
                }
            }
            catch (Exception)
            {
                //Supressed
            }
        }

        public override void RefreshData()
        {
            // Items whose label is missing from the ASAP2 are skipped. If several items exist,
            // each SetValue overwrites the previous one, so the last valid item is shown.
            foreach (ASAP2_SectionsForm.TreeNode node in Config.Items)
            {
                if (_current_asap2.Get_MeasurementObject(node.Label) == null)
                {
                    continue;
                }

                // The translator's label for the value is shown alongside it, or an empty string
                // when no translator is set.
                _led_display_control.SetValue(node.Value, _translator != null ? _translator.GetLBL(node.Value) : "");
            }
        }

        public override void RestoreMeasurementValueItem(MyApp.MeasurementValue.MeasurementValueItem measurement_value_item)
        {
            ASAP2_SectionsForm.TreeNode node = Config.Items.FindMeasurementByLabel(measurement_value_item.Name);

            if (node != null)
            {
                //restore the Value & updateVariables
                T_MEASUREMENT m = _current_asap2.Get_MeasurementObject(node.Label);

                if (m == null)
                {
                    return;
                }

                // Only the first physical value is restored, and it is shown immediately rather
                // than on the next RefreshData.
                node.UpdateMeasurementValue(m, measurement_value_item.PhysValues[0]);

                _led_display_control.SetValue(node.Value, _translator != null ? _translator.GetLBL(node.Value) : "");
            }
        }

        public override void UpdateConnectedStatus(bool ecu_connected)
        {
            // Only a disconnect changes the display, through the parameterless SetValue.
            // Reconnecting leaves the control as it is until new values arrive.
            if (!ecu_connected)
            {
                _led_display_control.SetValue();
            }
        }

        private void OptionsItem_Click(object sender, EventArgs e)
        {
            // Opens the options for LedDisplayOptions on the control. Changes come back through
            // WindowOptionsChanged.
            HandleWindowOptions<MyApp.FormConfig.FormConfigLedDisplay.LedDisplayOptions>(_led_display_control);
        }
    }
}
