/*
 * Draws a status lamp whose colour, optional background image and blinking are chosen by matching
 * the current value against the PhysValues list, with an optional text label on top. SetValue
 * stores the value and the label text and asks for a repaint, and the paint handler does all the
 * drawing from the properties and that stored state. A single timer both flips the blink phase and
 * forces a repaint at a steady pace. The paint handler also resets the timer interval, so the
 * blink rate follows whichever entry currently matches.
 */
namespace MyApp.BaseForm.Controls
{
    using System.ComponentModel;
    using System.Drawing;
    using System.Windows.Forms;
    using System;
    using System.Drawing.Drawing2D;
    using static MyApp.FormConfig.FormConfigLedDisplay;
    using CommonLib;

    /// <summary>LED Displaye Control</summary>
    public class LedDisplayControl : System.Windows.Forms.UserControl
    {
        /// <summary>
        /// The same timer drives both blinking and the fixed repaint cadence; it runs from
        /// construction until the control is disposed.
        /// </summary>
        private Timer _Timer;
        /// <summary>
        /// Set by each timer tick and cleared by the paint that uses it, so the blink phase flips
        /// once per tick and not on every repaint caused by SetValue or a resize.
        /// </summary>
        private bool _NowBlinkOn;
        /// <summary>
        /// Current blink phase: true draws the lamp colour, false draws the background colour so
        /// the shape vanishes.
        /// </summary>
        private bool _Blink;
        /// <summary>
        /// Worked out again on every paint from the matched entry, so it never holds a value over
        /// from an earlier state.
        /// </summary>
        private bool mIsBlink;
        private LedDisplayOptions.PhysValueCollection mPhysValues;
        private Color mDefaultDisplayColor;
        private LedDisplayOptions.ShapeType mShape;
        private bool mShowPhysValue;
        private Font mPhysValueFont;
        private ContentAlignment mPhysValueTextAlign;
        private Color mPhysValueForeColor;
        private Color mPhysValueBackColor;
        private double mShapeMargin;
        private Color mBackColor;
        private double mCornerRadius;
        /// <summary>
        /// Key matched against each entry's trimmed Value; SetValue stores it already trimmed.
        /// </summary>
        private string mCurrentPhysValue;
        /// <summary>
        /// Text drawn when ShowPhysValue is on; SetValue falls back to the value itself when this
        /// is empty.
        /// </summary>
        private string mCurrentDispalyString;
        private System.ComponentModel.IContainer components;

        /// <summary>
        /// Construct
        /// </summary>
        public LedDisplayControl()
        {
            _Blink = true;
            this.mCurrentPhysValue = "";
            this.mCurrentDispalyString = "";
            this.DoubleBuffered = true;
            this.InitializeComponent();
            _Timer = new Timer();
            _Timer.Interval = 500; // 500ms
            _Timer.Tick += _Timer_Tick;
            _Timer.Start();
        }

        /// <summary>Blink Timer Tick Event</summary>
        private void _Timer_Tick(object sender, EventArgs e)
        {
            // Only marks that a blink period has passed; Paint decides whether the phase actually
            // flips.
            _NowBlinkOn = true;
            this.Invalidate();
        }

