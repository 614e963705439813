/*
 * Provides two dashboard forms built on BaseForm. VoltForm shows one ASAP2 measurement on a meter
 * scaled to that measurement's lower and upper limits. ButtonParameterForm shows a clickable label
 * that queues a fixed value to be written to one measurement or to one VALUE-type adjustable. Each
 * form works on a clone of the config it is given and resolves the first configured item against
 * the current ASAP2 data to set the title and unit. Adding a valid node replaces that single item.
 * Display options pass between config and controls through Reflection.CopyProperties. The button's
 * font, margin and corner radius are stored relative to the container width and are rescaled
 * whenever the panel width changes.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Drawing2D;

using ASAP2Lib;
using ASAP2Lib.Sections;
using static ASAP2Lib.ASAP2_SectionsForm;

using M48Lib;
using M48Lib.Communication.Data;

using MeasurementValue = MyApp.MeasurementValue;
using TreeNode = ASAP2Lib.ASAP2_SectionsForm.TreeNode;

using CommonLib;


namespace MyApp
{
    namespace BaseForm
    {

#region "volt"

        /// <summary>
        /// Meter window for a single measurement. Read values are stored in the item's tree node,
        /// and the meter is only moved when RefreshData or RestoreMeasurementValueItem pushes a
        /// node value to it.
        /// </summary>
        public class VoltForm : BaseForm
        {

            /// <summary>
            /// Fills panelBase. Its meterEx1 settings are loaded from CurrentVoltOptions in the
            /// constructor and written back to the config in CollectConfig.
            /// </summary>
            private Controls.VoltControl _VoltControl;

#region "form"

            /// <summary>
            /// Adds six border widths to each side of a 400 by 400 area, plus the title bar height
            /// to the height. If CalculatedBorderSize returns 4, the default size is 424 wide and
            /// 424 plus the title bar height tall.
            /// </summary>
            public override Size GetDefaultSize()
            {
                return new Size(400+CalculatedBorderSize()*6, 400 + CalculatedBorderSize()*6 + TitleBarHeight());
            }

            

#endregion

            /// <summary>
            /// The cast to FormConfigVolt throws if the clone is not that type. Every later change
            /// goes to the clone, not to the config object that was passed in.
            /// </summary>
            public VoltForm(ASAP2 p_current_asap2,   int send_to_page_max_value , FormConfig.IFormConfig config) : base(p_current_asap2, send_to_page_max_value)
            {
                Config = (FormConfig.FormConfigVolt)((ICloneable)config).Clone();
           
                _VoltControl = new Controls.VoltControl();
                _VoltControl.Dock = DockStyle.Fill;
                // Saved meter options are applied before either Init overload runs, so each branch
                // below starts from the stored appearance.
                Reflection.CopyProperties( ((FormConfig.FormConfigVolt)Config).CurrentVoltOptions, _VoltControl.meterEx1);


                // Three fallback cases each call the parameterless Init and clear the unit: there
                // are no items, there is no ASAP2 data, or the label is not found. Only the
                // successful lookup scales the meter to real limits.
                if ((Config.Items.Count() == 0))
                {
                    Config.Title = Properties.Txt.unassigned;
                    TitleUnitText = "";
                    _VoltControl.Init();
                }
                else  if ( _current_asap2 == null)
                {
                    Config.Title = Properties.Txt.cannot_find_asap_data;
                    TitleUnitText = "";
                    _VoltControl.Init();
                }
                else
                {
                  
                    // Only the first item is looked up. The form treats the config as holding at
                    // most one measurement.
                    T_MEASUREMENT measurement = _current_asap2.Get_MeasurementObject(Config.Items[0].Label);
                    if ((measurement == null))
                    {

                        Config.Title = Properties.Txt.cannot_find_asap_data;
                        TitleUnitText = "";
                        _VoltControl.Init();
                    }
                    else
                    {
                        Config.Title = measurement.P_Name;
                        TitleUnitText = measurement.Get_Unit();
                        // The limits are narrowed to float. The meter therefore gets the ASAP2
                        // limits at single precision.
                        _VoltControl.Init
                            ((float)measurement.Get_LowerLimit(), 
                            (float)measurement.Get_UpperLimit(),
                            measurement.Get_Unit());
                    }

                   
                }
          

                // The control is added after initialization, and the title refresh runs last so
                // that it picks up the Title and TitleUnitText chosen above.
                panelBase.Controls.Add(_VoltControl);
                UpdateFormTitleAndCommonProperties();
                

                _menu_main__rename_Disable();

          
            }

            /// <summary>
            /// Repeats the constructor's resolution against the current ASAP2 data. When there are
            /// no items, it returns without calling Init, so the meter keeps its previous scale;
            /// the other failure paths reset it with the parameterless Init.
            /// </summary>
            public override void RebuildList()
            {
                if (Config.Items.Count() == 0)
                {
                    Config.Title = Properties.Txt.unassigned;
                    TitleUnitText = "";
                    return;
                }
                else if (_current_asap2 == null)
                {
                    Config.Title = Properties.Txt.cannot_find_asap_data;
                    TitleUnitText = "";  //no unit to show for now
                    _VoltControl.Init();
                    return;
                }

                T_MEASUREMENT measurement = _current_asap2.Get_MeasurementObject(Config.Items[0].Label);
                if ((measurement == null))
                {
                    Config.Title = Properties.Txt.cannot_find_asap_data;
                    TitleUnitText = "";
                    _VoltControl.Init();
                    return;
                }

                Config.Title = measurement.P_Name;

                TitleUnitText = measurement.Get_Unit();

                _VoltControl.Init((float)measurement.Get_LowerLimit(), 
                            (float)measurement.Get_UpperLimit(), 
                            measurement.Get_Unit());

            }

#region "window options"
            /// <summary>
            /// Returns one menu entry. Its handler edits the meter through the VoltOptions type.
            /// </summary>
            public override List<ToolStripMenuItem> GetWindowOptions()
            {     

                // The menu edits the meter (meterEx1) directly on the control; CollectConfig later copies
                // them into the config.
                return new List<ToolStripMenuItem>() {
                    new ToolStripMenuItem( Properties.Txt.voltpanel_options, null ,
                    (sender, e) => HandleWindowOptions<FormConfig.FormConfigVolt.VoltOptions>(_VoltControl.meterEx1))  };
            }
            /// <summary>
            /// Mirrors the constructor's copy in the opposite direction. Meter edits made through
            /// the window options reach CurrentVoltOptions only when this runs.
            /// </summary>
            public override void CollectConfig()
            {
                Reflection.CopyProperties(_VoltControl.meterEx1,  ((FormConfig.FormConfigVolt)Config).CurrentVoltOptions);
            }
#endregion


#region "measurement etc"
            /// <summary>
            /// Silently ignores null nodes, nodes with children and non-measurement nodes. A node
            /// already in Items is also ignored, so dropping the current measurement again changes
            /// nothing.
            /// </summary>
            public override void AddNode(TreeNode node)
            {

                if (node == null)
                {
                    return;
                }


                //handle only adding the measurement. it would be odd to add an "adjustable" to a VOLT form.
                if (node.HasChildren)
                    return;

                if (!node.IsMeasurement)
                    return;


                if (!Config.Items.Contains(node))
                {

                    T_MEASUREMENT measurement = _current_asap2.Get_MeasurementObject(node.Label);

                    // An unknown label leaves the title, the items and the meter untouched.
                    if ((measurement == null))
                    {
                        return;
                    }



                    Config.Title = measurement.P_Name;
                    TitleUnitText = measurement.Get_Unit();

                    UpdateFormTitleAndCommonProperties();


                    // Keeps the single-item rule. An empty list gets the node appended, and
                    // otherwise slot 0 is overwritten, so Items [A] followed by dropping B becomes
                    // [B].
                    if (Config.Items.Count() == 0)
                    {
                        Config.Items.Add(node);
                    }
                    else
                    {
                        Config.Items[0] = node;//replace existing
                    }
                    _VoltControl.Init((float)measurement.Get_LowerLimit(), 
                            (float)measurement.Get_UpperLimit(),
                            measurement.Get_Unit());


                    // The base handling runs only after a measurement has resolved and the item
                    // has been stored.
                    base.AddNode(node);
                }

            }

            public override void BaseForm_DragDrop(object sender, DragEventArgs e)
            {
                //form just accepts one drag event measurement.
                TreeNodes nodes = DragEventArgsToASAP2TreeNodes(e);
                AddNodes(nodes);
            }



            /// <summary>
            /// Matches the read by its section name against item labels, so reads for other
            /// measurements are dropped. The value is only stored on the node here; the meter moves
            /// on the next RefreshData.
            /// </summary>
            public override void UpdateMeasurementReadValue(MeasurementRead item)
            {
                TreeNode f = Config.Items.FindMeasurementByLabel(item.Section.P_Name);
                if ( f!=null)
                {
                    f.UpdateMeasurementValue(item.Section, item.Values);
                }    
            }


            /// <summary>
            /// Combo measurements feed the meter the node's integer value and all other
            /// measurements feed its Value. Items whose label no longer resolves are skipped.
            /// </summary>
            public override void RefreshData()
            {
                foreach (TreeNode node in Config.Items)
                {
                    T_MEASUREMENT measurement = _current_asap2.Get_MeasurementObject(node.Label);
                    if (measurement != null)
                    {
                        if (measurement.Is_Combo())
                        {
                            _VoltControl.SetValue(node.IntValue);
                        }
                        else
                        {
                            _VoltControl.SetValue(node.Value);
                        }
                    }

                }
            }

            /// <summary>
            /// Only the first entry of PhysValues is used, so the item must carry at least one
            /// value. Unlike UpdateMeasurementReadValue, this method moves the meter immediately.
            /// </summary>
            public override void RestoreMeasurementValueItem(MeasurementValue.MeasurementValueItem measurement_value_item)
            {
                TreeNode node = Config.Items.FindMeasurementByLabel(measurement_value_item.Name);
                if ( node!=null)
                {
                    T_MEASUREMENT f = _current_asap2.Get_MeasurementObject(node.Label);
                    if ( f==null)
                    {
                        return;
                    }
                    node.UpdateMeasurementValue(f, measurement_value_item.PhysValues[0]);
                    if(f.Is_Combo())
                    {
                        _VoltControl.SetValue(node.IntValue);
                    }
                    else
                    {
                        _VoltControl.SetValue(node.Value);
                    }
                }


              
            }

            /// <summary>
            /// A disconnect drops the meter to its minimum. A reconnect changes nothing until the
            /// next RefreshData sets a value.
            /// </summary>
            public override void UpdateConnectedStatus(bool ecu_connected)
            {
                if ( ecu_connected == false)
                {
                    _VoltControl.SetMinValue();
                }
            }
#endregion
        }
#endregion

#region "button parameter"
        /// <summary>
        /// Clickable button window. Each click queues a write of the button's ValueToSend to the
        /// single configured item.
        /// </summary>
        public class ButtonParameterForm : BaseForm
        {

#region "form"
            /// <summary>
            /// This form uses a fixed size and, unlike VoltForm, adds no border or title bar
            /// allowance.
            /// </summary>
            public override Size GetDefaultSize()
            {
                return new Size(340 , 440);
            }
#endregion

            private ButtonParameterForm.LabelButton _LabelButton;

            /// <summary>
            /// Chooses the queue used by handle_button_click: true for a VALUE adjustable and false
            /// for a measurement. It stays at its default false in the constructor when the item
            /// cannot be resolved or is not of VALUE type.
            /// </summary>
            private bool _Sending_To_Adjustable;

            public ButtonParameterForm(ASAP2 p_current_asap2, int send_to_page_max_value, FormConfig.IFormConfig config) : base(p_current_asap2, send_to_page_max_value)
            {
                
                Config = (FormConfig.FormConfigButtonParameter)((ICloneable)config).Clone();

                FormConfig.FormConfigButtonParameter.ButtonParameterOptions options;

                if (Config.Items.Count() == 0)
                {
                    Config.Title = Properties.Txt.unassigned;
                    TitleUnitText = "";
                }
                else if ( _current_asap2 == null)
                {
                    Config.Title = Properties.Txt.cannot_find_asap_data;
                    TitleUnitText = "";
                }
                else
                {
                    // The adjustable lookup comes first, so a label known both as an adjustable
                    // and as a measurement is treated as an adjustable.
                    T_CHARACTERISTIC adjustable = _current_asap2.Get_AdjustableObject(Config.Items[0].Label);


                    

                    if ((adjustable == null))
                    {
                        T_MEASUREMENT measurement = _current_asap2.Get_MeasurementObject(Config.Items[0].Label);
                        if ((measurement == null))
                        {
                            Config.Title = Properties.Txt.cannot_find_asap_data;
                            TitleUnitText = "";
                        }
                        else
                        {
                            _Sending_To_Adjustable = false;
                            Config.Title = measurement.P_Name;
                            TitleUnitText = measurement.Get_Unit();
   
                        }

                    }
                    else
                    {

                        // An adjustable that is not of VALUE type gets the value_not_supported
                        // title, and the flag is left at its default.
                        if (adjustable.Is_Type_VALUE == false)
                        {
                            Config.Title = Properties.Txt.value_not_supported;
                            TitleUnitText = "";


                        }
                        else
                        {

                            _Sending_To_Adjustable = true;

                            Config.Title = adjustable.P_Name;
                            TitleUnitText = adjustable.Get_Unit();
  
                        }

                        

                    }

                }

                _LabelButton = new LabelButton();
                _LabelButton.Dock = DockStyle.Fill;
               
                // The options are copied onto the button by reflection. This includes the button's
                // own BackColor and Text properties, which hide the Label versions.
                options = ((FormConfig.FormConfigButtonParameter)Config).CurrentButtonParameterOptions;
                Reflection.CopyProperties(options, _LabelButton);
              

                // UpgradeValue 0 marks options whose font, margin and radius are still absolute.
                // Those values, now on the control, are converted into width-relative values and
                // stored. Any other value means the stored values are already relative, and they
                // are scaled to the control using ContainerWidth.
                if (options.UpgradeValue == 0)
                {

                    AdjustFromControlToConfig(_LabelButton, options);

                }
                else
                {
                    AdjustFromConfigToControl(options, _LabelButton, Config.ContainerWidth);
                }



                
                //update value
                options.UpgradeValue = 1;


                panelBase.Controls.Add(_LabelButton);

                // Wired after the control is set up. Every click goes through handle_button_click.
                _LabelButton.Click += handle_button_click;

                UpdateFormTitleAndCommonProperties();


                _menu_main__rename_Disable();
            }


            /// <summary>
            /// Recomputes the font, margin and radius for the new panel width from the
            /// width-relative options. The config itself is left unchanged.
            /// </summary>
            public override void ScaleContent(int panel_width)
            {
                AdjustFromConfigToControl(((FormConfig.FormConfigButtonParameter)Config).CurrentButtonParameterOptions, _LabelButton, panel_width);
            }



            /// <summary>
            /// Reverse of AdjustFromControlToConfig. Both methods go through the FormConfigBase
            /// converters, so a round trip at the same width should return the same values.
            /// </summary>
            public void AdjustFromConfigToControl(FormConfig.FormConfigButtonParameter.ButtonParameterOptions options,
                                                    LabelButton control, int panel_width)
            {
                control.Font = FormConfig.FormConfigBase.GetControlFont(options.Font, panel_width);

                control.SimpleMargin = FormConfig.FormConfigBase.GetControlCoord(options.SimpleMargin, panel_width);
                control.RoundCornerRadius = FormConfig.FormConfigBase.GetControlCoord(options.RoundCornerRadius, panel_width);
            }
            /// <summary>
            /// Converts against Config.ContainerWidth, not the current panel width, so the stored
            /// relative values refer to the container's width.
            /// </summary>
            public void AdjustFromControlToConfig(ButtonParameterForm.LabelButton control,
                                        FormConfig.FormConfigButtonParameter.ButtonParameterOptions options)
            {

                options.Font = FormConfig.FormConfigBase.GetConfigFont(control.Font, Config.ContainerWidth);
           
                options.SimpleMargin = FormConfig.FormConfigBase.GetConfigCoord(control.SimpleMargin, Config.ContainerWidth);
                options.RoundCornerRadius = FormConfig.FormConfigBase.GetConfigCoord(control.RoundCornerRadius, Config.ContainerWidth);
            }


            /// <summary>
            /// Clicks do nothing when no item is assigned.
            /// </summary>
            private void handle_button_click(object sender, EventArgs e)
            {
                if (Config.Items.Count() == 0)
                {
                    return;
                }


                TreeNode node = Config.Items[0];


                string value = _LabelButton.ValueToSend;
                // The node shows the sent value with the send suffix attached. The queued write
                // carries the raw value without the suffix.
                node.Value = value + Properties.Txt.send_suffix;
     



                // The flag chosen at assignment time decides whether the write goes to the
                // adjustable queue or the measurement queue.
                if (_Sending_To_Adjustable)
                {
                    AdjustablesToWrite.Add(new AdjustableToWrite(node.Label, value));
                }
                else
                {
                  
                    MeasurementsToWrite.Add(new MeasurementToWrite(node.Label, value));
                }


            }


            /// <summary>
            /// Uses the translated label when a translator is present and the raw configured text
            /// otherwise. The Invalidate call is needed because the LabelButton Text setter does
            /// not repaint.
            /// </summary>
            public override void UpdateTranslations()
            {


                string new_text = ((FormConfig.FormConfigButtonParameter)Config).CurrentButtonParameterOptions.Text;
                _LabelButton.Text = _translator != null ? _translator.GetLBL(new_text) : new_text;



                _LabelButton.Invalidate();
            }


#region "window options"
            public override List<ToolStripMenuItem> GetWindowOptions()
            {
                return new List<ToolStripMenuItem>() {
                    new ToolStripMenuItem( Properties.Txt.button_parameter_options, null ,
                    (sender, e) => HandleWindowOptions<FormConfig.FormConfigButtonParameter.ButtonParameterOptions>(_LabelButton))  };
            }

            /// <summary>
            /// The order matters. CopyProperties first writes the control's absolute font, margin
            /// and radius into the options, and AdjustFromControlToConfig then overwrites those
            /// three with width-relative values.
            /// </summary>
            public override void WindowOptionsChanged()
            {
                Reflection.CopyProperties(_LabelButton, ((FormConfig.FormConfigButtonParameter)Config).CurrentButtonParameterOptions);
            
                AdjustFromControlToConfig(_LabelButton, ((FormConfig.FormConfigButtonParameter)Config).CurrentButtonParameterOptions);
            }



            /// <summary>
            /// Left empty because WindowOptionsChanged already keeps the options in step with the
            /// button.
            /// </summary>
            public override void CollectConfig()
            {
               
            }

#endregion


#region "measurement etc"
            /// <summary>
            /// Unlike VoltForm, this method reports each rejection in a message box and accepts
            /// both measurements and adjustables. It has no duplicate check, so adding the current
            /// node again repeats the assignment and base.AddNode.
            /// </summary>
            public override void AddNode(TreeNode node)
            {
                if (node == null)
                {
                    return;
                }


                if (node.HasChildren)
                {
                    MessageBox.Show(Properties.Txt.adjustable_wrong_type);
                    return;
                }


                if (node.IsMeasurement)
                {
                    T_MEASUREMENT measurement = _current_asap2.Get_MeasurementObject(node.Label);
                    if ((measurement == null))
                    {
                        MessageBox.Show(Properties.Txt.cannot_find_asap_data);
                        return;
                    }
                    // The flag is set only once the lookup succeeds. A rejected node keeps the
                    // previous target kind.
                    _Sending_To_Adjustable = false;


                    Config.Title = measurement.P_Name;
                    TitleUnitText = measurement.Get_Unit();

                }
                else  //adjustable
                {
                    T_CHARACTERISTIC adjustable = _current_asap2.Get_AdjustableObject(node.Label);
                    if ((adjustable == null))
                    {
                  
                        MessageBox.Show(Properties.Txt.cannot_find_asap_data);
                        return;
                    }

                    // Only VALUE adjustables are accepted, because a click sends one scalar value.
                    if (adjustable.Is_Type_VALUE == false)
                    {
                        MessageBox.Show(Properties.Txt.invalid_adjustable_type);
                        return;
                    }

                    _Sending_To_Adjustable = true;


                    Config.Title = adjustable.P_Name;
                    TitleUnitText = adjustable.Get_Unit();

                }


                UpdateFormTitleAndCommonProperties();


                // Single-item rule, the same as VoltForm: append when empty, otherwise replace
                // slot 0.
                if (Config.Items.Count() == 0)
                {
                    Config.Items.Add(node);
                }
                else
                {
                    Config.Items[0] = node;//replace existing
                }


                base.AddNode(node);


            }

            public override void BaseForm_DragDrop(object sender, DragEventArgs e)
            {
                //form just accepts one drag event measurement.
                TreeNodes nodes = DragEventArgsToASAP2TreeNodes(e);
                AddNodes(nodes);
            }



            /// <summary>
            /// A disconnect disables the button, and a connect enables it.
            /// </summary>
            public override void UpdateConnectedStatus(bool ecu_connected)
            {
                _LabelButton.Enabled = ecu_connected;
            }

            /// <summary>
            /// Each refresh re-enables the button, whatever connection state was reported earlier.
            /// </summary>
            public override void RefreshData()
            {
                _LabelButton.Enabled = true;
            }
#endregion


            /// <summary>
            /// Label subclass that paints itself. It draws a rounded background, an optional bitmap
            /// scaled to fit, and centered multi-line text, and it swaps the color and image while
            /// the mouse button is held down.
            /// </summary>
            public class LabelButton : Label
            {

              

                private string _ValueToSend;
                public string ValueToSend
                {
                    get => _ValueToSend;
                    set => _ValueToSend = value;
                }






                /// <summary>
                /// The setter also sets Padding to the rounded margin. Math.Round rounds halves to
                /// even, so 2.5 gives padding 2 and 3.5 gives 4.
                /// </summary>
                private double _SimpleMargin;
                public double SimpleMargin
                {
                    set
                    {
                        _SimpleMargin = value;
                        base.Padding = new Padding((int)Math.Round(_SimpleMargin));
                        Invalidate();
                    }
                    get => _SimpleMargin;
                }
              
            

                /// <summary>
                /// The setter does not call Invalidate, so a new radius shows on the next repaint.
                /// </summary>
                private double _RoundCornerRadius;
                public double RoundCornerRadius
                {
                    set => _RoundCornerRadius = value;
                    get => _RoundCornerRadius;
                }
         

                private Bitmap _BgImage;
                public Bitmap BgImage
                {
                    get => _BgImage;
                    set
                    {
                        _BgImage = value;
                        Invalidate();
                    }

                }

                private Bitmap _BgImageOnMouseDown;
                public Bitmap BgImageOnMouseDown
                {
                    get => _BgImageOnMouseDown;
                    set
                    {
                        _BgImageOnMouseDown = value;
                        Invalidate();
                    }

                }


                /// <summary>
                /// Hides Control.BackColor. Only OnPaint reads this value, and code holding a Label
                /// or Control reference still sees the base property.
                /// </summary>
                private Color _BackColor;
                new public Color BackColor
                {
                    get => _BackColor;
                    set
                    {
                        _BackColor = value;
                        Invalidate();
                    }
                }

                private Color _BackColorOnMouseDown;
                public Color BackColorOnMouseDown
                {
                    get => _BackColorOnMouseDown;
                    set
                    {
                        _BackColorOnMouseDown = value;
                        Invalidate();
                    }
                }

                /// <summary>
                /// Hides Label.Text and does not repaint on set. OnPaint draws this value, split on
                /// the Properties.Txt.lf marker.
                /// </summary>
                private string _Text;
                new public string Text
                {
                    get => _Text;
                    set => _Text = value;
                }

               
                /// <summary>
                /// AutoSize is turned off so that the docked size is kept instead of fitting the
                /// text.
                /// </summary>
                public LabelButton()
                {
                    _SimpleMargin = 0;
                    _RoundCornerRadius = 10;
                    _BackColor = Color.White;
                    _BackColorOnMouseDown = Color.GhostWhite;
                    base.AutoSize = false;
                }

                /// <summary>
                /// Set on mouse down and cleared on mouse up. Each change calls Invalidate so the
                /// pressed color and image appear at once.
                /// </summary>
                protected bool _OnMouseDown;
                override protected void OnMouseDown(MouseEventArgs e)
                {
                    _OnMouseDown = true;
                    Invalidate();
                    base.OnMouseDown(e);
                }

                override protected void OnMouseUp(MouseEventArgs e)
                {
                    _OnMouseDown = false;
                    Invalidate();
                    base.OnMouseUp(e);
                }




                /// <summary>
                /// Any exception during the custom drawing is swallowed, and base.OnPaint still
                /// runs afterwards.
                /// </summary>
                override protected void OnPaint(PaintEventArgs e)
                {

                    try
                    {
                      
                        bool get = _OnMouseDown;
                     

                        Color c =   get ? BackColorOnMouseDown : BackColor;
                        Bitmap bmp = get ? _BgImageOnMouseDown : _BgImage;

                
                        Brush bg = new SolidBrush(c);
                    
                        e.Graphics.SmoothingMode = SmoothingMode.AntiAlias;
                        // Insets the background by the margin on every side. A 100 by 40 control
                        // with margin 4 gives a rectangle at (4,4) of 92 by 32, which is rounded
                        // to integers before filling.
                        RectangleF r = new RectangleF((float)_SimpleMargin, (float)_SimpleMargin,
                       Size.Width - (float)(_SimpleMargin * 2),
                       Size.Height - (float)(_SimpleMargin * 2));

                 
                        CommonLib.Utils.FillRoundedRectangle(e.Graphics, bg, Rectangle.Round(r), (float)this._RoundCornerRadius);
                        bg.Dispose();
          
                        if ( bmp != null)
                        {
                            
                            // Scales the image by the smaller of the width and height ratios to
                            // keep its aspect ratio. A 200 by 100 client area and a 50 by 50
                            // bitmap give factors 4 and 2, so the image is drawn 100 by 100 at x
                            // 50, y 0, then shrunk by the margin on each side.
                            RectangleF target = ClientRectangle;
                            float factor_x = target.Width / bmp.Width;
                            float factor_y = target.Height / bmp.Height;
                            float factor = Math.Min(factor_y, factor_x);
                            var newSize = new Rectangle(0, 0,
                            (int)(bmp.Width * factor), (int)(bmp.Height * factor));


                            target.X = (target.Width - newSize.Width) / 2;
                            target.Y = (target.Height - newSize.Height) / 2;
                            target.Width = newSize.Width;
                            target.Height = newSize.Height;
                            target.Inflate(-(float)_SimpleMargin, -(float)_SimpleMargin);
                            e.Graphics.DrawImage(bmp, target);
                        }


                        // The whole text is measured with the marker turned into line breaks to
                        // find the block height. The block starts at half the leftover height:
                        // height 30 in a 100-pixel control starts at y 35. Empty lines are dropped
                        // from the split.
                        if (!string.IsNullOrEmpty(Text))
                        {

                            RectangleF solid = ((RectangleF)(ClientRectangle));
                            string NEW_TEXT = Text.Replace(Properties.Txt.lf, Environment.NewLine);
                            SizeF size = MyApp.BaseForm.Controls.CustomPanelTextLabel.MeasureText(e.Graphics, NEW_TEXT, this.Font, base.Width);
                            var height = size.Height;

                            string[] lines = Text.Split(new[] { Properties.Txt.lf },
                                StringSplitOptions.RemoveEmptyEntries);

                            float yTop = (solid.Height - height) / 2;
                            foreach (string line in lines)
                            {
                                size = MyApp.BaseForm.Controls.CustomPanelTextLabel.MeasureText(e.Graphics, line, this.Font, base.Width);
                                var height2 = size.Height;
                                // Both starting coordinates are overwritten: each line is centered
                                // horizontally and placed below the previous line's measured
                                // height.
                                PointF point = new PointF(5, 5);
                                point.X = (solid.Width - size.Width) / 2;
                                point.Y = yTop;
                                e.Graphics.DrawString(line, this.Font, new SolidBrush(base.ForeColor), point);

                              
                                yTop = yTop + height2;


                            }
                        }

                    
                    }
                    catch (Exception)
                    {

                    }

                    base.OnPaint(e);
                }

                /// <summary>
                /// Shows the hand cursor while the pointer is over the button.
                /// </summary>
                protected override void OnMouseEnter(EventArgs e)
                {
                    base.OnMouseEnter(e);
                    Cursor = Cursors.Hand;
                }

                /// <summary>
                /// Restores the arrow cursor when the pointer leaves.
                /// </summary>
                protected override void OnMouseLeave(EventArgs e)
                {
                    base.OnMouseLeave(e);
                    Cursor = Cursors.Arrow;
                }
            }

        }
#endregion

    }

}
