/*
 * Hosts a single clickable LabelButton that asks the base form to load the calibration file named
 * by the button's FileName, after an optional Yes/No confirmation. The button's appearance comes
 * from the form's FormConfigButtonCalibration options. Its font, margin and corner radius are
 * stored relative to the container width. AdjustFromConfigToControl turns stored values into
 * control values for a given panel width, and AdjustFromControlToConfig does the reverse using
 * Config.ContainerWidth. LabelButton paints its own rounded background, optional image and
 * multi-line text, and switches to alternate colors and images while a mouse button is held down.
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
    /// After construction Config holds a FormConfigButtonCalibration, and every member below casts
    /// Config back to that type.
    /// </summary>
    public class ButtonCalibrationForm : BaseForm
    {
        #region Controls

        /// <summary>
        /// The only child control; its FileName and ConfirmMessage drive the click handler.
        /// </summary>
        private LabelButton _my_button;
        #endregion
        #region BaseForm

        public override Size GetDefaultSize()
        {
            return new Size(34, 44);
        }

        public ButtonCalibrationForm(ASAP2Lib.ASAP2 p_current_asap2, int send_to_page_max_value, IFormConfig config)
            : base(p_current_asap2, send_to_page_max_value)
        {
            #region Setup config

            // The form works on the result of Clone rather than on the passed object; config must
            // be a FormConfigButtonCalibration, otherwise the as-cast yields null and the Clone
            // call throws.
            this.Config = (config as FormConfigButtonCalibration).Clone() as IFormConfig;

            #endregion

            #region Setup Conatiner and Controls

            _my_button = new LabelButton();

            _my_button.Dock = DockStyle.Fill;

            #endregion

            #region UpdateFont and Layout linked to the current container Width

            var current_button_options = (Config as FormConfigButtonCalibration).CurrentButtonCalibrationOptions;

            // Stored options are copied onto the button first, so the branch below starts from the
            // saved values.
            Reflection.CopyProperties(current_button_options, _my_button);

            // UpgradeValue 0 means the values just copied onto the button are taken as control
            // values and converted into the config; any other value means the stored values are
            // converted for Config.ContainerWidth and applied to the button.
            if (current_button_options.UpgradeValue == 0)
            {
                AdjustFromControlToConfig(_my_button, current_button_options);
            }
            else
            {
                AdjustFromConfigToControl(current_button_options, _my_button, Config.ContainerWidth);
            }

            // Set to 1 after either branch, so the next form built from this config takes the
            // config-to-control path.
            current_button_options.UpgradeValue = 1;

            #endregion

            #region Common


            //Controls
            this.panelBase.Controls.Add(_my_button);

            //Events
            _my_button.Click += new EventHandler(_my_button_Click);

            #endregion

            this.UpdateFormTitleAndCommonProperties();
        }

        /// <summary>
        /// Called with the new panel width; only font, margin and corner radius are recomputed from
        /// the stored options.
        /// </summary>
        public override void ScaleContent(int panel_width)
        {
            var current_button_options = (Config as FormConfigButtonCalibration).CurrentButtonCalibrationOptions;

            AdjustFromConfigToControl(current_button_options, _my_button, panel_width);
        }

        public void AdjustFromConfigToControl(FormConfigButtonCalibration.ButtonCalibrationOptions options, LabelButton button, int panel_width)
        {
            // Uses the panel_width argument rather than Config.ContainerWidth, so the same stored
            // values can be shown at any size; AdjustFromControlToConfig is the inverse and both
            // must handle the same properties.
            button.Font = FormConfigBase.GetControlFont(options.Font, panel_width);
            button.SimpleMargin = FormConfigBase.GetControlCoord(options.SimpleMargin, panel_width);
            button.RoundCornerRadius = FormConfigBase.GetControlCoord(options.RoundCornerRadius, panel_width);
        }

        public void AdjustFromControlToConfig(LabelButton button, FormConfigButtonCalibration.ButtonCalibrationOptions options)
        {
            // Converts against Config.ContainerWidth, not the live panel width, so the stored
            // values stay relative to the width the config records.
            options.Font = FormConfigBase.GetConfigFont(button.Font, Config.ContainerWidth);
            options.SimpleMargin = FormConfigBase.GetConfigCoord(button.SimpleMargin, Config.ContainerWidth);
            options.RoundCornerRadius = FormConfigBase.GetConfigCoord(button.RoundCornerRadius, Config.ContainerWidth);
        }

        /// <summary>
        /// This method should update all the labels and titles that depend of the translation settings
        /// </summary>
        public override void UpdateTranslations()
        {
            string base_string = (Config as FormConfigButtonCalibration).CurrentButtonCalibrationOptions.Text;

            // The text is read from the config, not from the button, so the untranslated label is
            // always the source; without a translator it is shown unchanged.
            _my_button.Text = _translator != null ? _translator.GetLBL(base_string) : base_string;

            // LabelButton.Text hides Label.Text and its setter does not repaint, so the redraw has
            // to be requested here.
            _my_button.Invalidate();
        }

        public override List<ToolStripMenuItem> GetWindowOptions()
        {
            return new List<ToolStripMenuItem>()
            {
                new ToolStripMenuItem("Set background image and properties", null, (object sender, EventArgs e) => {
                    
                    HandleWindowOptions<FormConfigButtonCalibration.ButtonCalibrationOptions>(_my_button);
                    
                    })
            };
        }

        public override void WindowOptionsChanged()
        {
            // All button properties go into the options first, then the size-dependent ones are
            // overwritten with container-relative values; swapping the two calls would leave raw
            // control sizes in the config.
            Reflection.CopyProperties(_my_button, (Config as FormConfigButtonCalibration).CurrentButtonCalibrationOptions);

            AdjustFromControlToConfig(_my_button, (Config as FormConfigButtonCalibration).CurrentButtonCalibrationOptions);
        }

        public override void CollectConfig()
        {
        }
        #endregion

        #region Event Handlers

        void _my_button_Click(object sender, EventArgs e)
        {
            // A null or empty ConfirmMessage skips the prompt and loads at once.
            if (!string.IsNullOrEmpty(_my_button.ConfirmMessage))
            {
                string base_string = _my_button.ConfirmMessage;
                var str = _translator != null ? _translator.GetLBL(base_string) : base_string;
                // Any answer other than Yes, including closing the box, cancels the load; the
                // form's title text is used as the caption.
                if (MessageBox.Show(str, this.labelTitleMain.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Warning) !=
                    DialogResult.Yes)
                {
                    return;
                }

            }

            InvokeLoadCalibration(_my_button.FileName);
        }

        #endregion

        #region My Controls

        /// <summary>
        /// Label subclass that draws everything itself in OnPaint; Text and BackColor are
        /// redeclared with new, so values set through them are seen only by code typed as
        /// LabelButton and by this painting.
        /// </summary>
        public class LabelButton : Label
        {
            #region Properties

            string _VALUE_file_name;
            public string FileName
            {
                get { return _VALUE_file_name; }
                set { _VALUE_file_name = value; }
            }

            string _VALUE_confirm_message;
            public string ConfirmMessage
            {
                get { return _VALUE_confirm_message; }
                set { _VALUE_confirm_message = value; }
            }

            double _VALUE_simple_margin;
            public double SimpleMargin
            {
                get { return _VALUE_simple_margin; }
                set
                {
                    _VALUE_simple_margin = value;
                    // Padding needs whole pixels: 2.6 becomes 3, and Math.Round's default rounding
                    // turns 2.5 into 2.
                    this.Padding = new Padding((int) Math.Round(_VALUE_simple_margin));
                    Invalidate();
                }
            }

            double _VALUE_round_corner_radius;
            public double RoundCornerRadius
            {
                get { return _VALUE_round_corner_radius; }
                set { _VALUE_round_corner_radius = value; }
            }

            Bitmap _BACKING_FIELD_bg_image;
            // Bg Image
            public Bitmap BgImage
            {
                get { return _BACKING_FIELD_bg_image; }
                set { _BACKING_FIELD_bg_image = value; Invalidate(); }
            }

            Bitmap _BACKING_FIELD_bg_image_on_mouseDown;
            // BgImageOnMousedown
            public Bitmap BgImageOnMouseDown
            {
                get { return _BACKING_FIELD_bg_image_on_mouseDown; }
                set { _BACKING_FIELD_bg_image_on_mouseDown = value; Invalidate(); }
            }

            Color _BACKING_FIELD_backcolor;
            // prop to store existing backcolor and to set backcolor
            public new Color BackColor
            {
                get { return _BACKING_FIELD_backcolor; }
                set { _BACKING_FIELD_backcolor = value; Invalidate(); }
            }

            Color _BACKING_FIELD_backcolor_onmousedown;
            // prop to store the backcolor used while the mouse is down
            public Color BackColorOnMouseDown
            {
                get { return _BACKING_FIELD_backcolor_onmousedown; }
                set { _BACKING_FIELD_backcolor_onmousedown = value; Invalidate(); }
            }

            private string _VALUE_label_text;
            public new string Text
            {
                get { return _VALUE_label_text; }
                set { _VALUE_label_text = value; }
            }
            #endregion

            // constructor
            public LabelButton()
            {
                // Defaults are no margin and a white background that turns GhostWhite while
                // pressed; AutoSize is off so the docked size is kept.
                _VALUE_simple_margin = 0;

                _BACKING_FIELD_backcolor = Color.White;

                _BACKING_FIELD_backcolor_onmousedown = Color.GhostWhite;

                this.AutoSize = false;
            }

            /// <summary>
            /// True between mouse down and mouse up; OnPaint uses it to pick the pressed color and
            /// image.
            /// </summary>
            private bool _VALUE_mouse_down;

            protected override void OnMouseDown(MouseEventArgs e)
            {
                _VALUE_mouse_down = true;

                Invalidate();

                base.OnMouseDown(e);
            }

            protected override void OnMouseUp(MouseEventArgs e)
            {
                _VALUE_mouse_down = false;

                Invalidate();

                base.OnMouseUp(e);
            }

            protected override void OnPaint(PaintEventArgs e)
            {
                try
                {
                    //draw the background

                    Color my_backcolor = _VALUE_mouse_down ? BackColorOnMouseDown : BackColor;

                    // While pressed, only the mouse-down image is used, so if that one is null no
                    // image is drawn during the press.
                    Bitmap actual_image = _VALUE_mouse_down ? _BACKING_FIELD_bg_image_on_mouseDown : _BACKING_FIELD_bg_image;

                    Brush backgroundBrush = new SolidBrush(my_backcolor);

                    e.Graphics.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;

                    // Inset by SimpleMargin on every side: a 100x40 control with margin 4 gets a
                    // fill area at (4,4) sized 92x32.
                    RectangleF fillRect = new RectangleF(
                        (float)this.SimpleMargin,
                        (float)this.SimpleMargin,
                        this.Width - (float)this.SimpleMargin * 2,
                        this.Height - (float)this.SimpleMargin * 2
                        );

                    CommonLib.Utils.FillRoundedRectangle(e.Graphics, backgroundBrush, Rectangle.Round(fillRect), RoundCornerRadius);

                    backgroundBrush.Dispose();


                    //Draw the background image if existing
                    if (actual_image != null)
                    {
                        RectangleF dest_rect = (RectangleF)this.ClientRectangle;

                        //scaling horizontal
                        float scaleX = dest_rect.Width / actual_image.Width;

                        //scaling vertical
                        float scaleY = Math.Min(dest_rect.Height / actual_image.Height, scaleX);
                        // scaleY is the smaller of the two fit ratios, so the image keeps its
                        // aspect ratio and fits both ways: a 50x50 image in a 100x40 client gives
                        // scaleX 2 and scaleY 0.8, so 40x40; only this rectangle's width and
                        // height are used.
                        Rectangle temp_dest_rect = new Rectangle(2, 2, (int)(actual_image.Width * scaleY), (int)(actual_image.Height * scaleY));

                        // Centers the fitted size: (100-40)/2 gives X 30 and Y 0; the Inflate
                        // below then shrinks it by the margin on each side, so margin 4 gives
                        // 32x32 at (34,4).
                        dest_rect.X = (dest_rect.Width - temp_dest_rect.Width) / 2;
                        dest_rect.Y = (dest_rect.Height - temp_dest_rect.Height) / 2;
                        dest_rect.Width = temp_dest_rect.Width;
                        dest_rect.Height = temp_dest_rect.Height;
                        dest_rect.Inflate(-(float)SimpleMargin, -(float)SimpleMargin);
                        e.Graphics.DrawImage(actual_image, dest_rect);
                    }


                    if (!string.IsNullOrEmpty(Text))
                    {
                        RectangleF dest_rect = (RectangleF)this.ClientRectangle;

                        // Line breaks are marked by the two-character sequence backslash n; for
                        // the overall height they become real newlines.
                        string text_to_draw = Text.Replace("\\n", Environment.NewLine);

                        var text_to_draw_measured = CustomPanelTextLabel.MeasureText(e.Graphics, text_to_draw, Font, 45);

                        float accumulated_height = text_to_draw_measured.Height;

                        // The same marker splits the text into lines, and empty pieces are
                        // dropped.
                        string[] _VALUE_lines = Text.Split(new[] { "\\n" }, StringSplitOptions.RemoveEmptyEntries);

                        // The block is centered vertically using the total measured height, and
                        // each line then moves the y position down by its own height.
                        var init_y = (dest_rect.Height - accumulated_height) / 2;

                        for (int i = 0; i < _VALUE_lines.Length; i++)
                        {
                            string line = _VALUE_lines[i];

                            var measured_string = CustomPanelTextLabel.MeasureText(e.Graphics, line, Font, 45);

                            var height = measured_string.Height;

                            PointF coord = new PointF(5, 5);

                            // Each line is centered horizontally on its own width.
                            coord.X = (dest_rect.Width - measured_string.Width) / 2;
                            coord.Y = init_y;

                            e.Graphics.DrawString(line, Font, new SolidBrush(ForeColor), coord);

                            init_y += height;

                        }
                    }
                }
                catch (Exception)
                {

                }

                // An exception in the drawing above is caught and ignored, which ends the custom
                // drawing early; the base Label paint runs in either case.
                base.OnPaint(e);
            }

            protected override void OnMouseEnter(EventArgs e)
            {
                base.OnMouseEnter(e);

                // Hand cursor while the pointer is over the button; the arrow is restored on
                // leave.
                this.Cursor = Cursors.Hand;

            }

            protected override void OnMouseLeave(EventArgs e)
            {
                base.OnMouseLeave(e);

                this.Cursor = Cursors.Arrow;

            }
        }

        #endregion
    }
}
