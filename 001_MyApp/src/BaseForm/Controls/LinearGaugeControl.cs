using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Text;
using System.Windows.Forms;
using ASAP2Lib;

namespace MyApp.BaseForm.Controls
{
    /// <summary>
    /// Vertical gauge drawn entirely in the Paint handler: a numbered scale, shaded bands below
    /// LoThValue and above HiThValue, and an arrow at the current value. Callers call Init to set
    /// the range, format and unit, then SetValue with text. Each value change invalidates the
    /// control, so the next Paint rebuilds everything from the fields. The properties are plain
    /// auto-properties, so setting one does not repaint by itself.
    /// </summary>
    public class LinearGaugeControl : UserControl
    {
        /// <summary>
        /// Stays null unless designer code fills it; Dispose checks for that before disposing.
        /// </summary>
        private IContainer components = null;

        private Timer timer1;

        /// <summary>
        /// Set only by Init. Paint maps values linearly between them, with minValue at the bottom
        /// of the scale and maxValue at the top, so it expects maxValue to be greater than
        /// minValue.
        /// </summary>
        private float minValue, maxValue;
        /// <summary>
        /// strFormat is the numeric format for the scale labels; strUnit is appended after a space
        /// to the displayed value when it is non-empty.
        /// </summary>
        private string strFormat, strUnit;
        /// <summary>
        /// Last value text, kept trimmed and parsed at paint time; while it is empty no arrow or
        /// value text is drawn.
        /// </summary>
        private string strValue;

        #region Properties
 

        public Color ValueColor { get; set; }
        public Font ValueFont { get; set; }
        public double ValueRightMargin { get; set; }
        public bool ValueShowInArrow { get; set; }

        //
        // Main gauge properties.
        //
        public int NumBars { get; set; }
        public int NumSubBars { get; set; }
        public double LeftRightBorderSize { get; set; }
        public double BarsSize { get; set; }
        public double SubBarsSize { get; set; }
        public Color BarsColor { get; set; }
        public Color SubBarsColor { get; set; }
        /// <summary>
        /// Shares its name with Control.BackColor, so inside this class it means this
        /// auto-property; the canvas fill in Paint reads it.
        /// </summary>
        public Color BackColor { get; set; }
        /// <summary>
        /// Fills the band between the thresholds, and is the arrow fill in dynamic mode when the
        /// value lies between them.
        /// </summary>
        public Color DefaultBackColor { get; set; }
        public Color OverHiThBackColor { get; set; }
        public Color UnderLoThBackColor { get; set; }
        /// <summary>
        /// With NdEnabled, a parsed value below NdThValueLo or above NdThValueHi shows NdText
        /// instead; both limits themselves still count as in range.
        /// </summary>
        public float NdThValueLo { get; set; }
        public float NdThValueHi { get; set; }
        public string NdText { get; set; }
        public bool NdEnabled { get; set; }
        /// <summary>
        /// Set the heights of the shaded bands and, in dynamic arrow mode, which band colour fills
        /// the arrow.
        /// </summary>
        public float LoThValue { get; set; }
        public float HiThValue { get; set; }
        public Color NumbersColor { get; set; }
        public double NumbersToShapeSpacing { get; set; }
        public double SubBarsLength { get; set; }
        /// <summary>
        /// Left is added before the label column, and Top and Bottom inset the scale from the
        /// canvas edges.
        /// </summary>
        public CommonLib.PaddingF GaugeMargin { get; set; }

        //
        // Arrow properties.
        //
        public double ArrowWidth { get; set; }
        public double ArrowEdgeWidth { get; set; }
        public double ArrowHeight { get; set; }
        public double ArrowRightMargin { get; set; }
        public Color ArrowColor { get; set; }
        public Color ArrowBorderColor { get; set; }
        public double ArrowBorderSize { get; set; }
        public bool ArrowFullLine { get; set; }
        /// <summary>
        /// True picks the arrow fill from the threshold band the value falls in, instead of using
        /// ArrowColor.
        /// </summary>
        public bool DynamicArrawColor { get; set; }
        public Font NumbersFont { get; set; }
        public bool BottomValueVisible { get; set; }
        public double BottomValueHeight { get; set; }
        public double BottomValueRightMargin { get; set; }
        public Color BottomValueBackColor { get; set; }
        public Color BottomValueColor { get; set; }
        public Font BottomValueFont { get; set; }
        public double BottomValueSeparatorHeight { get; set; }
        public Color BottomValueSeparatorColor { get; set; }

