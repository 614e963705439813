/*
 * Presents one scalar calibration parameter in a form built around a SingleParameterControl. The
 * parameter comes from the first item of a cloned form config, or later from a tree node dropped
 * on the form. Its label is resolved through the current ASAP2 data, which supplies title, unit,
 * decimal places and limits. Every item's Value string stores the value followed by " *" or " 0",
 * depending on whether it was edited or flagged as modified. Edits, restored calibration entries
 * and read-back values update that string and can queue writes in AdjustablesToWrite, and the
 * collect and convert methods remove the suffix again.
 */
using System;
using static ASAP2Lib.ASAP2_SectionsForm;
using System.Linq;
using ASAP2Lib.Sections;
using MyApp.BaseForm.Controls;
using System.Drawing;
using MyApp.FormConfig;
using MyApp.Calibration2;
using M48Lib.Communication.Data;
using System.Windows.Forms;
using TreeNode = ASAP2Lib.ASAP2_SectionsForm.TreeNode;

namespace MyApp.BaseForm
{
    public class SingleParameterForm:BaseForm
    {
        
        #region Private members
        /// <summary>
        /// Returns the control settings for a characteristic; passing null gives decimal places and
        /// both limits of zero.
        /// </summary>
        SingleParameterControl.Params GetParams(T_CHARACTERISTIC ta)
        {
            SingleParameterControl.Params p;
            if (ta == null)
            {
                p = new SingleParameterControl.Params(0, 0, 0);
            }
            else
            {
                p = new SingleParameterControl.Params(ta.Get_DecimalPlaces(), ta.Get_LowerLimit(), ta.Get_UpperLimit());
            }
            return p;
        }
        #endregion
        #region Public members
       
        /// <summary>
        /// Holds the only editing control; AddNode re-initialises it when the shown parameter
        /// changes.
        /// </summary>
        private SingleParameterControl singleParameterControl1;
        #endregion
        #region Overriden methods
        public override Size GetDefaultSize()
        {
            return new Size(60, 61);
        }
        #endregion
        #region Constructor
        /// <summary>
        /// Cloning means Items and Title can be changed here without touching the caller's config;
        /// a clone of another type makes the cast throw InvalidCastException.
        /// </summary>
        public SingleParameterForm(ASAP2Lib.ASAP2 p_current_asap2,int send_to_page_max_value, IFormConfig config) : base(p_current_asap2,send_to_page_max_value)
        {
            Config = (FormConfigSingleParameter)config.Clone();
            // Zero settings stay in place when the config is empty or its first label is not
            // found.
            var par = GetParams(null);
            if (Config.Items.Count() == 0)
            {
                Config.Title = Properties.Resources.SingleParameter;
                TitleUnitText = "";
            }
            else
            {
                // Only the first item counts; an unknown label sets the WrongParameter title
                // rather than throwing.
                var ta = this._current_asap2.Get_AdjustableObject(Config.Items[0].Label);
                if (ta == null)
                {
                    Config.Title = Properties.Resources.WrongParameter;
                    TitleUnitText = "";
                }
                else
                {
                    Config.Title = ta.P_Name;
                    TitleUnitText = ta.Get_Unit();
                    par = GetParams(ta);
                }
            }
            this.singleParameterControl1 = new SingleParameterControl();
            this.singleParameterControl1.Init(par);
            this.singleParameterControl1.Dock = DockStyle.Fill;
            this.panelBase.Controls.Add(this.singleParameterControl1);
            // Attached after Init, so a ValueChanged raised during that first Init reaches no
            // handler here.
            this.singleParameterControl1.ValueChanged += SingleParameterControl1_ValueChanged;
            UpdateFormTitleAndCommonProperties();
            
           
            this._menu_main__rename_Disable();
        }

        /// <summary>
        /// Stores the new value with " *" on the first item and queues it unsuffixed, e.g. 7 gives
        /// Value "7 *" and a write of "7".
        /// </summary>
        private void SingleParameterControl1_ValueChanged(Object sender, SingleParameterControl.ValueChangedEventArgs e)
        {
            // Stops an edit with no dropped parameter from indexing an empty list.
            if (Config.Items.Count() == 0) return;
            TreeNode node= Config.Items[0];
            string s_value = e.NewValue.ToString();
            node.Value = s_value + " *";
            AdjustablesToWrite.Add(new AdjustableToWrite(node.Label, s_value));
        }
        #endregion
        #region Event handlers
        /// <summary>
        /// Filters out null, non-leaf, measurement, unknown and combo nodes, and acts only on
        /// VALUE-type characteristics; rejected nodes are dropped without notice.
        /// </summary>
        public override void AddNode(TreeNode node)
        {
            if (node == null) { return; }
            if (node.HasChildren) { return; }
            if (node.IsMeasurement) { return; }
            var ta = this._current_asap2.Get_AdjustableObject(node.Label);
            if (ta == null) { return; }
            if (ta.Is_Combo()) { return; }
            if (ta.Is_Type_VALUE)
            {
                Config.Title = ta.P_Name;
                TitleUnitText= ta.Get_Unit();
                UpdateFormTitleAndCommonProperties();
                // Keeps a single shown parameter by replacing the first item rather than adding
                // another.
                if (Config.Items.Count() == 0)
                {
                    Config.Items.Add(node);
                }
                else
                {
                    this.Config.Items[0] = node;
                }
                // Resets precision and limits for the new parameter before the base class
                // processes the node.
                this.singleParameterControl1.Init(GetParams(ta));
                base.AddNode(node);
            }
        }

