/*
 * Shows one measurement from the current ASAP2 description on a meter control. The constructor
 * works on a clone of the passed config and takes the title, unit and scale range from the
 * measurement named by the first config item. When there is no item, no ASAP2 object or no
 * matching measurement, it shows a placeholder title and a default scale. Saved display options
 * are copied onto the meter after it is initialised, and CollectConfig copies them back. Incoming
 * readings are stored in the matching config item, and RefreshData or RestoreMeasurementValueItem
 * push the stored value to the dial.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using ASAP2Lib;
using ASAP2Lib.Sections;
using M48Lib;
using M48Lib.Communication.Data;
using MyApp.FormConfig;
using MyApp.MeasurementValue;

namespace MyApp.BaseForm
{
    public class MeterForm : BaseForm
    {
        MyApp.BaseForm.Controls.MeterControl meterControl1;

        /// <summary>
        /// The width is 47 plus six border widths, and the height adds the title bar. For example,
        /// a border of 2 gives a width of 59 and a height of 59 plus the title bar.
        /// </summary>
        public override Size GetDefaultSize()
        {
            return new Size(47 + (CalculatedBorderSize() * 6), 47 + (CalculatedBorderSize() * 6) + TitleBarHeight());
        }

        public MeterForm(
            ASAP2Lib.ASAP2 p_current_asap2,
            int send_to_page_max_value,
            MyApp.FormConfig.IFormConfig config)
            : base(p_current_asap2, send_to_page_max_value)
        {
            // The config comes through ICloneable.Clone and is cast to FormConfigMeter, so a
            // config of any other type makes this cast throw.
            this.Config = (MyApp.FormConfig.FormConfigMeter)((ICloneable)config).Clone();

            this.meterControl1 = new MyApp.BaseForm.Controls.MeterControl();
            this.meterControl1.Dock = DockStyle.Fill;

            // The missing-ASAP2 case and the unknown-label case both show the "Error.NotConnected"
            // title and use the parameterless Init.
            if (this.Config.Items.Count() == 0)
            {
                this.Config.Title = "Constant.NoMeasurementSelected";
                this.TitleUnitText = "";
                this.meterControl1.Init();
            }
            else
            {
                if (_current_asap2 == null)
                {
                    this.Config.Title = "Error.NotConnected";
                    this.TitleUnitText = "";
                    this.meterControl1.Init();
                }
                else
                {
                    T_MEASUREMENT meas_obj = _current_asap2.Get_MeasurementObject(this.Config.Items[0].Label);
                    if (meas_obj == null)
                    {
                        this.Config.Title = "Error.NotConnected";
                        this.TitleUnitText = "";
                        this.meterControl1.Init();
                    }
                    else
                    {
                        this.Config.Title = meas_obj.P_Name;
                        this.TitleUnitText = meas_obj.Get_Unit();
                        // The scale runs from the measurement's lower limit to its upper limit,
                        // cast to float, and is labelled with its unit.
                        this.meterControl1.Init((float)meas_obj.Get_LowerLimit(), (float)meas_obj.Get_UpperLimit(), meas_obj.Get_Unit());
                    }
                }
            }

            // Runs after meterControl1.Init so the saved display options are applied over whatever Init set;
            // CollectConfig copies them back the other way.
            Reflection.CopyProperties(((FormConfigMeter)this.Config).CurrentMeterOptions, this.meterControl1.meterEx1, null);

            this.panelBase.Controls.Add(this.meterControl1);

            // Config.Title and TitleUnitText are already set on every branch above, so the window
            // title shows them.
            this.UpdateFormTitleAndCommonProperties();
            this._menu_main__rename_Disable();
        }

        /// <summary>
        /// Follows the same checks as the constructor. When there are no items, it returns without
        /// calling Init, so the meter keeps its current scale.
        /// </summary>
        public override void RebuildList()
        {
            if (this.Config.Items.Count() == 0)
            {
                this.Config.Title = "Constant.NoMeasurementSelected";
                this.TitleUnitText = "";
                return;
            }
            if (_current_asap2 == null)
            {
                this.Config.Title = "Error.NotConnected";
                this.TitleUnitText = "";
                this.meterControl1.Init();
                return;
            }
            T_MEASUREMENT meas_obj = _current_asap2.Get_MeasurementObject(this.Config.Items[0].Label);
            if (meas_obj == null)
            {
                this.Config.Title = "Error.NotConnected";
                this.TitleUnitText = "";
                this.meterControl1.Init();
                return;
            }
            this.Config.Title = meas_obj.P_Name;
            this.TitleUnitText = meas_obj.Get_Unit();
            this.meterControl1.Init((float)meas_obj.Get_LowerLimit(), (float)meas_obj.Get_UpperLimit(), meas_obj.Get_Unit());
        }

        public override List<ToolStripMenuItem> GetWindowOptions()
        {
            return new List<ToolStripMenuItem>
            {
                new ToolStripMenuItem("GraphForm.Options", null, new System.EventHandler(options_Click))
            };
        }

        /// <summary>
        /// This is the reverse of the copy in the constructor, so option changes made on the meter
        /// are kept in CurrentMeterOptions.
        /// </summary>
        public override void CollectConfig()
        {
            Reflection.CopyProperties(this.meterControl1.meterEx1, ((FormConfigMeter)this.Config).CurrentMeterOptions, null);
        }

        /// <summary>
        /// Accepts only leaf measurement nodes that are not already in Items. It returns with
        /// nothing changed if the label has no measurement.
        /// </summary>
        public override void AddNode(ASAP2Lib.ASAP2_SectionsForm.TreeNode node)
        {
            if (node == null) return;
            if (node.HasChildren) return;
            if (node.IsMeasurement)
            {
                if (!this.Config.Items.Contains(node))
                {
                    T_MEASUREMENT meas_obj = _current_asap2.Get_MeasurementObject(node.Label);
                    if (meas_obj == null) return;
                    this.Config.Title = meas_obj.P_Name;
                    this.TitleUnitText = meas_obj.Get_Unit();
                    this.UpdateFormTitleAndCommonProperties();

                    // Slot 0 is overwritten rather than appended to, so a new drop replaces the
                    // measurement the meter shows.
                    if (this.Config.Items.Count() == 0)
                    {
                        this.Config.Items.Add(node);
                    }
                    else
                    {
                        this.Config.Items[0] = node;
                    }
                    this.meterControl1.Init((float)meas_obj.Get_LowerLimit(), (float)meas_obj.Get_UpperLimit(), meas_obj.Get_Unit());
                    base.AddNode(node);
                }
            }
        }

        /// <summary>
        /// The dropped data is turned into ASAP2 tree nodes and passed on to the base class as one
        /// batch.
        /// </summary>
        public override void BaseForm_DragDrop(object sender, System.Windows.Forms.DragEventArgs e)
        {
            ASAP2Lib.ASAP2_SectionsForm.TreeNodes nodes = DragEventArgsToASAP2TreeNodes(e);
            base.AddNodes(nodes);
        }

        /// <summary>
        /// The reading is matched by the section's P_Name against the item labels. A reading for
        /// any other measurement finds no item and is ignored.
        /// </summary>
        public override void UpdateMeasurementReadValue(MeasurementRead item)
        {
            var matching_config_item = this.Config.Items.FindMeasurementByLabel(item.Section.P_Name);
            matching_config_item?.UpdateMeasurementValue(item.Section, item.Values);
        }

        /// <summary>
        /// Combo measurements show IntValue and all others show Value. With several items, each one
        /// is set in turn and the last match stays on the dial.
        /// </summary>
        public override void RefreshData()
        {
            foreach (var config_item in this.Config.Items)
            {
                T_MEASUREMENT meas_obj = _current_asap2.Get_MeasurementObject(config_item.Label);
                if (meas_obj == null) continue;
                if (meas_obj.Is_Combo())
                {
                    this.meterControl1.SetValue(config_item.IntValue);
                }
                else
                {
                    this.meterControl1.SetValue(config_item.Value);
                }
            }
        }

        /// <summary>
        /// Only the first entry of PhysValues is restored. The item is updated first, then the
        /// dial, using the same combo rule as RefreshData.
        /// </summary>
        public override void RestoreMeasurementValueItem(MeasurementValueItem measurement_value_item)
        {
            var config_item = this.Config.Items.FindMeasurementByLabel(measurement_value_item.Name);
            if (config_item == null) return;
            T_MEASUREMENT meas_obj = _current_asap2.Get_MeasurementObject(config_item.Label);
            if (meas_obj == null) return;
            config_item.UpdateMeasurementValue(
                meas_obj,
                measurement_value_item.PhysValues[0]);
            if (meas_obj.Is_Combo())
            {
                this.meterControl1.SetValue(config_item.IntValue);
            }
            else
            {
                this.meterControl1.SetValue(config_item.Value);
            }
        }

        /// <summary>
        /// On disconnect the needle drops to its minimum. On connect nothing is done here, and the
        /// value returns with the next refresh.
        /// </summary>
        public override void UpdateConnectedStatus(bool ecu_connected)
        {
            if (!ecu_connected)
            {
                this.meterControl1.SetMinValue();
            }
        }

        /// <summary>
        /// The base options handler edits meterEx1 directly, using the MeterOptions type for its
        /// fields.
        /// </summary>
        private void options_Click(object sender, System.EventArgs e)
        {
            base.HandleWindowOptions<FormConfigMeter.MeterOptions>(this.meterControl1.meterEx1);
        }
    }
}