        #endregion

        /// <summary>
        /// The strings start empty so Paint's empty check skips the arrow until a value is set;
        /// double buffering avoids flicker because every repaint redraws the whole surface.
        /// </summary>
        public LinearGaugeControl()
        {
            InitializeComponent();

            strFormat = "";
            strUnit = "";
            strValue = "";

            DoubleBuffered = true;
        }

        /// <summary>
        /// Draws in a fixed order (canvas, bottom strip, scale background and bands, borders, bars
        /// and labels, arrow, value text), so each later layer covers the earlier ones.
        /// </summary>
        private void LinearGaugeControl_Paint(object sender, PaintEventArgs e)
        {
            Graphics g = e.Graphics;

            g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;

            // The canvas is widened by one pixel on every side, so a 200x100 client gives a
            // 202x102 rectangle at (-1,-1) and the fill leaves no edge gap.
            RectangleF aRect = base.ClientRectangle;

            //
            // Get canvas.
            //
            aRect.X -= 1;
            aRect.Y -= 1;
            aRect.Width += 2;
            aRect.Height += 2;
            // Reserves the bottom strip so the gauge does not overlap it: a 220-pixel client
            // becomes 222, and with a 2-pixel separator and a 20-pixel value area the gauge canvas
            // is 200 high.
            if (BottomValueVisible)
            {
                aRect.Height -= (float)BottomValueSeparatorHeight;
                aRect.Height -= (float)BottomValueHeight;
            }

            //
            // Paint canvas.
            //
            g.FillRectangle(new SolidBrush(this.BackColor), aRect);

            //
            // Paint bottom value area.
            //
            RectangleF aRectBottomSeparator = new RectangleF();
            aRectBottomSeparator.X = aRect.X;
            // The separator and caption rectangles are placed relative to the reduced canvas
            // bottom; the caption rectangle's Y and Height are later used to centre the bottom
            // value text.
            aRectBottomSeparator.Y = aRect.Bottom - 17;
            aRectBottomSeparator.Width = aRect.Width;
            aRectBottomSeparator.Height = (float)BottomValueSeparatorHeight;
            if (BottomValueSeparatorHeight > 0)
            {
                g.FillRectangle(new SolidBrush(BottomValueSeparatorColor), aRectBottomSeparator);
            }
            RectangleF aRectBottom = new RectangleF();
            aRectBottom.X = aRect.X;
            aRectBottom.Y = aRectBottomSeparator.Bottom - 17;
            aRectBottom.Width = aRect.Width;
            aRectBottom.Height = (float)BottomValueHeight + 17;
            if (BottomValueVisible)
            {
                g.FillRectangle(new SolidBrush(BottomValueBackColor), aRectBottom);
            }

            //
            // Get remaining canvas required to show text and gauge.
            //
            SizeF aSizeMax = g.MeasureString(minValue.ToString(strFormat), NumbersFont);
            SizeF aSizeMin = g.MeasureString(maxValue.ToString(strFormat), NumbersFont);
            float X = (float)GaugeMargin.Left;
            if (aSizeMin.Width > aSizeMax.Width)
            {
                X += aSizeMin.Width;
            }
            else
            {
                X += aSizeMax.Width;
            }
            // The scale body starts at X + NumbersToShapeSpacing and fills what is left after the
            // margins.
            float clientWidth = aRect.Width - X - (float)NumbersToShapeSpacing - (float)GaugeMargin.Right;
            float clientHeight = aRect.Height - (float)GaugeMargin.Top - (float)GaugeMargin.Bottom;

            //
            // Paint canvas.
            //
            RectangleF aRect2 = new RectangleF(X + (float)NumbersToShapeSpacing, (float)GaugeMargin.Top, clientWidth, clientHeight);
            g.FillRectangle(new SolidBrush(DefaultBackColor), aRect2);
            RectangleF aRect2Lo = aRect2, aRect2Hi = aRect2;
            // Band heights are proportional to the range. With range 0..100, HiThValue 80,
            // LoThValue 20 and clientHeight 200, each band is 40 pixels; the high band keeps the
            // top Y, and the low band is moved so it ends at the bottom.
            aRect2Hi.Height = clientHeight * (maxValue - HiThValue) / (maxValue - minValue);
            aRect2Lo.Height = clientHeight * (LoThValue - minValue) / (maxValue - minValue);
            aRect2Lo.Y = aRect2.Y + aRect2.Height - aRect2Lo.Height;
            g.FillRectangle(new SolidBrush(OverHiThBackColor), aRect2Hi);
            g.FillRectangle(new SolidBrush(UnderLoThBackColor), aRect2Lo);

            //
            // Left, right borders.
            //
            if (LeftRightBorderSize > 0)
            {
                g.DrawLine(new Pen(new SolidBrush(BarsColor), (float)LeftRightBorderSize),
                           aRect2.X, aRect2.Y - (float)BarsSize / 2.0f,
                           aRect2.X, aRect2.Y + clientHeight + (float)BarsSize / 2.0f);
                g.DrawLine(new Pen(new SolidBrush(BarsColor), (float)LeftRightBorderSize),
                           aRect2.X + clientWidth, aRect2.Y - (float)BarsSize / 2.0f,
                           aRect2.X + clientWidth, aRect2.Y + clientHeight + (float)BarsSize / 2.0f);
            }

            //
            // Bars and numbers.
            //
            if (NumBars > 1)
            {
                // tempValue is the value step and delta the pixel step. For example, range 0..100
                // with 5 bars gives labels 0, 25, 50, 75 and 100; a 200-pixel scale height gives
                // delta 50.
                float tempValue = (maxValue - minValue) / (NumBars - 1);
                float delta = aRect.Height - (float)GaugeMargin.Top - (float)GaugeMargin.Bottom;
                delta /= NumBars - 1;
                float curValue = minValue;
                for (int i = 0; i < NumBars; i += 1)
                {
                    SizeF tempNumberSize = g.MeasureString(curValue.ToString(strFormat), NumbersFont);
                    float tempNumberXPos = X - tempNumberSize.Width;
                    // Bar 0 sits at the bottom of the scale and each later bar is delta higher;
                    // its label is right-aligned to X and centred vertically on the bar using the
                    // max label's height.
                    float tempYPos = aRect.Height - (float)GaugeMargin.Bottom - delta * i;
                    g.DrawString(curValue.ToString(strFormat), NumbersFont, new SolidBrush(NumbersColor),
                                 tempNumberXPos, tempYPos - aSizeMin.Height / 2.0f);
                    // Each label value comes from repeated addition of the step to minValue.
                    curValue += tempValue;
                    if (BarsSize > 0)
                    {
                        g.DrawLine(new Pen(new SolidBrush(BarsColor), (float)BarsSize), aRect2.X, tempYPos,
                                   aRect2.X + clientWidth, tempYPos);
                    }
                    // Sub-bars fill only the gaps between bars, not the space above the top bar.
                    // With delta 50 and 4 sub-bars, subDelta is 10, giving four short ticks of
                    // SubBarsLength from the left edge.
                    if (i < NumBars - 1)
                    {
                        float subDelta = delta / (NumSubBars + 1.0f);
                        for (int j = 1; j <= NumSubBars; j += 1)
                        {
                            if (SubBarsSize > 0)
                            {
                                g.DrawLine(new Pen(new SolidBrush(SubBarsColor), (float)SubBarsSize),
                                           aRect2.X, tempYPos - subDelta * j,
                                           aRect2.X + (float)SubBarsLength, tempYPos - subDelta * j);
                            }
                        }
                    }
                }
            }
            else
            {
                // Each label is right-aligned to X using its own measured width: min at the bottom
                // scale edge, max at the top margin.
                g.DrawString(minValue.ToString(strFormat), NumbersFont, new SolidBrush(NumbersColor),
                             X - aSizeMax.Width, aRect.Height - (float)GaugeMargin.Bottom - aSizeMax.Height / 2.0f);
                g.DrawString(maxValue.ToString(strFormat), NumbersFont, new SolidBrush(NumbersColor),
                             X - aSizeMin.Width, (float)GaugeMargin.Top - aSizeMin.Height / 2.0f);
            }

            //
            // The arrow.
            //
            if (!string.IsNullOrEmpty(strValue))
            {
                // The parsed value is clamped to the range so the arrow never leaves the scale.
                float arrowValue = (float)ASAP2Lib.Common.StringToSingle(strValue);
                if (arrowValue < minValue)
                {
                    arrowValue = minValue;
                }
                if (arrowValue > maxValue)
                {
                    arrowValue = maxValue;
                }
                // Uses the same mapping as the bars. With a 200-pixel canvas, bottom margin 10,
                // clientHeight 180, range 0..100 and value 50, the arrow tip is at 200 - 10 - 90 =
                // 100.
                float yPosArrow = aRect.Height - (float)GaugeMargin.Bottom - clientHeight * (arrowValue - minValue) / (maxValue - minValue);
                // The arrow is anchored to the right edge. Its tip is at startArrowXPos, the
                // slanted sides end at endArrowXPos, and the body runs to startArrowXPos +
                // ArrowWidth, giving a left-pointing five-sided shape.
                float startArrowXPos = aRect.Width - (float)ArrowWidth - (float)ArrowRightMargin;
                float endArrowXPos = startArrowXPos + (float)ArrowEdgeWidth;
                if (ArrowFullLine == true)
                {
                    // The full-width line is drawn before the arrow path so the arrow covers it.
                    g.DrawLine(new Pen(new SolidBrush(ArrowBorderColor), (float)ArrowBorderSize),
                               5.0f, yPosArrow, aRect.Width, yPosArrow);
                }
                System.Drawing.Drawing2D.GraphicsPath aGPArrow = new System.Drawing.Drawing2D.GraphicsPath();
                aGPArrow.AddLine(startArrowXPos, yPosArrow, endArrowXPos, yPosArrow - (float)ArrowHeight / 2.0f);
                aGPArrow.AddLine(endArrowXPos, yPosArrow - (float)ArrowHeight / 2.0f,
                                 startArrowXPos + (float)ArrowWidth, yPosArrow - (float)ArrowHeight / 2.0f);
                aGPArrow.AddLine(startArrowXPos + (float)ArrowWidth, yPosArrow - (float)ArrowHeight / 2.0f,
                                 startArrowXPos + (float)ArrowWidth, yPosArrow + (float)ArrowHeight / 2.0f);
                aGPArrow.AddLine(startArrowXPos + (float)ArrowWidth, yPosArrow + (float)ArrowHeight / 2.0f,
                                 endArrowXPos, yPosArrow + (float)ArrowHeight / 2.0f);
                aGPArrow.AddLine(endArrowXPos, yPosArrow + (float)ArrowHeight / 2.0f,
                                 startArrowXPos, yPosArrow);
                Color aBrushColor;
                // Uses the clamped value: below LoThValue takes the under colour, above HiThValue
                // takes the over colour, and anything else takes the default colour. The border is
                // drawn afterwards in either mode.
                if (DynamicArrawColor == true)
                {
                    aBrushColor = DefaultBackColor;
                    if (arrowValue < LoThValue)
                    {
                        aBrushColor = UnderLoThBackColor;
                    }
                    else if (arrowValue > HiThValue)
                    {
                        aBrushColor = OverHiThBackColor;
                    }
                    g.FillPath(new SolidBrush(aBrushColor), aGPArrow);
                }
                else
                {
                    g.FillPath(new SolidBrush(ArrowColor), aGPArrow);
                }
                g.DrawPath(new Pen(new SolidBrush(ArrowBorderColor), (float)ArrowBorderSize), aGPArrow);

                //
                // Show value inside arrow.
                //
                float valNum = (float)ASAP2Lib.Common.StringToSingle(strValue);
                // The raw text is shown as given, not reformatted with strFormat; "12.5" with unit
                // "V" shows "12.5 V".
                string strDisp = strValue + (string.IsNullOrEmpty(strUnit) ? "" : " " + strUnit);
                if (NdEnabled == true)
                {
                    if (valNum < NdThValueLo || valNum > NdThValueHi)
                    {
                        strDisp = NdText;
                    }
                }
                if (ValueShowInArrow)
                {
                    // The text is right-aligned inside the arrow body, ValueRightMargin from its
                    // right end, and centred vertically on the tip.
                    SizeF aSizeArrow = g.MeasureString(strDisp, ValueFont);
                    PointF aPosArrow = new PointF(
                        startArrowXPos + (float)ArrowWidth - aSizeArrow.Width - (float)ValueRightMargin,
                        yPosArrow - aSizeArrow.Height / 2.0f);
                    g.DrawString(strDisp, ValueFont, new SolidBrush(ValueColor), aPosArrow);
                }

                //
                // Bottom caption.
                //
                if (BottomValueVisible)
                {
                    // The text is right-aligned in the caption rectangle and centred in its
                    // height.
                    SizeF aSizeBottom = g.MeasureString(strDisp, BottomValueFont);
                    PointF aPosBottom = new PointF(
                        aRectBottom.Right - aSizeBottom.Width - (float)BottomValueRightMargin,
                        aRectBottom.Y + (aRectBottom.Height - aSizeBottom.Height) / 2.0f);
                    g.DrawString(strDisp, BottomValueFont, new SolidBrush(BottomValueColor), aPosBottom);
                }
            }
        }

