/*
 * Shows one ASAP2 measurement on a dial control that fills the form's base panel, using that
 * measurement's limits, display format and unit. The first entry of Config.Items selects the
 * measurement: the constructor, RebuildList and AddNode look it up in _current_asap2 and call Init
 * on the control. When there is no item or no matching measurement, they fall back to a 0 to 100
 * range with "F2" format. Style values are kept twice: the meter holds sizes for the current
 * panel, while the config's AdvGaugeOptions holds them relative to Config.ContainerWidth, and the
 * two Adjust methods convert between the two.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using ASAP2Lib;
using static ASAP2Lib.ASAP2_SectionsForm;
using CommonLib;
using CommonLib.MaxMeters2;
using M48Lib.Communication.Data;
using MyApp.FormConfig;
using AdvGaugeControl = MyApp.BaseForm.Controls.AdvGaugeControl;
using TreeNode = ASAP2Lib.ASAP2_SectionsForm.TreeNode;

namespace MyApp.BaseForm
{
    public class AdvGaugeForm : BaseForm
    {
        /// <summary>
        /// Dial control created in the constructor; its meterEx1 carries every style property that
        /// AdvGaugeOptions mirrors and the Adjust methods convert.
        /// </summary>
        private AdvGaugeControl advGaugeControl1;

        public override Size GetDefaultSize()
        {
            // Gives a 380 by 380 client area plus a border on each side, with the title bar added
            // to the height only; with a border of 4 and a title bar of 30 the result is 388 by
            // 418.
            return new Size(380 + CalculatedBorderSize()*2, 380 + CalculatedBorderSize()*2 + TitleBarHeight());
        }

        public AdvGaugeForm(ASAP2 p_current_asap2, int send_to_page_max_value, IFormConfig config)
            : base(p_current_asap2, send_to_page_max_value)
        {
            // The clone is cast to FormConfigAdvGauge, so a config of any other type throws here
            // before any control is built.
            Config = (IFormConfig)(FormConfigAdvGauge)((ICloneable)config).Clone();
            advGaugeControl1 = new AdvGaugeControl();
            advGaugeControl1.Dock = DockStyle.Fill;
            // Three fallbacks lead to the same 0 to 100 "F2" dial: no item selected, no A2L data
            // loaded, or the item's label not found in the loaded data.
            if (Config.Items.Count() == 0)
            {
                Config.Title = "A2B Asistan";
                TitleUnitText = "";
                advGaugeControl1.Init(0, 100, "F2", "");
            }
            else
            {
                if (_current_asap2 == null)
                {
                    Config.Title = "Please load A2L File";
                    TitleUnitText = "";
                    advGaugeControl1.Init(0, 100, "F2", "");
                }
                else
                {
                    // Only the first item drives the dial; any further items are ignored here.
                    var measurement = _current_asap2.Get_MeasurementObject(Config.Items[0].Label);
                    if (measurement == null)
                    {
                        Config.Title = "Please load A2L File";
                        TitleUnitText = "";
                        advGaugeControl1.Init(0, 100, "F2", "");
                    }
                    else
                    {
                        Config.Title = measurement.P_Name;
                        TitleUnitText = measurement.Get_Unit();
                        // Limits are narrowed to float for the control, and the measurement's
                        // format string is converted through Common.GetFormatExpressionForMaps
                        // before it reaches Init.
                        advGaugeControl1.Init((float)measurement.Get_LowerLimit(), (float)measurement.Get_UpperLimit(), Common.GetFormatExpressionForMaps(measurement.Get_FormatString()), measurement.Get_Unit());
                    }
                }
            }
            var options = ((FormConfigAdvGauge) Config).CurrentAdvGaugeOptions;
            // This bulk copy runs first; the branch below then rewrites the fonts, coordinates and
            // padding, so those end up sized for the panel rather than left as copied.
            Reflection.CopyProperties(options, advGaugeControl1.meterEx1, null);
            // An UpgradeValue of 0 marks options not yet stored in container-relative units. For
            // these, the margin is rebuilt from options.Margin and the control's current sizes are
            // converted into config units. Otherwise the stored config units are scaled onto the
            // control using ContainerWidth.
            if (options.UpgradeValue == 0)
            {
                advGaugeControl1.meterEx1.GaugeMargin = new PaddingF(options.Margin);
                AdjustFromControlToConfig(advGaugeControl1.meterEx1, options);
            }
            else
            {
                AdjustFromConfigToControl(options, advGaugeControl1.meterEx1, Config.ContainerWidth);
            }
            // Setting the marker means a later form built from this config takes the scaling
            // branch instead of converting again.
            options.UpgradeValue = 1;
            panelBase.Controls.Add(advGaugeControl1);
            UpdateFormTitleAndCommonProperties();
            _menu_main__rename_Disable();
        }

        public override void ScaleContent(int panel_width)
        {
            var options = ((FormConfigAdvGauge)Config).CurrentAdvGaugeOptions;
            // Rescales every size-dependent meter property from the stored relative values to the
            // new panel width, so the dial grows and shrinks with its container.
            AdjustFromConfigToControl(options, advGaugeControl1.meterEx1, panel_width);
        }

        /// <summary>
        /// Each font goes through GetControlFont, each length through GetControlCoord and the gauge
        /// margin through GetControlPadding, all against panel_width. A new sizing property on the
        /// meter must be added here and in AdjustFromControlToConfig, or it will not survive a save
        /// and reload.
        /// </summary>
        public void AdjustFromConfigToControl(FormConfigAdvGauge.AdvGaugeOptions options, AdvGaugeControl.MeterEx m, int panel_width)
        {
            m.BarNumbersFont = FormConfigBase.GetControlFont(options.BarNumbersFont, panel_width);
            m.ValueFont = FormConfigBase.GetControlFont(options.ValueFont, panel_width);
            m.ValueToCenterMargin = FormConfigBase.GetControlCoord(options.ValueToCenterMargin, panel_width);
            m.ArrowNeedleBeginBaseWidth = FormConfigBase.GetControlCoord(options.ArrowNeedleBeginBaseWidth, panel_width);
            m.ArrowNeedleEndBaseWidth = FormConfigBase.GetControlCoord(options.ArrowNeedleEndBaseWidth, panel_width);
            m.ArrowNeedleBeginToCenterDistance = FormConfigBase.GetControlCoord(options.ArrowNeedleBeginToCenterDistance, panel_width);
            m.ArrowNeedleEndToBorderDistance = FormConfigBase.GetControlCoord(options.ArrowNeedleEndToBorderDistance, panel_width);
            m.ArrowNeedleBorderSize = FormConfigBase.GetControlCoord(options.ArrowNeedleBorderSize, panel_width);
            m.ArrowCenterDotRadius = FormConfigBase.GetControlCoord(options.ArrowCenterDotRadius, panel_width);
            m.ArrowCenterDotBorderSize = FormConfigBase.GetControlCoord(options.ArrowCenterDotBorderSize, panel_width);
            m.BorderSize = FormConfigBase.GetControlCoord(options.BorderSize, panel_width);
            m.BorderInnerMargin = FormConfigBase.GetControlCoord(options.BorderInnerMargin, panel_width);
            m.BarsSize = FormConfigBase.GetControlCoord(options.BarsSize, panel_width);
            m.BarsLength = FormConfigBase.GetControlCoord(options.BarsLength, panel_width);
            m.BarsInnerMargin = FormConfigBase.GetControlCoord(options.BarsInnerMargin, panel_width);
            m.SubBarsSize = FormConfigBase.GetControlCoord(options.SubBarsSize, panel_width);
            m.SubBarsLength = FormConfigBase.GetControlCoord(options.SubBarsLength, panel_width);
            m.GaugeMargin = FormConfigBase.GetControlPadding(options.GaugeMargin, panel_width);
            m.GaugeExtension = FormConfigBase.GetControlCoord(options.GaugeExtension, panel_width);
            m.BottomValueHeight = FormConfigBase.GetControlCoord(options.BottomValueHeight, panel_width);
            m.BottomValueRightMargin = FormConfigBase.GetControlCoord(options.BottomValueRightMargin, panel_width);
            m.BottomValueFont = FormConfigBase.GetControlFont(options.BottomValueFont, panel_width);
            m.BottomValueSeparatorHeight = FormConfigBase.GetControlCoord(options.BottomValueSeparatorHeight, panel_width);
        }

        /// <summary>
        /// Inverse of AdjustFromConfigToControl, covering the same properties. It always divides
        /// against Config.ContainerWidth rather than a passed width, so the stored values stay
        /// relative to the container the config records.
        /// </summary>
        public void AdjustFromControlToConfig(AdvGaugeControl.MeterEx m, FormConfigAdvGauge.AdvGaugeOptions options)
        {
            options.BarNumbersFont = FormConfigBase.GetConfigFont(m.BarNumbersFont, Config.ContainerWidth);
            options.ValueFont = FormConfigBase.GetConfigFont(m.ValueFont, Config.ContainerWidth);
            options.ValueToCenterMargin = FormConfigBase.GetConfigCoord(m.ValueToCenterMargin, Config.ContainerWidth);
            options.ArrowNeedleBeginBaseWidth = FormConfigBase.GetConfigCoord(m.ArrowNeedleBeginBaseWidth, Config.ContainerWidth);
            options.ArrowNeedleEndBaseWidth = FormConfigBase.GetConfigCoord(m.ArrowNeedleEndBaseWidth, Config.ContainerWidth);
            options.ArrowNeedleBeginToCenterDistance = FormConfigBase.GetConfigCoord(m.ArrowNeedleBeginToCenterDistance, Config.ContainerWidth);
            options.ArrowNeedleEndToBorderDistance = FormConfigBase.GetConfigCoord(m.ArrowNeedleEndToBorderDistance, Config.ContainerWidth);
            options.ArrowNeedleBorderSize = FormConfigBase.GetConfigCoord(m.ArrowNeedleBorderSize, Config.ContainerWidth);
            options.ArrowCenterDotRadius = FormConfigBase.GetConfigCoord(m.ArrowCenterDotRadius, Config.ContainerWidth);
            options.ArrowCenterDotBorderSize = FormConfigBase.GetConfigCoord(m.ArrowCenterDotBorderSize, Config.ContainerWidth);
            options.BorderSize = FormConfigBase.GetConfigCoord(m.BorderSize, Config.ContainerWidth);
            options.BorderInnerMargin = FormConfigBase.GetConfigCoord(m.BorderInnerMargin, Config.ContainerWidth);
            options.BarsSize = FormConfigBase.GetConfigCoord(m.BarsSize, Config.ContainerWidth);
            options.BarsLength = FormConfigBase.GetConfigCoord(m.BarsLength, Config.ContainerWidth);
            options.BarsInnerMargin = FormConfigBase.GetConfigCoord(m.BarsInnerMargin, Config.ContainerWidth);
            options.SubBarsSize = FormConfigBase.GetConfigCoord(m.SubBarsSize, Config.ContainerWidth);
            options.SubBarsLength = FormConfigBase.GetConfigCoord(m.SubBarsLength, Config.ContainerWidth);
            options.GaugeMargin = FormConfigBase.GetConfigPadding(m.GaugeMargin, Config.ContainerWidth);
            options.GaugeExtension = FormConfigBase.GetConfigCoord(m.GaugeExtension, Config.ContainerWidth);
            options.BottomValueHeight = FormConfigBase.GetConfigCoord(m.BottomValueHeight, Config.ContainerWidth);
            options.BottomValueRightMargin = FormConfigBase.GetConfigCoord(m.BottomValueRightMargin, Config.ContainerWidth);
            options.BottomValueFont = FormConfigBase.GetConfigFont(m.BottomValueFont, Config.ContainerWidth);
            options.BottomValueSeparatorHeight = FormConfigBase.GetConfigCoord(m.BottomValueSeparatorHeight, Config.ContainerWidth);
        }

        /// <summary>
        /// Refreshes the title and dial after the A2L data or the item list changes. When no item
        /// is selected, only the title text is reset and the dial keeps its current range.
        /// </summary>
        public override void RebuildList()
        {
            if (Config.Items.Count() == 0)
            {
                Config.Title = "A2B Asistan";
                TitleUnitText = "";
            }
            else if (_current_asap2 == null)
            {
                Config.Title = "Please load A2L File";
                TitleUnitText = "";
                advGaugeControl1.Init(0, 100, "F2", "");
            }
            else
            {
                var measurement = _current_asap2.Get_MeasurementObject(Config.Items[0].Label);
                if (measurement == null)
                {
                    Config.Title = "Please load A2L File";
                    TitleUnitText = "";
                    advGaugeControl1.Init(0, 100, "F2", "");
                }
                else
                {
                    Config.Title = measurement.P_Name;
                    TitleUnitText = measurement.Get_Unit();
                    advGaugeControl1.Init((float)measurement.Get_LowerLimit(), (float)measurement.Get_UpperLimit(), Common.GetFormatExpressionForMaps(measurement.Get_FormatString()), measurement.Get_Unit());                
                }
            }
        }

        public override List<ToolStripMenuItem> GetWindowOptions()
        {
            // Three entries: edit styles, copy the whole style and paste a copied style.
            var options_list = new List<ToolStripMenuItem>
            {
                new ToolStripMenuItem(FormConfigAdvGauge.form_text_style_menu_item, null, ((sender, e) => { HandleWindowOptions<FormConfigAdvGauge.AdvGaugeOptions>(advGaugeControl1.meterEx1); })),
                new ToolStripMenuItem(FormConfigAdvGauge.form_text_copy_all_style, null, ((sender, e) =>
                {
                    // Fresh options are filled from the live meter, so the copied values are the
                    // control's current panel sizes, not container-relative ones.
                    var copied_styles = new FormConfigAdvGauge.AdvGaugeOptions();
                    Reflection.CopyProperties(advGaugeControl1.meterEx1, copied_styles, null);
                    SetObjectPropertiesCopied(copied_styles);
                })),
                new ToolStripMenuItem(FormConfigAdvGauge.form_text_paste_all_style, null, ((sender, e) =>{ RequestObjectPropertiesCopied(this); }))
            };
            return options_list;
        }

        public override void WindowOptionsChanged()
        {
            AdjustFromControlToConfig(advGaugeControl1.meterEx1, ((FormConfigAdvGauge)Config).CurrentAdvGaugeOptions);
        }

        public override void EvalObjectPropertiesCopiedRequest(object obj)
        {
            // A null paste request leaves the dial untouched and skips ModifyAspect.
            if (obj == null) return;
            try
            {
                // If the object is not AdvGaugeOptions, the cast throws and the user sees a
                // message, yet ModifyAspect below still runs.
                Reflection.CopyProperties((FormConfigAdvGauge.AdvGaugeOptions)obj, advGaugeControl1.meterEx1, null);
            }
            catch (Exception)
            {
                MessageBox.Show("Incompatible styles");
            }
            ModifyAspect();
        }

        public override void CollectConfig()
        {
            // Order matters: the bulk copy first writes raw control values into the options, then
            // the next call overwrites the sizing properties with container-relative ones.
            // Swapping the two lines would leave panel sizes in the saved config.
            Reflection.CopyProperties(advGaugeControl1.meterEx1, ((FormConfigAdvGauge)Config).CurrentAdvGaugeOptions, null);
            AdjustFromControlToConfig(advGaugeControl1.meterEx1, ((FormConfigAdvGauge)Config).CurrentAdvGaugeOptions);
        }

        public override void AddNode(TreeNode node)
        {
            // Nodes with children are skipped, as is any node that is not a measurement; only a
            // single leaf measurement can feed the dial.
            if (node == null)
                return;

            if (node.HasChildren)
                return;

            if (node.IsMeasurement)
            {
                // Dropping the node already shown does nothing.
                if (Config.Items.Contains(node))
                    return;

                // An unknown label returns before the title or the items are touched, so the
                // current dial stays as it was.
                var current_measurement = _current_asap2.Get_MeasurementObject(node.Label);
                if (current_measurement == null)
                    return;

                Config.Title = current_measurement.P_Name;
                TitleUnitText = current_measurement.Get_Unit();

                UpdateFormTitleAndCommonProperties();

                // Keeps at most one measurement through this path: the first drop adds it, and
                // later drops replace slot 0.
                if (Config.Items.Count() == 0)
                {
                    Config.Items.Add(node);
                }
                else
                {
                    Config.Items[0] = node;
                }

                advGaugeControl1.Init((float)current_measurement.Get_LowerLimit(), (float)current_measurement.Get_UpperLimit(), Common.GetFormatExpressionForMaps(current_measurement.Get_FormatString()), current_measurement.Get_Unit());
                // The base call runs only after the dial has been re-initialised for the new
                // measurement's range.
                base.AddNode(node);                
            }
        }

        public override void BaseForm_DragDrop(object sender, DragEventArgs e)
        {
            // A drop is converted to ASAP2 tree nodes and routed through AddNodes, so drag and
            // drop gets the same filtering as AddNode.
            TreeNodes nodes = DragEventArgsToASAP2TreeNodes(e);
            AddNodes(nodes);
        }

        public override void UpdateMeasurementReadValue(MeasurementRead item)
        {
            // Stores incoming values on the matching item only; a read for a label this form does
            // not show is ignored through the null-conditional call. The dial itself changes only
            // in RefreshData.
            Config.Items.FindMeasurementByLabel(item.Section.P_Name)?.UpdateMeasurementValue(item.Section, item.Values);
        }

        public override void RefreshData()
        {
            // Each item found in the A2L data sets the dial in turn, so with several items the
            // last one wins.
            foreach (var item in Config.Items)
            {
                var measurement = _current_asap2.Get_MeasurementObject(item.Label);
                if (measurement == null) continue;
                // Combo measurements feed the integer value to the dial; all others feed the
                // physical value.
                if (measurement.Is_Combo())
                {
                    advGaugeControl1.SetValue(item.IntValue);
                }
                else
                {
                    advGaugeControl1.SetValue(item.Value);                    
                }
            }
        }

        public override void RestoreMeasurementValueItem(MeasurementValue.MeasurementValueItem measurement_value_item)
        {
            var treeNode = Config.Items.FindMeasurementByLabel(measurement_value_item.Name);
            if (treeNode == null) return;
            var measurement = _current_asap2.Get_MeasurementObject(treeNode.Label);
            if (measurement == null) return;
            // Only the first physical value of the saved entry is restored onto the node.
            treeNode.UpdateMeasurementValue(measurement, measurement_value_item.PhysValues[0]);
            if (measurement.Is_Combo())
            {
                advGaugeControl1.SetValue(treeNode.IntValue);
            }
            else
            {
                advGaugeControl1.SetValue(treeNode.Value);
            }
        }

        public override void UpdateConnectedStatus(bool ecu_connected)
        {
            // On disconnect the needle drops to the minimum; reconnecting changes nothing until
            // new values arrive through RefreshData.
            if (!ecu_connected)
            {
                advGaugeControl1.SetMinValue();
            }
        }
    }
}