        /// <summary>Paint</summary>
        private void LedDisplayControl_Paint(object sender, PaintEventArgs e)
        {
            // When no entry matches, the lamp uses the default colour, has no image and does not
            // blink.
            Color dispColor = this.DefaultDisplayColor;
            Bitmap bgImage = null;
            this.mIsBlink = false;

            // The first entry whose trimmed Value equals the current value wins; later duplicates
            // are ignored.
            foreach (LedDisplayOptions.PhysValue pv in this.PhysValues)
            {
                if (pv.Value.Trim() == this.mCurrentPhysValue)
                {
                    dispColor = pv.DisplayColor;
                    bgImage = pv.BgImage;

                    // A BlinkTime below 90 means steady light, so 0 turns blinking off; 90 or more
                    // becomes the timer period in milliseconds.
                    if (pv.BlinkTime < 90)
                    {
                        this.mIsBlink = false;
                    }
                    else
                    {
                        _Timer.Interval = pv.BlinkTime;
                        this.mIsBlink = true;
                    }
                    break;
                }
            }

            // Without a blinking match the timer goes back to 500 ms, so it still repaints at that
            // pace.
            if (this.mIsBlink == false)
            {
                _Timer.Interval = 500;
            }

            Graphics graph = e.Graphics;
            graph.SmoothingMode = SmoothingMode.AntiAlias;

            RectangleF rect = (RectangleF)this.ClientRectangle;
            // Uses the BackColor declared below, which hides the base property, so the base
            // control colour never shows here.
            graph.FillRectangle(new SolidBrush(this.BackColor), rect);

            SolidBrush br = null;
            if (this.mIsBlink == true)
            {
                // A repaint without a pending tick keeps the current phase, so only ticks change
                // the visible state.
                if (_NowBlinkOn)
                {
                    _NowBlinkOn = false;
                    _Blink = !_Blink;
                }
                if (_Blink)
                {
                    br = new SolidBrush(dispColor);
                }
                else
                {
                    br = new SolidBrush(this.BackColor);
                }
            }
            else
            {
                br = new SolidBrush(dispColor);
            }

            switch (this.Shape)
            {
                case LedDisplayOptions.ShapeType.FILL:
                    // FILL uses the whole client area minus the margin on every side, with rounded
                    // corners.
                    rect.Inflate(-(float)this.ShapeMargin, -(float)this.ShapeMargin);
                    CommonLib.Utils.FillRoundedRectangle(graph, br, System.Drawing.Rectangle.Round(rect), (float)this.RoundCornerRadius);
                    break;

                case LedDisplayOptions.ShapeType.SQUARE:
                    // Cuts the area to a centred square. For 100x60 the result has X=20 and width
                    // 60; for 60x100 it has Y=20 and height 60.
                    if (rect.Width > rect.Height)
                    {
                        rect.X = (rect.Width - rect.Height) / 2;
                        rect.Width = rect.Height;
                    }
                    else
                    {
                        rect.Y = (rect.Height - rect.Width) / 2;
                        rect.Height = rect.Width;
                    }
                    rect.Inflate(-(float)this.ShapeMargin, -(float)this.ShapeMargin);
                    CommonLib.Utils.FillRoundedRectangle(graph, br, System.Drawing.Rectangle.Round(rect), (float)this.RoundCornerRadius);
                    break;

                // Same square cut as SQUARE, but the shape is an ellipse inscribed in that square,
                // which makes a circle.
                case LedDisplayOptions.ShapeType.ROUND:
                    if (rect.Width > rect.Height)
                    {
                        rect.X = (rect.Width - rect.Height) / 2;
                        rect.Width = rect.Height;
                    }
                    else
                    {
                        rect.Y = (rect.Height - rect.Width) / 2;
                        rect.Height = rect.Width;
                    }
                    rect.Inflate(-(float)this.ShapeMargin, -(float)this.ShapeMargin);
                    graph.FillEllipse(br, rect);
                    break;
            }

            if (bgImage != null)
            {
                RectangleF cliRect = (RectangleF)this.ClientRectangle;
                // The image is scaled by the smaller of the two fit ratios so it keeps its
                // proportions. For a 100x60 client and a 50x50 image: ratioX 2, ratioY min(1.2, 2)
                // = 1.2, giving 60x60 placed at X=20, Y=0, then shrunk by the margin.
                float ratioX = cliRect.Width / bgImage.Width;
                float ratioY = Math.Min(cliRect.Height / bgImage.Height, ratioX);
                Rectangle rt = new Rectangle(0, 0, (int)(bgImage.Width * ratioY), (int)(bgImage.Height * ratioY));

                cliRect.X = (cliRect.Width - rt.Width) / 2;
                cliRect.Y = (cliRect.Height - rt.Height) / 2;
                cliRect.Width = rt.Width;
                cliRect.Height = rt.Height;
                cliRect.Inflate(-(float)this.ShapeMargin, -(float)this.ShapeMargin);
                graph.DrawImage(bgImage, cliRect);
            }

            // 表示データを描画
            if (this.ShowPhysValue == true)
            {
                // The label is placed from its measured size, so the backing box below fits the
                // text exactly.
                SizeF szString = graph.MeasureString(this.mCurrentDispalyString, this.PhysValueFont);
                rect = (RectangleF)this.ClientRectangle;
                RectangleF rtText = new RectangleF(new PointF(0, 0), szString);
                float x = 0.0f;
                float y = 0.0f;
                switch (this.PhysValueTextAlign)
                {
                    case ContentAlignment.TopLeft:
                        // Left, right, top and bottom positions keep the margin from the edge;
                        // centre positions ignore the margin and centre on the full client size.
                        x = (float)this.ShapeMargin;
                        y = (float)this.ShapeMargin;
                        break;

                    case ContentAlignment.TopCenter:
                        x = (rect.Width - rtText.Width) / 2;
                        y = (float)this.ShapeMargin;
                        break;

                    case ContentAlignment.TopRight:
                        x = rect.Width - (float)this.ShapeMargin - rtText.Width;
                        y = (float)this.ShapeMargin;
                        break;

                    case ContentAlignment.MiddleLeft:
                        x = (float)this.ShapeMargin;
                        y = (rect.Height - rtText.Height) / 2;
                        break;

                    case ContentAlignment.MiddleCenter:
                        x = (rect.Width - rtText.Width) / 2;
                        y = (rect.Height - rtText.Height) / 2;
                        break;

                    case ContentAlignment.MiddleRight:
                        x = rect.Width - (float)this.ShapeMargin - rtText.Width;
                        y = (rect.Height - rtText.Height) / 2;
                        break;

                    case ContentAlignment.BottomLeft:
                        x = (float)this.ShapeMargin;
                        y = rect.Height - (float)this.ShapeMargin - rtText.Height;
                        break;

                    case ContentAlignment.BottomCenter:
                        x = (rect.Width - rtText.Width) / 2;
                        y = rect.Height - (float)this.ShapeMargin - rtText.Height;
                        break;

                    case ContentAlignment.BottomRight:
                        x = rect.Width - (float)this.ShapeMargin - rtText.Width;
                        y = rect.Height - (float)this.ShapeMargin - rtText.Height;
                        break;

                    default:
                        // Any other alignment value leaves the label at the top-left corner with
                        // no margin.
                        break;
                }

                rtText.X = x;
                rtText.Y = y;

                // Transparent means no backing box; any other colour fills the measured text area
                // first.
                if (this.PhysValueBackColor != Color.Transparent)
                {
                    graph.FillRectangle(new SolidBrush(this.PhysValueBackColor), rtText);
                }

                graph.DrawString(this.mCurrentDispalyString, this.PhysValueFont, new SolidBrush(this.PhysValueForeColor), rtText.Location);
            }
        }