        /// <summary>
        /// Calculates the width in pixels that a string will occupy
        /// </summary>
        /// <param name="graphics">The graphics object to use for the calc</param>
        /// <param name="text">The text to calculate the width of</param>
        /// <param name="font">The font in which to calc the string with</param>
        /// <returns>The integer pixel width required</returns>
        public static int MeasureDisplayStringWidth(Graphics graphics, string text, Font font)
        {
            // Takes the MeasureString width, draws the text plus a trailing "W" on a 116x1 bitmap
            // shifted left by that width, then scans pixels from the right. Each step lowers the
            // result by one until a pixel's red channel differs from 107. For example, a measured
            // width of 40 with the scan stopping at its third pixel returns 37.
            Bitmap bitmap = new Bitmap(116, 1, graphics);
            SizeF size = graphics.MeasureString(text, font);
            Graphics g = Graphics.FromImage(bitmap);
            int sngWidth = (int)size.Width;
            int i;
            i = sngWidth;
            if (g != null)
            {
                // Clear the image
                g.Clear(Color.White);
 
                // Draw the string to the image, with an extra
                // character hanging off the right-hand of it.
                g.DrawString(text + "W", font, Brushes.Black, 1 - i, -font.Height / 6);
                for (int xPos = 115; xPos >= 0; xPos -= 1)
                {
                    i -= 1;
                    if (bitmap.GetPixel(xPos, 0).R != 107)
                        break;
                }
            }
            return i;
        }