        public override void BaseForm_DragDrop(System.Object sender, System.Windows.Forms.DragEventArgs e)
        {
            // Turns the dragged data into ASAP2 tree nodes and hands them over together.
            TreeNodes nodes = DragEventArgsToASAP2TreeNodes(e);
            this.AddNodes(nodes);
        }
        #endregion

        #region Protected methods
        /// <summary>
        /// Builds one read request per non-measurement item; the result comes back through
        /// UpdateAdjustableReadValue.
        /// </summary>
        public override AdjustableToReadCollection CollectAdjustablesToRead()
        {
            AdjustableToReadCollection z = new AdjustableToReadCollection();
            foreach (TreeNode node in this.Config.Items)
            {
                if (node.IsMeasurement)
                {
                    continue;
                }
                z.Add(new AdjustableToRead(node.Label));
            }
            return z;
        }

        public override CalibrationItemCollection CollectCalibration2Items()
        {
            CalibrationItemCollection col = new CalibrationItemCollection();
            foreach (TreeNode node in this.Config.Items)
            {
                if (node.IsMeasurement) { continue; }
                // Both the " *" and the " 0" state suffixes are removed before the value is saved.
                col.Add(new CalibrationItem(node.Label, (node.Value.EndsWith(" 0") ? node.Value.Substring(0, node.Value.Length - 2) : node.Value.Replace(" *", "")).Trim(), node.Unit));
            }
            return col;
        }

        /// <summary>
        /// Finds items whose label equals the calibration entry's name and applies its first
        /// physical value.
        /// </summary>
        public override void RestoreCalibration2Item(CalibrationItem calibration_item, bool add_mod_suffix)
        {
            
            foreach (TreeNode node in this.Config.Items)
            {
                if (node.IsMeasurement) { continue; }
                if (node.Label == calibration_item.Name)
                {
                    string value= calibration_item.PhysValues[0].Trim();
                    singleParameterControl1.SetValue(value);
                    // Only the suffix depends on the flag; the value is added to
                    // AdjustablesToWrite either way.
                    if (add_mod_suffix)
                    {
                        node.Value = value + " *";
                    }
                    else
                    {
                        node.Value = value + " 0";
                    }
                    
                    this.AdjustablesToWrite.Add(new AdjustableToWrite(node.Label,value), false);
                }
            }
        }
        /// <summary>
        /// No trimming happens here, so spaces other than the suffix stay in the written text.
        /// </summary>
        public override AdjustableToWriteCollection ConvertValuesToAdjustablesToWrite()
        {
            AdjustableToWriteCollection col = new AdjustableToWriteCollection();
            // Returns an empty collection when no parameter has been dropped.
            if (this.Config.Items.Count() == 0) { return col; }
            TreeNode node = this.Config.Items[0];
            string s_val = node.Value;
            // Both the " *" and the " 0" state suffixes are removed before the value is passed on.
            if (s_val.EndsWith(" *"))
            {
                // Example: "3 *" and "3 0" both give "3", and text without a suffix is used as it
                // is.
                s_val=s_val.Replace(" *", "");
            }
            else if (s_val.EndsWith(" 0"))
            {
                s_val = s_val.Substring(0, s_val.Length - 2);
            }
            col.Add(new AdjustableToWrite(node.Label, s_val));
            return col;
        }

        /// <summary>
        /// Matches by the section's name, converts the read bytes to physical text and pushes it
        /// into the control.
        /// </summary>
        public override void UpdateAdjustableReadValue(AdjustableRead item, bool add_to_write_list)
        {
            foreach (TreeNode node in this.Config.Items)
            {
                if (node.IsMeasurement) { continue; }
                
                if (node.Label == item.Section.P_Name)
                {                    
                    // The read buffer holds the value from its first byte.
                    string value= item.Section.Bytes_to_PHYS(item.Values, 0);
                    singleParameterControl1.SetValue(value);
                    // A read value is queued and marked " *" only when the caller asks; otherwise
                    // it just gets " 0".
                    if (add_to_write_list)
                    {
                        node.Value = value + " *";
                        this.AdjustablesToWrite.Add(new AdjustableToWrite(node.Label, value));
                    }
                    else
                    {
                        node.Value = value + " 0";
                    }
                }
            }
        }
        #endregion
    }
}
