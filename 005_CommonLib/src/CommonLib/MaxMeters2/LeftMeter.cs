/*
 * Draws a narrow, partial circular gauge as a Windows Forms control, with numbered major ticks,
 * optional sub-ticks, needles and a value readout. InitRegions builds a set of nested rectangles
 * from the client size on every paint. PaintBars then narrows them to the left half of the
 * background and stores the resulting label box in _digits, which PaintNumbers and PaintText read
 * later, so the paint order in OnPaint matters. Tick and label positions come from
 * GetPositionFromAngle, which maps a degree angle onto an ellipse inside a rectangle. The
 * _demo_mode flag decides whether ticks advance upward or downward from StartAngle and whether
 * sub-ticks are drawn.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace CommonLib.MaxMeters2
{
    public partial class LeftMeter : BaseMeter
    {
        private RectangleF _smallR;
        private RectangleF _background;
        private RectangleF _digits;
        private RectangleF _extBar;
        private RectangleF _midBar;
        private RectangleF _intBar;
        private RectangleF _extArrow;
        private RectangleF _dashboard;
        /// <summary>
        /// Set true by the constructor. When true, ticks and labels step from StartAngle towards
        /// larger angles and sub-ticks are drawn; otherwise they step towards smaller angles with
        /// no sub-ticks.
        /// </summary>
        private bool _demo_mode;

        /// <summary>
        /// Starting size given to the control before InitRegions recomputes the width from the
        /// height.
        /// </summary>
        private const int _original_width = 110;

        private const int _original_height = 110;

        private const int _margin = 9;

        private const float _angle_offset = 0;

        /// <summary>
        /// Sum of both bar margins, the bar height and 2 pixels, recomputed by InitRegions.
        /// Together with the font size it sets how far the label box sits inside the bar
        /// rectangles.
        /// </summary>
        private int _angle_extra;

        public LeftMeter() : base()
        {

            _demo_mode = true;
            // User painting with double buffering and all painting in WM_PAINT limits flicker, and
            // ResizeRedraw repaints on every size change. Transparent back colors are allowed
            // because _back_color starts as Transparent.
            SetStyle(ControlStyles.SupportsTransparentBackColor, true);
            SetStyle(ControlStyles.DoubleBuffer, true);
            SetStyle(ControlStyles.UserPaint, true);
            SetStyle(ControlStyles.ResizeRedraw, true);
            SetStyle(ControlStyles.AllPaintingInWmPaint, true);
            SetStyle(ControlStyles.Opaque, false);
            SetStyle(ControlStyles.ContainerControl, true);
            InitLeftMeter();

        }

        private void InitLeftMeter()
        {

            Name = "LeftSkin";
            Width = _original_width;
            Height = _original_height;
            _start_angle = 60;
            _stop_angle = 110;
            _back_color = Color.Transparent;
            // The size is in pixels, so Font.Size feeds directly into the pixel insets computed in
            // InitRegions and PaintBars.
            Font = new System.Drawing.Font("Tahoma", 20.0f, GraphicsUnit.Pixel);
            InitRegions();
            // This comes after the first InitRegions call, so that call's width change is not
            // handled here; later size changes recompute the regions.
            this.Resize += LeftMeter_Resize;

        }

        void LeftMeter_Resize(object sender, EventArgs e)
        {

            InitRegions();

        }


        protected override void OnPaint(System.Windows.Forms.PaintEventArgs e)
        {

            e.Graphics.SmoothingMode = SmoothingMode.AntiAlias;

            // Regions are rebuilt on every paint, so they match the current client size before any
            // painter reads them.
            InitRegions();

            // PaintBars must run before PaintNumbers and PaintText because it sets _digits to the
            // half-width label box they place text in.
            PaintBackground(e.Graphics);
            PaintBorder(e.Graphics);
            PaintInnerShadow(e.Graphics);
            PaintBars(e.Graphics);
            PaintArrows(e.Graphics);
            PaintNumbers(e.Graphics);
            PaintText(e.Graphics);

            e.Graphics.SmoothingMode = SmoothingMode.Default;

        }

        /// <summary>
        /// Fills _background with a 45-degree gradient from dark grey to the current back color. It
        /// draws nothing when the back color is transparent, the border width is zero or the
        /// rectangle is empty. With color changes enabled, the over-threshold color applies above
        /// HiThValue and the under-threshold color below LoThValue; the under check runs second, so
        /// it wins if both hold.
        /// </summary>
        protected virtual void PaintBackground(Graphics g)
        {

            if (_back_color == Color.Transparent)
            {
                return;
            }

            if (_border_width == 0)
            {
                return;
            }

            if (_background.IsEmpty)
            {
                return;
            }

            Color back_color = _back_color;

            if (Value > HiThValue && EnableBackColorChanges)
            {
                back_color = _over_th_back_color;
            }

            if (Value < LoThValue && EnableBackColorChanges)
            {
                back_color = _under_th_back_color;
            }

            using (Brush _background_brush = new LinearGradientBrush(
                    _background,
                    Color.FromArgb(84, 84, 84),
                    back_color,
                    45.0f))
            {
                g.FillRectangle(_background_brush, _background);
            }

        }

        protected virtual void PaintBorder(Graphics g)
        {

            if (_border_width == 0)
            {
                return;
            }

            RectangleF _border_brush = _background;
            _border_brush.Inflate((float)(-_border_width / 2), (float)(-_border_width / 2));

        }

        /// <summary>
        /// Draws a 6-pixel semi-transparent black outline along _background, with the same skip
        /// conditions on border width and empty area. Both gradient stops share one color, so the
        /// stroke is uniform.
        /// </summary>
        protected virtual void PaintInnerShadow(Graphics g)
        {

            if (_border_width == 0)
            {
                return;
            }

            RectangleF r = _background;

            if (r.IsEmpty)
            {
                return;
            }

            Brush brush = new LinearGradientBrush(_background, Color.FromArgb(58, Color.Black), Color.FromArgb(58, Color.Black), 45.0f);

            using (Pen _pen = new Pen(brush, 6.0f))
            {
                // Truncated to integer coordinates for DrawRectangle.
                Rectangle re = new Rectangle((int)r.X, (int)r.Y, (int)r.Width, (int)r.Height);
                g.DrawRectangle(_pen, re);
            }

            // The brush is disposed only after the pen built from it has been released.
            brush.Dispose();

        }

        /// <summary>
        /// Writes one label per major tick, stepping both angle and value by equal fractions of
        /// their ranges; NumBars must be at least 2 for these steps to be finite. Example:
        /// StartAngle 60, StopAngle 110, NumBars 6, Min 0 and Max 100 give a 10-degree and 20-unit
        /// step. Labels 0, 20, ..., 100 then land at 60, 70, ..., 110 degrees in demo mode, or at
        /// 60, 50, ..., 10 otherwise.
        /// </summary>
        protected virtual void PaintNumbers(Graphics g)
        {

            // _digits here is the box last set by PaintBars, which runs earlier in OnPaint.
            RectangleF _rect = _digits;

            //
            // Write bar numbers
            //

            double extBarAngle = (double)(StopAngle - StartAngle) / (double)(NumBars - 1);
            double bar_value = (double)(Max - Min) / (double)(NumBars - 1);
            double angle = StartAngle;
            double v = Min;

            for (int i = 0; i < NumBars; i++)
            {

                // Rounding to _decimals places keeps accumulated floating error in v out of the
                // labels.
                string s = Math.Round(v, this._decimals).ToString();

                //
                // Calculate text size
                //

                SizeF textSize = MeasureMultilineString(g, s, this.Font, (int)_rect.Width);

                // 
                // Calculate text position
                //

                PointF textPos = GetPositionFromAngle(angle, textSize);

                // The value always increases; only the angle direction depends on demo mode.
                v += bar_value;

                if (!_demo_mode)
                {
                    angle -= extBarAngle;
                }
                else
                {
                    angle += extBarAngle;
                }

                //
                // Paint number
                //

                using (Brush _b = new SolidBrush(this.BarNumbersColor))
                {
                    g.DrawString(s, Font, _b, textPos);
                }
            }

        }

        /// <summary>
        /// Math.Cos and Math.Sin take radians, so GetPositionFromAngle converts through
        /// DegreeToRadian.
        /// </summary>
        internal static class MathUtil
        {
            public static double DegreeToRadian(double angle)
            {
                return Math.PI * angle / 180.0;
            }

            public static double RadianToDegree(double angle)
            {
                return (angle * 180.0f) / Math.PI;
            }
        }

        protected virtual RectangleF rect2rectF(Rectangle r)
        {
            return new RectangleF(r.X, r.Y, r.Width, r.Height);
        }

        protected virtual Rectangle rectF2rect(RectangleF r)
        {
            // The casts truncate toward zero, so fractional edges are dropped rather than rounded.
            return new Rectangle((int)r.X, (int)r.Y, (int)r.Width, (int)r.Height);
        }

        /// <summary>
        /// Works on the left half of _background and recomputes the label box, the three bar
        /// rectangles and _digits from it, replacing what InitRegions set. Major ticks are 10-pixel
        /// lines from _midBar to _intBar. When the border width is zero it also draws a ring around
        /// the half box and, unless the back color is transparent, fills it with the
        /// threshold-chosen color.
        /// </summary>
        protected virtual void PaintBars(System.Drawing.Graphics g)
        {
            RectangleF _rect = _background;
            RectangleF _outBarBoundBox = _rect;
            float x = _outBarBoundBox.X;
            float y = _outBarBoundBox.Y;
            float width = _outBarBoundBox.Width * 0.5f;
            float height = _outBarBoundBox.Height;

            _outBarBoundBox = new System.Drawing.RectangleF(x, y, width, height);

            RectangleF _r = _outBarBoundBox;

            // 
            // Calculate outer and inner rectangles
            //

            RectangleF _outer_bar_rect = _r;
            _outer_bar_rect.Inflate(-(_angle_extra + this.Font.Size), -(_angle_extra + this.Font.Size));

            _extBar = _r;
            _extBar.Inflate(-(_border_width + _bar_outer_margin), -(_border_width + _bar_outer_margin));

            _midBar = _outer_bar_rect;
            // Positive amounts grow the label box, so _midBar encloses _intBar and both lie
            // outside the labels.
            _midBar.Inflate(_bar_inner_margin + _bar_height, _bar_inner_margin + _bar_height);

            _intBar = _outer_bar_rect;
            _intBar.Inflate(_bar_inner_margin, _bar_inner_margin);

            // 
            // Paint indicators background area (arc)
            // 
            if (_border_width == 0)
            {

                RectangleF _r1 = _r;

                //
                // Paint border
                //
                using (Brush borderB = new LinearGradientBrush(
                        _background,
                        Color.FromArgb(34, Color.Black),
                        Color.FromArgb(53, Color.White),
                        45.0f))
                {
                    using (Pen borderP = new Pen(borderB, 6.0f))
                    {
                        g.DrawEllipse(borderP, _r1);
                    }
                }

                if ((_back_color != Color.Transparent))
                {

                    Color c = _back_color;

                    if (Value > HiThValue && EnableBackColorChanges)
                    {
                        c = _over_th_back_color;
                    }

                    if (Value < LoThValue && EnableBackColorChanges)
                    {
                        c = _under_th_back_color;
                    }

                    // The fill covers the inner half of the 6-pixel ring just drawn. Its gradient
                    // runs from the chosen color to grey, the reverse of PaintBackground.
                    using (Brush b = new LinearGradientBrush(
                            _r1,
                            c,
                            Color.FromArgb(84, 84, 84),
                            45.0f))
                    {
                        g.FillEllipse(b, _r1);
                    }
                }
            }

            // PaintNumbers and PaintText use this half-width label box later in the same paint.
            _digits = _outer_bar_rect;

            double extBarAngle = (double)(StopAngle - StartAngle) / (double)(NumBars - 1);

            double angle = StartAngle;

            for (int i = 0; i < NumBars; i++)
            {

                //
                // Paint bars
                //

                PaintExtBar(g, _midBar, _intBar, angle, 10.0f, _bar_color);

                // Sub-ticks fill the gap toward the next major tick, so they are skipped after the
                // last one.
                if (_demo_mode && i < (NumBars - 1))
                {

                    //
                    // Add subbars
                    //

                    double extBarSubAngle = extBarAngle / (NumSubBars + 1);
                    double sub_angle = angle;

                    // NumSubBars + 2 iterations cover both ends of the gap. With a 10-degree gap
                    // and NumSubBars 4 the step is 2, so 7-pixel sub-ticks from _extBar to _midBar
                    // land at +0, +2, ..., +10 degrees, and the ends coincide with major ticks.
                    for (int j = 0; j < NumSubBars + 2; j++)
                    {

                        //
                        // Paint sub-bars
                        //

                        PaintExtBar(g, _extBar, _midBar, sub_angle, 7.0f, _bar_color);

                        sub_angle += extBarSubAngle;

                    }
                }

                //
                // Rotate angle for next bar
                //

                if (!_demo_mode)
                {
                    angle -= extBarAngle;
                }
                else
                {
                    angle += extBarAngle;
                }

            }

        }

        /// <summary>
        /// The max-value arrow is drawn first, so the needle for the current Value paints over it
        /// where they overlap.
        /// </summary>
        protected virtual void PaintArrows(System.Drawing.Graphics g)
        {

            // 
            // Paint Max Value Arrow
            //

            if (EnableMaxValueArrow)
            {

                PaintIntArrow(g, MaxValue, MaxValueArrowColor);

            }

            // 
            // Paint Needle
            //

            PaintIntArrow(g, Value, ArrowColor);

        }

        /// <summary>
        /// Shows _real_value formatted with ValueFormat, with Unit on a second line when it is
        /// non-empty, in a font 10 units larger than the control font. Only the Y of the quarter
        /// point of _digits is used. The left edge of the text is set at the control width minus 79
        /// percent of the text width minus 26 pixels.
        /// </summary>
        protected virtual void PaintText(System.Drawing.Graphics g)
        {

            //
            // Calculate X and Y
            //

            float X = (_digits.Width / 4) + _digits.X;
            float Y = (_digits.Height / 4) + _digits.Y;

            PointF p = new PointF(X, Y);

            //
            // Calculate Text
            //

            string txtDisplay = string.Format("{0:" + ValueFormat + "}", _real_value);

            if (Unit.Length > 0)
            {
                txtDisplay += "\n" + Unit;
            }

            //
            // Paint Text
            //

            using (Font f = new Font(Font.FontFamily, (Font.Size + 10.0f), FontStyle.Regular))
            {
                Color color = ValueColor;

                //
                // Calculate size
                //

                SizeF size = MeasureMultilineString(g, txtDisplay, f, (int)_digits.Width);

                PointF pnt = new PointF(ClientRectangle.Width - (size.Width * 0.79f) - 26, p.Y - (size.Height / 4.0f));
                g.DrawString(txtDisplay, f, new SolidBrush(color), pnt);
            }

        }

        /// <summary>
        /// Draws one tick as a straight line between the points at the same angle on the inner and
        /// outer rectangles, so its length is the gap between those boxes in that direction.
        /// </summary>
        private static void PaintExtBar(Graphics g, RectangleF outerBox, RectangleF innerBox, double angle, float barWidth, Color barColor)
        {

            using (Pen _p = new Pen(barColor, barWidth))
            {
                PointF _inner_bar_point = GetPositionFromAngle(innerBox, angle);
                PointF _outer_bar_point = GetPositionFromAngle(outerBox, angle);

                g.DrawLine(_p, (_inner_bar_point), (_outer_bar_point));
            }

        }

        /// <summary>
        /// LineLimit counts only lines that fit completely, and wrapping at width makes the height
        /// grow per line, which covers the Unit line in PaintText.
        /// </summary>
        private static SizeF MeasureMultilineString(Graphics g, string s, Font f, int width)
        {

            // Measure how far the string is
            StringFormat sFormat = new StringFormat(StringFormat.GenericTypographic);

            sFormat.FormatFlags = sFormat.FormatFlags | StringFormatFlags.LineLimit;
            sFormat.Trimming = StringTrimming.None;

            return g.MeasureString(s, f, width, sFormat);
        }

        /// <summary>
        /// Shifts the point by an angle-dependent fraction of the text size so labels sit beside
        /// the tick. At 0 degrees it moves half the width left and a quarter of the height up. At
        /// 90 degrees it moves a quarter of the width left and stays put vertically.
        /// </summary>
        private PointF GetPositionFromAngle(double angle, SizeF textSize)
        {
            PointF pos = GetPositionFromAngle(this._digits, angle);
            pos.X -= (float)(textSize.Width / 4.0f * (1 + Math.Cos(MathUtil.DegreeToRadian(angle))));
            pos.Y -= (float)(textSize.Height / 4.0f * (1 - Math.Sin(MathUtil.DegreeToRadian(angle))));
            return pos;
        }

        /// <summary>
        /// Maps degrees onto an ellipse whose radii are a quarter of the rectangle's width and
        /// height, centred a quarter of the way in from its top-left corner. Y is negated because
        /// screen y grows downward, so larger angles move up. For a 100 by 100 box at the origin, 0
        /// degrees gives (50, 25) and 90 degrees gives (25, 0).
        /// </summary>
        private static PointF GetPositionFromAngle(RectangleF r, double angle)
        {

            double _width = r.Width / 4;
            double _height = r.Height / 4;

            double x = (float)(_width * Math.Cos(MathUtil.DegreeToRadian(angle))) + _width + r.X;
            double y = -(float)(_height * Math.Sin(MathUtil.DegreeToRadian(angle))) + _height + r.Y;

            return new PointF((float)x, (float)y);

        }

        /// <summary>
        /// Forces the width to the height divided by 2.97, truncated, so a height of 110 gives 37,
        /// then builds the nested rectangles. _background ends up 142 pixels larger than the client
        /// area in each dimension and starts at (-7, -7); a 37 by 110 client gives (-7, -7, 179,
        /// 252), so the dial extends past the control edges. _digits sits inside it by _angle_extra
        /// plus the font size. _intBar, _midBar and _extArrow grow outward from _digits, while
        /// _extBar shrinks inward from _background.
        /// </summary>
        private void InitRegions()
        {

            int _wSize = (int)(this.Height / 2.97f);

            Width = _wSize;

            _angle_extra = _bar_outer_margin + _bar_inner_margin + 2 + _bar_height;
            _smallR = ClientRectangle;

            _smallR.Inflate(67, 67);
            _smallR.Width -= 6;
            _smallR.Height -= 6;

            _background = _smallR;
            _background.Inflate(7, 7);
            _background.Offset(67, 67);

            _digits = _background;
            _digits.Inflate(-(_angle_extra + this.Font.Size), -(_angle_extra + this.Font.Size));

            _extBar = _background;
            _extBar.Inflate(-(_border_width + _bar_outer_margin), -(_border_width + _bar_outer_margin));

            _midBar = _digits;
            _midBar.Inflate(_bar_inner_margin + _bar_height, _bar_inner_margin + _bar_height);

            _intBar = _digits;
            _intBar.Inflate(_bar_inner_margin, _bar_inner_margin);

            _extArrow = _digits;
            int delta = _bar_inner_margin + 16;
            _extArrow.Inflate(delta, delta);

            _dashboard = _digits;
            // Shrinks _digits by a fiftieth of its width on every side.
            _dashboard.Inflate(-_digits.Width / 50, -_digits.Width / 50);

        }

    }
}
