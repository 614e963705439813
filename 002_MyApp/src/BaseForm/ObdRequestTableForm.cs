/*
 * Shows one adjustable VAL_BLK characteristic from the ASAP2 description in an OBD request table
 * control, and moves its bytes between that control, the ECU read/write lists and calibration
 * items. The form holds at most one item in Config.Items. `_base_map` is built only when that item
 * resolves to a VAL_BLK characteristic. Every read, write and calibration method checks
 * `_base_map` and does nothing, or returns an empty collection, while it is null. The constructor
 * and RebuildList set the title from the lookup result, and AddNode replaces the item when a new
 * leaf node is dropped.
 */
using System;
using System.Linq;
using System.Drawing;
using System.Windows.Forms;
using M48Lib.Communication.Data;
using ASAP2Lib;
using ASAP2Lib.Sections;

namespace MyApp.BaseForm
{
	public class ObdRequestTableForm : BaseForm
	{
		private MyApp.BaseForm.Controls.ObdRequestTableControl _obd;
		/// <summary>
		/// Null unless item 0 resolved to a VAL_BLK characteristic; its `C` supplies the name, unit
		/// and target for the read and write vectors.
		/// </summary>
		private I_BASE_MAP _base_map;

		/// <summary>
		/// Called once, at the end of the constructor; the control fills `panelBase`, and only its
		/// write button has any effect.
		/// </summary>
		private void _add_obd_control()
		{
			_obd = new MyApp.BaseForm.Controls.ObdRequestTableControl();
			_obd.Location = new System.Drawing.Point(0, 0);
			_obd.Dock = System.Windows.Forms.DockStyle.Fill;

			_obd.ButtonCancelClicked += new MyApp.BaseForm.Controls.ObdRequestTableControl.ButtonCancelClickedEventHandler(_obd_ButtonCancelClicked);
			_obd.ButtonWriteClicked  += new MyApp.BaseForm.Controls.ObdRequestTableControl.ButtonWriteClickedEventHandler(_obd_ButtonWriteClicked);

			panelBase.Controls.Add(_obd);
		}

		public override System.Drawing.Size GetDefaultSize()
		{
			// The content area is 660 x 440 plus the borders and title bar; with a border of 4 and
			// a title bar of 20 this gives 668 x 468.
			return  new System.Drawing.Size(660 + CalculatedBorderSize() * 2, 
											440 + CalculatedBorderSize() * 2 + TitleBarHeight());
		}

		public ObdRequestTableForm(ASAP2Lib.ASAP2 p_current_asap2, int send_to_page_max_value, MyApp.FormConfig.IFormConfig config) : base(p_current_asap2, send_to_page_max_value)
		{			
			// Cloning keeps title and item changes out of the caller's config; the cast throws
			// unless the clone is a FormConfigObdRequestTable.
			Config = (MyApp.FormConfig.IFormConfig)(MyApp.FormConfig.FormConfigObdRequestTable)((System.ICloneable)config).Clone();

			if (Config.Items.Count() == 0)
			{
				Config.Title       = "no item";				
				TitleUnitText      = "";        
			}
			else
			{				
				// Measurements are refused here, so only adjustable objects reach the table;
				// RebuildList does not repeat this check and looks the label up directly.
				if (!Config.Items[0].IsMeasurement)
				{
					T_CHARACTERISTIC characteristic = _current_asap2.Get_AdjustableObject(Config.Items[0].Label);

					if (characteristic != null)
					{
						if (characteristic.Is_Type_VAL_BLK)
						{
							Config.Title  = characteristic.P_Name;
							TitleUnitText = characteristic.Get_Unit();
									
							_base_map = new T_CHARACTERISTIC.C_VAL_BLK(characteristic);
						}
						else
						{				
							Config.Title  = "not compatible";
							TitleUnitText = "";        
						}
					}
					else
					{           
						Config.Title  = "null";
						TitleUnitText = "";
					}                         
				}
				else
				{
					Config.Title  = "not compatible";
					TitleUnitText = "";       
				}           
			}

			UpdateFormTitleAndCommonProperties();

			_add_obd_control();

			_hide_resize_image();
		}

		public override void RebuildList()
		{
			// Cleared first so that a missing, incompatible or throwing lookup leaves the form
			// without a map, which turns reads, writes and calibration into no-ops.
			_base_map = null;
           
			if (Config.Items.Count == 0)
			{
				Config.Title       = "no item";				
				TitleUnitText      = "";        
			}
			else
			{            
				try
				{
					T_CHARACTERISTIC characteristic = _current_asap2.Get_AdjustableObject(Config.Items[0].Label);

					if (characteristic != null)
					{
						if (characteristic.Is_Type_VAL_BLK)
						{
							Config.Title  = characteristic.P_Name;
							TitleUnitText = characteristic.Get_Unit();
									
							_base_map = new T_CHARACTERISTIC.C_VAL_BLK(characteristic);
						}
						else
						{				
							Config.Title  = "not compatible";
							TitleUnitText = "";        
						}
					}
					else
					{           
						Config.Title  = "null";
						TitleUnitText = "";
					}                         
				}
				catch (System.Exception)
				{
					// Any failure during the lookup is shown in the title instead of being
					// propagated.
					Config.Title  = "exception";
					TitleUnitText = "";             
				}                
			}
		}