        /// <summary>Measure String Width (Dual Line Supported)</summary>
        /// <param name="graphics">graphics object</param>
        /// <param name="text">display string</param>
        /// <param name="font">display font</param>
        /// <returns>string width</returns>
        public static int MeasureDisplayStringWidth(
            Graphics graphics,
            string text,
            Font font)
        {
            // The bitmap is 32 columns wide and 1 pixel high, so it holds only the right end of
            // one pixel row through the text.
            Bitmap bitmap = new Bitmap(32, 1, graphics);
            SizeF sizef = graphics.MeasureString(text, font);

            Graphics graphics1 = Graphics.FromImage(bitmap);
            int width = (int)sizef.Width;
            if (graphics1 == null)
            {
                return width;
            }

            graphics1.Clear(Color.White);
            // The text is drawn so that its measured width ends near column 32, and its middle row
            // falls on row 0 because of the upward shift by half the font height.
            int x = width;
            // A trailing ideographic space is drawn after the text, so the strip ends in blank
            // columns.
            graphics1.DrawString(text + "　", font, Brushes.Black, 32 - x, -font.Height / 2);

            // Walks left from column 30 and takes one off the measured width for each column until
            // it finds a non-white pixel. That column is also counted. Example: width 50, columns
            // 30 and 29 white, column 28 dark gives 47.
            for (int i = 30; i >= 0; i--)
            {
                x -= 1;
                if (bitmap.GetPixel(i, 0).R != 255)
                {
                    break;
                }
            }

            return x;
        }

