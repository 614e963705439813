/*
 * Shows one measurement from the loaded ASAP2 description as a linear gauge. The measurement
 * picked by drag and drop or on the settings page becomes the config's single item. Its limits,
 * format string and unit set the gauge range and labels, and its name becomes the title. Read
 * values are stored on the config item by UpdateMeasurementReadValue, and RefreshData or
 * RestoreMeasurementValueItem pass the item's value to the gauge. Gauge sizes and fonts are stored
 * relative to the container width and converted both ways, and gauge properties can be copied to
 * or from other windows through the base form's copy requests.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using CommonLib;
using System.Drawing;
using MyApp.FormConfig;
using System.Linq;
using System.ComponentModel.Design;
using ASAP2Lib.Sections;
using CommonLibVB;
using MyApp.MeasurementValue;
using MyApp.BaseForm.Controls;

namespace MyApp.BaseForm
{
    /// <summary>
    /// After construction Config holds a FormConfigLinearGauge, and every member below casts Config
    /// back to that type.
    /// </summary>
    public class LinearGaugeForm : BaseForm
    {
        #region Controls

        private LinearGaugeControl _linear_gauge;
        #endregion
        #region BaseForm

        public override Size GetDefaultSize()
        {
            return new Size(28, 46);
        }

        public LinearGaugeForm(ASAP2Lib.ASAP2 p_current_asap2, int send_to_page_max_value, IFormConfig config)
            : base(p_current_asap2, send_to_page_max_value)
        {
            #region Setup config

            // The form works on the result of Clone; config must be a FormConfigLinearGauge,
            // otherwise the as-cast yields null and the Clone call throws.
            this.Config = (config as FormConfigLinearGauge).Clone() as IFormConfig;

            #endregion

            #region Setup Conatiner and Controls

            _linear_gauge = new LinearGaugeControl();

            _linear_gauge.Dock = DockStyle.Fill;

            // With no items, the gauge gets a placeholder range of 0 to 1 and a fixed format, and
            // the title asks the user to add a measurement.
            if ((Config as FormConfigLinearGauge).Items.Count() == 0)
            {
                Config.Title = "Add objects on the settings page or by drag&drop on this window";
                TitleUnitText = "";
                _linear_gauge.Init(0, 1, "{0:0.0} VDC", "");
            }
            else
            {
                // Only the first item is looked up; without a loaded ASAP2 description or a
                // matching measurement, the title shows "Not found" and the placeholder range is
                // used, while the item stays in the config.
                if (_current_asap2 != null)
                {
                    var my_measurement = _current_asap2.Get_MeasurementObject((Config as FormConfigLinearGauge).Items[0].Label);
                    if (my_measurement != null)
                    {
                        //setting the cgf title
                        Config.Title = my_measurement.P_Name;
                        TitleUnitText = my_measurement.Get_Unit();
                        // The range comes from the measurement's limits cast to float, and the
                        // format string passes through GetFormatExpressionForMaps before Init.
                        _linear_gauge.Init((float)my_measurement.Get_LowerLimit(), (float)my_measurement.Get_UpperLimit(),
                            ASAP2Lib.Common.GetFormatExpressionForMaps(my_measurement.Get_FormatString()), my_measurement.Get_Unit());
                    }
                    else
                    {
                        Config.Title = "Not found";
                        TitleUnitText = "";
                        _linear_gauge.Init(0, 1, "{0:0.0} VDC", "");
                    }
                }
                else
                {
                    Config.Title = "Not found";
                    TitleUnitText = "";
                    _linear_gauge.Init(0, 1, "{0:0.0} VDC", "");
                }
            }

            #endregion

            #region UpdateFont and Layout linked to the current container Width

            var current_analog_gauge_config = (Config as FormConfigLinearGauge).CurrentLinearGaugeOptions;

            // Stored options are copied onto the gauge first, so the branch below starts from the
            // saved values.
            Reflection.CopyProperties(current_analog_gauge_config, _linear_gauge);

            if (current_analog_gauge_config.UpgradeValue == 0)
            {
                // With UpgradeValue 0, GaugeMargin is built from the options' Margin value, and
                // then every size-dependent gauge value is converted into the config; otherwise
                // the stored values are scaled to Config.ContainerWidth.
                _linear_gauge.GaugeMargin = new PaddingF(current_analog_gauge_config.Margin);
                AdjustFromControlToConfig(_linear_gauge, current_analog_gauge_config);
            }
            else
            {
                AdjustFromConfigToControl(current_analog_gauge_config, _linear_gauge, Config.ContainerWidth);
            }

            // Set to 1 after either branch, so the next form built from this config takes the
            // config-to-control path.
            current_analog_gauge_config.UpgradeValue = 1;

            #endregion

            #region Common


            //Controls
            this.panelBase.Controls.Add(_linear_gauge);

            #endregion

            this.UpdateFormTitleAndCommonProperties();

            _menu_main__rename_Disable();
        }

        public override void ScaleContent(int panel_width)
        {
            var current_analog_gauge_config = (Config as FormConfigLinearGauge).CurrentLinearGaugeOptions;

            // Called with the new panel width; only the size-dependent gauge values are
            // recomputed.
            AdjustFromConfigToControl(current_analog_gauge_config, _linear_gauge, panel_width);
        }

        public void AdjustFromConfigToControl(FormConfigLinearGauge.LinearGaugeOptions options, LinearGaugeControl gauge, int panel_width)
        {
            // Converts 18 stored values using the given panel width; AdjustFromControlToConfig
            // must handle the same list, or a value added here would never be saved back.
            gauge.BarsSize = FormConfigBase.GetControlCoord(options.BarsSize, panel_width);
            gauge.LeftRightBorderSize = FormConfigBase.GetControlCoord(options.LeftRightBorderSize, panel_width);
            gauge.SubBarsSize = FormConfigBase.GetControlCoord(options.SubBarsSize, panel_width);
            gauge.SubBarsLength = FormConfigBase.GetControlCoord(options.SubBarsLength, panel_width);
            gauge.GaugeMargin = FormConfigBase.GetControlPadding(options.GaugeMargin, panel_width);
            gauge.ValueFont = FormConfigBase.GetControlFont(options.ValueFont, panel_width);
            gauge.ValueRightMargin = FormConfigBase.GetControlCoord(options.ValueRightMargin, panel_width);
            gauge.BottomValueHeight = FormConfigBase.GetControlCoord(options.BottomValueHeight, panel_width);
            gauge.BottomValueRightMargin = FormConfigBase.GetControlCoord(options.BottomValueRightMargin, panel_width);
            gauge.BottomValueFont = FormConfigBase.GetControlFont(options.BottomValueFont, panel_width);
            gauge.BottomValueSeparatorHeight = FormConfigBase.GetControlCoord(options.BottomValueSeparatorHeight, panel_width);
            gauge.ArrowWidth = FormConfigBase.GetControlCoord(options.ArrowWidth, panel_width);
            gauge.ArrowEdgeWidth = FormConfigBase.GetControlCoord(options.ArrowEdgeWidth, panel_width);
            gauge.ArrowHeight = FormConfigBase.GetControlCoord(options.ArrowHeight, panel_width);
            gauge.ArrowRightMargin = FormConfigBase.GetControlCoord(options.ArrowRightMargin, panel_width);
            gauge.ArrowBorderSize = FormConfigBase.GetControlCoord(options.ArrowBorderSize, panel_width);
            gauge.NumbersToShapeSpacing = FormConfigBase.GetControlCoord(options.NumbersToShapeSpacing, panel_width);
            gauge.NumbersFont = FormConfigBase.GetControlFont(options.NumbersFont, panel_width);
        }

        public void AdjustFromControlToConfig(LinearGaugeControl gauge, FormConfigLinearGauge.LinearGaugeOptions options)
        {
            // Converts against Config.ContainerWidth, so the config stays relative to the width it
            // records rather than to the live panel.
            options.BarsSize = FormConfigBase.GetConfigCoord(gauge.BarsSize, Config.ContainerWidth);
            options.LeftRightBorderSize = FormConfigBase.GetConfigCoord(gauge.LeftRightBorderSize, Config.ContainerWidth);
            options.SubBarsSize = FormConfigBase.GetConfigCoord(gauge.SubBarsSize, Config.ContainerWidth);
            options.SubBarsLength = FormConfigBase.GetConfigCoord(gauge.SubBarsLength, Config.ContainerWidth);
            options.GaugeMargin = FormConfigBase.GetConfigPadding(gauge.GaugeMargin, Config.ContainerWidth);
            options.ValueFont = FormConfigBase.GetConfigFont(gauge.ValueFont, Config.ContainerWidth);
            options.ValueRightMargin = FormConfigBase.GetConfigCoord(gauge.ValueRightMargin, Config.ContainerWidth);
            options.BottomValueHeight = FormConfigBase.GetConfigCoord(gauge.BottomValueHeight, Config.ContainerWidth);
            options.BottomValueRightMargin = FormConfigBase.GetConfigCoord(gauge.BottomValueRightMargin, Config.ContainerWidth);
            options.BottomValueFont = FormConfigBase.GetConfigFont(gauge.BottomValueFont, Config.ContainerWidth);
            options.BottomValueSeparatorHeight = FormConfigBase.GetConfigCoord(gauge.BottomValueSeparatorHeight, Config.ContainerWidth);
            options.ArrowWidth = FormConfigBase.GetConfigCoord(gauge.ArrowWidth, Config.ContainerWidth);
            options.ArrowEdgeWidth = FormConfigBase.GetConfigCoord(gauge.ArrowEdgeWidth, Config.ContainerWidth);
            options.ArrowHeight = FormConfigBase.GetConfigCoord(gauge.ArrowHeight, Config.ContainerWidth);
            options.ArrowRightMargin = FormConfigBase.GetConfigCoord(gauge.ArrowRightMargin, Config.ContainerWidth);
            options.ArrowBorderSize = FormConfigBase.GetConfigCoord(gauge.ArrowBorderSize, Config.ContainerWidth);
            options.NumbersToShapeSpacing = FormConfigBase.GetConfigCoord(gauge.NumbersToShapeSpacing, Config.ContainerWidth);
            options.NumbersFont = FormConfigBase.GetConfigFont(gauge.NumbersFont, Config.ContainerWidth);
        }

        public override List<ToolStripMenuItem> GetWindowOptions()
        {
            return new List<ToolStripMenuItem>()
            {
                new ToolStripMenuItem("Set background image and properties", null, (object sender, EventArgs e) => {
                    
                    HandleWindowOptions<FormConfigLinearGauge.LinearGaugeOptions>(_linear_gauge);
                    
                    }),
                new ToolStripMenuItem("Get properties from...", null, (object sender, EventArgs e) => {

                    // A fresh options object is filled from the gauge's current properties and
                    // passed to the base form as the copied set.
                    FormConfigLinearGauge.LinearGaugeOptions copied_options = new FormConfigLinearGauge.LinearGaugeOptions();

                    Reflection.CopyProperties(_linear_gauge, copied_options);

                    SetObjectPropertiesCopied(copied_options);

                }),
                new ToolStripMenuItem("Apply properties to...", null, (object sender, EventArgs e) => {

                    // Passes this form as the target for properties copied from another window.
                    RequestObjectPropertiesCopied(this);

                })
            };
        }
        public override void EvalObjectPropertiesCopiedRequest(object obj)
        {
            // A null request is ignored without touching the gauge.
            if (obj == null)
                return;

            try
            {
                // The object must be LinearGaugeOptions; any other type throws
                // InvalidCastException, which is caught and reported. Only the control changes
                // here, and CollectConfig later carries the change into the config.
                Reflection.CopyProperties((FormConfigLinearGauge.LinearGaugeOptions)obj, _linear_gauge);
                _linear_gauge.Invalidate();
            }
            catch (Exception)
            {
                MessageBox.Show("Object types are not compatibles");
            }
            // Runs even when the copy failed.
            ModifyAspect();
        }

        public override void WindowOptionsChanged()
        {
            // Only the size-dependent values are written back here; CollectConfig copies the other
            // properties.
            AdjustFromControlToConfig(_linear_gauge, (Config as FormConfigLinearGauge).CurrentLinearGaugeOptions);

            _linear_gauge.Invalidate();
        }

        public override void CollectConfig()
        {
            // All gauge properties are copied first, then the size-dependent ones are overwritten
            // with container-relative values; the reverse order would leave raw pixel sizes in the
            // config.
            Reflection.CopyProperties(_linear_gauge, (Config as FormConfigLinearGauge).CurrentLinearGaugeOptions);

            AdjustFromControlToConfig(_linear_gauge, (Config as FormConfigLinearGauge).CurrentLinearGaugeOptions);
        }

        public override void AddNode(ASAP2Lib.ASAP2_SectionsForm.TreeNode node)
        {
            // Null nodes and nodes with children are ignored, so only leaf items can be added.
            if (node == null) return;
            if (node.HasChildren) return;//Lets allow only the end item

            if (node.IsMeasurement)
            {
                // A node already in the list is ignored, so dropping the current measurement again
                // changes nothing.
                if (!(Config as FormConfigLinearGauge).Items.Contains(node))
                {
                    var measurement = _current_asap2.Get_MeasurementObject(node.Label);

                    // A label not found in the description leaves the config and the title
                    // untouched.
                    if (measurement == null)
                        return;

                    //setting the cgf title
                    Config.Title = measurement.P_Name;
                    // Title and unit are set and the title bar refreshed before the item list
                    // changes.
                    TitleUnitText = measurement.Get_Unit();
                    UpdateFormTitleAndCommonProperties();

                    //there is not more than one item allowed on linear gauges
                    if ((Config as FormConfigLinearGauge).Items.Count() == 0)
                    {
                        (Config as FormConfigLinearGauge).Items.Add(node);
                    }
                    else
                    {
                        (Config as FormConfigLinearGauge).Items[0] = node;
                    }

                    // The gauge range and format are reset for the new measurement, which has
                    // either become the first item or replaced Items[0], so this path never leaves
                    // more than one item.
                    _linear_gauge.Init((float)measurement.Get_LowerLimit(), (float)measurement.Get_UpperLimit(),
                            ASAP2Lib.Common.GetFormatExpressionForMaps(measurement.Get_FormatString()), measurement.Get_Unit());

                    // Called last, after the config and the gauge already reflect the new node.
                    base.AddNode(node);
                }
            }
        }

        public override void BaseForm_DragDrop(object sender, DragEventArgs e)
        {
            // Dropped data is turned into ASAP2 tree nodes and handed to AddNodes.
            ASAP2Lib.ASAP2_SectionsForm.TreeNodes nodes = BaseForm.DragEventArgsToASAP2TreeNodes(e);

            AddNodes(nodes);
        }

        public override void UpdateMeasurementReadValue(M48Lib.Communication.Data.MeasurementRead item)
        {
            // Matched by measurement name; reads for other measurements are ignored. The value is
            // only stored on the item, and RefreshData moves it to the gauge.
            var annalog_gauge_item = (Config as FormConfigLinearGauge).Items.FindMeasurementByLabel(item.Section.P_Name);

            if (annalog_gauge_item != null)
            {
                annalog_gauge_item.UpdateMeasurementValue(item.Section, item.Values);
            }

        }

        public override void RefreshData()
        {
            // Combo measurements show IntValue and others show Value; items missing from the
            // description are skipped.
            foreach (var item in (Config as FormConfigLinearGauge).Items)
            {
                var measurement = _current_asap2.Get_MeasurementObject(item.Label);
                if (measurement == null)
                    continue;

                if (measurement.Is_Combo())
                {
                    _linear_gauge.SetValue(item.IntValue);
                }
                else
                {
                    _linear_gauge.SetValue(item.Value);
                }

            }
        }

        public override void RestoreMeasurementValueItem(MeasurementValueItem measurement_value_item)
        {
            // Returns early if the name matches no item or the item's measurement is not in the
            // description.
            var item = (Config as FormConfigLinearGauge).Items.FindMeasurementByLabel(measurement_value_item.Name);
            if (item == null)
                return;

            var measurement = _current_asap2.Get_MeasurementObject(item.Label);
            if (measurement == null)
                return;

            // Only the first physical value is used, so PhysValues needs at least one entry.
            item.UpdateMeasurementValue(measurement, measurement_value_item.PhysValues[0]);


            if (measurement.Is_Combo())
            {
                _linear_gauge.SetValue(item.IntValue);
            }
            else
            {
                _linear_gauge.SetValue(item.Value);
            }

        }

        public override void UpdateConnectedStatus(bool ecu_connected)
        {
            // Connecting changes nothing; on disconnect the gauge is set to its minimum.
            if (ecu_connected)
                return;

            _linear_gauge.SetMinValue();
        }
        #endregion Event Handlers
        #region My Controls

        #endregion
    }
}