		private void _obd_ButtonWriteClicked(object sender, System.EventArgs e)
		{
			// Queues a write built from the bytes currently in the control, but only when an item
			// exists and it resolved to a map.
			if ((Config.Items.Count() != 0) && (_base_map != null))
				MapVectorsToWrite.Add(MapVectorToWrite.BuildItem(_base_map.C, _obd.GetByteArray()));
		}

		private void _obd_ButtonCancelClicked(object sender, System.EventArgs e)
		{			
		}

		public override void AddNode(ASAP2Lib.ASAP2_SectionsForm.TreeNode node)
		{
			if (node == null) return;
			// Only leaf nodes are accepted; null, combo, non-VAL_BLK and unknown characteristics
			// are ignored without changing the form.
			if (node.HasChildren) return;

			if (!node.IsMeasurement)
			{
				T_CHARACTERISTIC characteristic = _current_asap2.Get_AdjustableObject(node.Label);
				if (characteristic == null) return;									
				if (characteristic.Is_Combo()) return;

				if (characteristic.Is_Type_VAL_BLK)
				{
					Config.Title  = characteristic.P_Name;
					TitleUnitText = characteristic.Get_Unit();

					UpdateFormTitleAndCommonProperties();

					// The form holds a single item, so a newly accepted node replaces item 0
					// instead of being appended.
					if (Config.Items.Count() == 0) Config.Items.Add(node);
					else                           Config.Items[0] = node;                                

					_base_map = new T_CHARACTERISTIC.C_VAL_BLK(characteristic);

					base.AddNode(node);
				}			
			}
		}

		public override void BaseForm_DragDrop(object sender, System.Windows.Forms.DragEventArgs e)
		{
			ASAP2Lib.ASAP2_SectionsForm.TreeNodes nodes = BaseForm.DragEventArgsToASAP2TreeNodes(e);
			base.AddNodes(nodes);
		}		

		public override Calibration2.CalibrationItemCollection CollectCalibration2Items()
		{
			Calibration2.CalibrationItemCollection ret = new Calibration2.CalibrationItemCollection();

			if (_base_map != null)
			{
				// The entry carries the characteristic name, the control's bytes as strings and
				// the unit.
				ret.Add(new Calibration2.CalibrationItem(_base_map.C.Name,
														_obd.GetByteArrayToStringArray(),
														_base_map.C.Unit));
			}
			
			return ret;
		}

		public override void RestoreCalibration2Item(Calibration2.CalibrationItem calibration_item, bool add_mod_suffix)
		{
			if (_base_map != null)
			{
				// Items are matched by name; a match loads the values into the control and
				// immediately queues them for writing.
				if (_base_map.C.Name == calibration_item.Name)
				{
					_obd.Update(calibration_item.PhysValues);
					MapVectorsToWrite.Add(MapVectorToWrite.BuildItem(_base_map.C, _obd.GetByteArray()));
				}
			}
		}

		public override MapVectorToWriteCollection ConvertValuesToMapVectorsToWrite()
		{
			MapVectorToWriteCollection ret = new MapVectorToWriteCollection();

			if (_base_map != null) ret.Add(MapVectorToWrite.BuildItem(_base_map.C, _obd.GetByteArray()));			

			return ret;
		}

		public override MapVectorToReadCollection CollectAdjustableMapVectorsToRead()
		{
			MapVectorToReadCollection ret = new MapVectorToReadCollection();

			if (_base_map != null)
			{
				try
				{					
					ret.Add(MapVectorToRead.BuildItem(_base_map.C));
				}
				catch(System.Exception)
				{
					// On failure a warning is shown and the returned collection stays empty.
					MessageBox.Show("CollectAdjustableMapVectorsToRead Error", "", MessageBoxButtons.OK, MessageBoxIcon.Warning);
				}
			}

			return ret;
		}

		public override void UpdateMapVectorReadValue(M48Lib.Communication.Data.MapVectorRead item, bool add_to_write_list, ref string[] phys_values)
		{
			if (_base_map != null)
			{
				if (_base_map.C.Name == item.Name)
				{
					_obd.Update(item.Values);

					// After the control is loaded, the read values are also converted to strings
					// in the caller's `phys_values`; a write is queued only when
					// `add_to_write_list` is set.
					item.ValuesToStrings(ref phys_values);

					if (add_to_write_list) MapVectorsToWrite.Add(MapVectorToWrite.BuildItem(_base_map.C, _obd.GetByteArray()));
				}
			}
		}

		public override void UpdateConnectedStatus(bool ecu_connected)
		{
			// While disconnected, the buttons are disabled and any previously read values are
			// cleared.
			_obd.DisableButtons = !ecu_connected;
			if (!ecu_connected)
			{
				_obd.ClearReadValues();
			}
		}
	}
}