        #region Set labels.

        /// <summary>
        /// Initialize
        /// </summary>
        public void Init(float min, float max, string format_string, string unit)
        {
            // Stores the range, format and unit before SetMinValue, because SetMinValue formats
            // the new minValue. Reflection.CopyProperties is then called with a new
            // LedDisplayOptions instance and this control.
            minValue = min;
            maxValue = max;
            strFormat = format_string;
            strUnit = unit;

            //
            // Reset.
            //
            SetMinValue();

            Reflection.CopyProperties(new FormConfig.FormConfigLedDisplay.LedDisplayOptions(), this, null);
        }

        /// <summary>
        /// Set value
        /// </summary>
        public void SetValue(string v)
        {
            // Both the compare and the store use the trimmed text, so repeating the same value
            // does not repaint. A null argument throws at Trim.
            if (strValue != v.Trim())
            {
                strValue = v.Trim();
                Invalidate();
            }
        }

        /// <summary>
        /// Set start
        /// </summary>
        public void SetMinValue()
        {
            // This resets the displayed value to the minimum, which puts the arrow at the bottom
            // of the scale. The value text is read back as a number when painting.
            strValue = minValue.ToString(System.Globalization.CultureInfo.InvariantCulture);

            // Repaints so the arrow moves to the bottom of the new scale.
            Invalidate();
        }

        #endregion

        /// <summary>
        /// Every layout value comes from the client size at paint time, so a resize must trigger a
        /// full repaint.
        /// </summary>
        protected override void OnSizeChanged(EventArgs e)
        {
            base.OnSizeChanged(e);
            Invalidate();
        }

        protected override void Dispose(bool disposing)
        {
            // Disposes designer components only during an explicit dispose, then lets the base
            // control release its own resources.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            // 
            // LinearGaugeControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 15F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Name = "LinearGaugeControl";
            this.Size = new System.Drawing.Size(285, 220);
            this.Paint += new System.Windows.Forms.PaintEventHandler(this.LinearGaugeControl_Paint);
            this.ResumeLayout(false);

        }

        #endregion
    }
}