        /// <summary>初期化</summary>
        public void Init()
        {
            // Resets the lamp settings by copying the properties of a new LedDisplayOptions onto
            // this control through Reflection.CopyProperties.
            Reflection.CopyProperties(new LedDisplayOptions(), this);
        }

        public LedDisplayOptions.PhysValueCollection PhysValues
        {
            get { return this.mPhysValues; }
            set { this.mPhysValues = value; }
        }

        public System.Drawing.Color DefaultDisplayColor
        {
            get { return this.mDefaultDisplayColor; }
            set { this.mDefaultDisplayColor = value; }
        }

        public LedDisplayOptions.ShapeType Shape
        {
            get { return this.mShape; }
            set { this.mShape = value; }
        }

        public bool ShowPhysValue
        {
            get { return this.mShowPhysValue; }
            set { this.mShowPhysValue = value; }
        }

        public Font PhysValueFont
        {
            get { return this.mPhysValueFont; }
            set { this.mPhysValueFont = value; }
        }

        public ContentAlignment PhysValueTextAlign
        {
            get { return this.mPhysValueTextAlign; }
            set { this.mPhysValueTextAlign = value; }
        }

        public Color PhysValueForeColor
        {
            get { return this.mPhysValueForeColor; }
            set { this.mPhysValueForeColor = value; }
        }

        public Color PhysValueBackColor
        {
            get { return this.mPhysValueBackColor; }
            set { this.mPhysValueBackColor = value; }
        }

        public double ShapeMargin
        {
            get { return this.mShapeMargin; }
            set { this.mShapeMargin = value; }
        }

        /// <summary>
        /// Hides the inherited BackColor; it is used only by Paint for the clear and for the
        /// blink-off phase.
        /// </summary>
        public new Color BackColor
        {
            get { return this.mBackColor; }
            set { this.mBackColor = value; }
        }

        public double RoundCornerRadius
        {
            get { return this.mCornerRadius; }
            set { this.mCornerRadius = value; }
        }

        /// <summary>
        /// <para>物理値表示を空文字に設定します。</para>
        /// <para>LED表示エリアを再描画します。</para>
        /// </summary>
        public void SetValue()
        {
            this.SetValue("", "");
        }

        /// <summary>
        /// <para>物理値表示を指定された文字に設定します。</para>
        /// <para>LED表示エリアを再描画します。</para>
        /// </summary>
        public void SetValue(string current_value, string display_string)
        {
            // Both strings are trimmed, so they must not be null.
            current_value = current_value.Trim();
            display_string = display_string.Trim();
            if (string.IsNullOrEmpty(display_string))
            {
                display_string = current_value;
            }

            // An unchanged pair skips the repaint, so calling it again with the same value costs
            // nothing.
            if (current_value == this.mCurrentPhysValue && display_string == this.mCurrentDispalyString)
            {
                return;
            }

            this.mCurrentPhysValue = current_value;
            this.mCurrentDispalyString = display_string;
            this.Invalidate();
        }

        /// <summary>Size Chagned</summary>
        protected override void OnSizeChanged(System.EventArgs e)
        {
            base.OnSizeChanged(e);
            this.Invalidate();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            // Stops the timer started in the constructor so it no longer ticks or repaints after
            // disposal.
            if (disposing && (_Timer != null))
            {
                _Timer.Stop();
                _Timer.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.SuspendLayout();
            //
            // LedDisplayControl
            //
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Name = "LedDisplayControl";
            this.Size = new System.Drawing.Size(70, 58);
            this.Paint += new PaintEventHandler(this.LedDisplayControl_Paint);
            this.ResumeLayout(false);
        }
    }
}
