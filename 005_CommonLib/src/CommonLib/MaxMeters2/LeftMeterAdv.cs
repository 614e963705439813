/*
 * Draws a WinForms gauge control whose visible part is a full dial or one half (top, left, right
 * or bottom). The dial carries tick bars, sub bars, numbers, a value text, a trapezoid needle, a
 * center dot and an optional value strip along the bottom. OnPaint draws from the base class
 * properties, recomputing its geometry on each call: it trims ClientRectangle by margins, centers
 * each ring's ellipse on the flat edge in half modes, and steps from StartAngle to StopAngle,
 * placing ticks with GetPointOnEllipse. A second set of protected virtual Paint* helpers works
 * instead from rectangles cached in fields by CalcularareSuprafeteFolosite, which runs at
 * construction and on each Resize; PaintBars rewrites some of those fields, and PaintNumbers and
 * PaintText read _numbers_rect. The two ellipse helpers turn in opposite senses: GetPointOnEllipse
 * clockwise on screen, GetPosByAngle counterclockwise.
 */
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System;

namespace CommonLib.MaxMeters2
{
    public partial class LeftMeterAdv : BaseMeterAdv
    {
        #region Constructor

        /// <summary>
        /// Turns on owner painting with redraw on resize, then lets InitVariables size the control
        /// and build the cached rectangles.
        /// </summary>
        public LeftMeterAdv()
        {
            // Allows BackColor to be Color.Transparent, which OnPaint uses for its first fill.
            SetStyle(ControlStyles.SupportsTransparentBackColor, true);
            SetStyle(ControlStyles.SupportsTransparentBackColor, true);
            // UserPaint together with AllPaintingInWmPaint sends all drawing, background included,
            // through OnPaint; ResizeRedraw repaints the whole control whenever its size changes,
            // since all geometry depends on the size.
            SetStyle(ControlStyles.UserPaint, true);
            SetStyle(ControlStyles.AllPaintingInWmPaint, true);
            SetStyle(ControlStyles.ContainerControl, false);
            SetStyle(ControlStyles.ResizeRedraw, true);
            InitVariables();
        }

        #endregion

        #region Variables

        // Structures
        private RectangleF GaugeRoundRect; // Actual Gauge Rect with shadows and gradient smooth effect 

        /// <summary>
        /// Cached rectangles derived from ClientRectangle in CalcularareSuprafeteFolosite and
        /// refreshed on Resize; PaintBars also rewrites _bars_rect, _bar_dist_rect, _half_rect and
        /// _numbers_rect.
        /// </summary>
        private RectangleF _rr_corrected;
        private RectangleF _half_rect;
        private RectangleF _numbers_rect;
        private RectangleF _bars_rect;
        private RectangleF _bar_dist_rect;
        private RectangleF _half_half_square;
        private RectangleF _margin_rect;

        /// <summary>
        /// Initial control size in pixels, applied by InitVariables.
        /// </summary>
        private const int Width1 = 110;
        private const int Height1 = 110;
        /// <summary>
        /// Chooses whether PaintNumbers and PaintBars add or subtract the tick spacing; PaintBars
        /// draws sub ticks only while it is true.
        /// </summary>
        private bool _clockwise = true;
        private const int BarGap = 9;
        private const float BarStart = 0F;
        /// <summary>
        /// Sum of both bar margins, the bar length and 2 pixels, used to inset _numbers_rect from
        /// GaugeRoundRect.
        /// </summary>
        private float _bar_dist;

        #endregion

        #region Init Functions

        /// <summary>
        /// Sets the default size, angle fields, transparent back color and Tahoma fonts, then
        /// builds the cached geometry.
        /// </summary>
        private void InitVariables()
        {
            // Control 
            Name = "LeftMeterAdv";
            Width = Width1;
            Height = Height1;
            _start_angle = 60;
            _stop_angle = 110;
            _back_color = Color.Transparent;
            // Fonts
            BarNumbersFont = new Font("Tahoma", 20, GraphicsUnit.World);
            ValueFont = new Font("Tahoma", 20, GraphicsUnit.World);

            // Must run after the fonts are set, because _numbers_rect is inset by
            // BarNumbersFont.Size, and after Width and Height, because it reads ClientRectangle.
            CalcularareSuprafeteFolosite();
            // Keeps the cached rectangles in step with later size changes.
            Resize += LeftMeterAdv_Resize;
        }

        /// <summary>
        /// Derives every cached rectangle from ClientRectangle plus the base class margins and the
        /// numbers font size.
        /// </summary>
        private void CalcularareSuprafeteFolosite()
        {
            _bar_dist = (float)(_bar_outer_margin + _bar_inner_margin + 2 + _bar_len);
            _rr_corrected = ClientRectangle;

            // For the default 110 x 110 size, the -8 inflate and the 6-pixel trim give
            // _rr_corrected (8,8,88,88). Growing that by 7 and moving it by -8 makes
            // GaugeRoundRect (-7,-7,102,102).
            float fx = -8;
            float fy = -8;
            _rr_corrected.Inflate(fx, fy);
            _rr_corrected.Width = _rr_corrected.Width - 6;
            _rr_corrected.Height = _rr_corrected.Height - 6;
            GaugeRoundRect = _rr_corrected;
            GaugeRoundRect.Inflate(7, 7);
            GaugeRoundRect.Offset(fx, fy);

            _numbers_rect = GaugeRoundRect;
            // Shrinks GaugeRoundRect on each side by _bar_dist plus the numbers font size, leaving
            // room outside it for the tick ring and the labels.
            _numbers_rect.Inflate(-(_bar_dist + BarNumbersFont.Size), -(_bar_dist + BarNumbersFont.Size));

            _bars_rect = GaugeRoundRect;
            // Outer edge of the tick ring, just inside the border width and _bar_outer_margin.
            _bars_rect.Inflate(-((float)_border_width + _bar_outer_margin), -((float)_border_width + _bar_outer_margin));
            _bar_dist_rect = _numbers_rect;
            // _bar_dist_rect and _half_rect grow back out from _numbers_rect: _half_rect by
            // _bar_inner_margin, _bar_dist_rect by that plus _bar_len. A main tick drawn between
            // them is therefore _bar_len long.
            _bar_dist_rect.Inflate((float)(_bar_inner_margin + _bar_len), (float)(_bar_inner_margin + _bar_len));

            _half_rect = _numbers_rect;
            _half_rect.Inflate(_bar_inner_margin, _bar_inner_margin);
            // calculate 4 half and half-half 
            _half_half_square = _numbers_rect;
            // A square 26 pixels further out than _half_rect on each side.
            float inflate_by = _bar_inner_margin + 26;
            _half_half_square.Inflate(inflate_by, inflate_by);

            _margin_rect = _numbers_rect;
            // Shrinks by 1/14.5 of the numbers width on each side, so a 29-pixel-wide
            // _numbers_rect loses 2 pixels per side.
            _margin_rect.Inflate(-_numbers_rect.Width / 14.5f, -_numbers_rect.Width / 14.5f);
        }

        #endregion

        #region Paint

        /// <summary>
        /// Paints the complete gauge; the cached rectangle fields are not read here, only
        /// properties and the _border_width, _min, _max and _real_value fields.
        /// </summary>
        protected override void OnPaint(PaintEventArgs e)
        {
            Graphics g = e.Graphics;
            g.SmoothingMode = SmoothingMode.AntiAlias;
            // Clears the whole client area to BackColor before anything else is drawn on it.
            g.FillRectangle(new SolidBrush(BackColor), ClientRectangle);

            // Area used by the gauge, depending on the visible quadrant
            RectangleF gauge_rect = ClientRectangle;
            // Takes GaugeMargin off all sides and, for a half gauge, GaugeExtension off the flat
            // side, where the extension strip goes later. A 200 x 120 client with margins of 10
            // and extension 20 in TopOnly gives gauge_rect (10,10,180,80).
            switch (VisibleQuadrant)
            {
                case GaugeQuadrant.TopOnly:
                    gauge_rect.X += (float)GaugeMargin.Left;
                    gauge_rect.Y += (float)GaugeMargin.Top;
                    gauge_rect.Width -= (float)(GaugeMargin.Left + GaugeMargin.Right);
                    gauge_rect.Height -= (float)(GaugeMargin.Top + GaugeMargin.Bottom + GaugeExtension);
                    break;
                case GaugeQuadrant.LeftOnly:
                    gauge_rect.X += (float)GaugeMargin.Left;
                    gauge_rect.Y += (float)GaugeMargin.Top;
                    gauge_rect.Width -= (float)(GaugeMargin.Left + GaugeMargin.Right + GaugeExtension);
                    gauge_rect.Height -= (float)(GaugeMargin.Top + GaugeMargin.Bottom);
                    break;
                case GaugeQuadrant.RightOnly:
                    gauge_rect.X += (float)(GaugeMargin.Left + GaugeExtension);
                    gauge_rect.Y += (float)GaugeMargin.Top;
                    gauge_rect.Width -= (float)(GaugeMargin.Left + GaugeMargin.Right + GaugeExtension);
                    gauge_rect.Height -= (float)(GaugeMargin.Top + GaugeMargin.Bottom);
                    break;
                case GaugeQuadrant.BottomOnly:
                    gauge_rect.X += (float)GaugeMargin.Left;
                    gauge_rect.Y += (float)(GaugeMargin.Top + GaugeExtension);
                    gauge_rect.Width -= (float)(GaugeMargin.Left + GaugeMargin.Right);
                    gauge_rect.Height -= (float)(GaugeMargin.Top + GaugeMargin.Bottom + GaugeExtension);
                    break;
                case GaugeQuadrant.Full:
                    gauge_rect.X += (float)GaugeMargin.Left;
                    gauge_rect.Y += (float)GaugeMargin.Top;
                    gauge_rect.Width -= (float)(GaugeMargin.Left + GaugeMargin.Right);
                    gauge_rect.Height -= (float)(GaugeMargin.Top + GaugeMargin.Bottom);
                    break;
            }
            // Reserves the bottom value strip and its separator by taking their heights off the
            // bottom of the gauge area.
            if (BottomValueVisible)
            {
                gauge_rect.Height -= (float)BottomValueSeparatorHeight;
                gauge_rect.Height -= (float)BottomValueHeight;
            }

            // Copied, so reshaping the border leaves gauge_rect unchanged for the bars and the
            // needle.
            RectangleF border_rect = gauge_rect;

            // Border and gauge background
            if (_border_width > 0)
            {
                // The border is drawn only for a positive _border_width, but the pen width comes
                // from BorderSize.
                using (Pen border_pen = new Pen(BorderColor, (float)BorderSize))
                {
                    if (RoundedBorder)
                    {
                        // For a half gauge, the clipped axis is doubled so that border_rect bounds
                        // the whole ellipse, centered on the flat edge of gauge_rect; RightOnly
                        // and BottomOnly also move the origin back by one width or height. With
                        // (10,10,180,80) in TopOnly, border_rect becomes (10,10,180,160), centered
                        // at y 90, the bottom of gauge_rect.
                        switch (VisibleQuadrant)
                        {
                            case GaugeQuadrant.TopOnly:
                                border_rect.Height *= 2;
                                break;
                            case GaugeQuadrant.LeftOnly:
                                border_rect.Width *= 2;
                                break;
                            case GaugeQuadrant.RightOnly:
                                border_rect.X = border_rect.X - border_rect.Width;
                                border_rect.Width *= 2;
                                break;
                            case GaugeQuadrant.BottomOnly:
                                border_rect.Y = border_rect.Y - border_rect.Height;
                                border_rect.Height *= 2;
                                break;
                        }
                        // GDI+ angles run clockwise from the positive x axis, so each 180-degree
                        // pie keeps the visible half: 180 to 360 is the top, 90 to 270 the left,
                        // 270 round to 90 the right and 0 to 180 the bottom. Each gradient angle
                        // points from the flat side to the rim, which puts GaugeBackColor at the
                        // flat edge and GaugeBackColor2nd at the rim.
                        switch (VisibleQuadrant)
                        {
                            case GaugeQuadrant.TopOnly:
                                {
                                    g.FillPie(new LinearGradientBrush(gauge_rect, GaugeBackColor, GaugeBackColor2nd, 270, false), Rectangle.Round(border_rect), 180, 180);
                                    g.DrawArc(border_pen, border_rect, 180, 180);
                                    // A GaugeExtension-thick strip starting 6 pixels inside the
                                    // flat edge extends the half dial past its diameter. It is
                                    // filled with the solid first color to match the gradient's
                                    // flat-side end, and two lines close its sides.
                                    RectangleF ext = new RectangleF(gauge_rect.Left, gauge_rect.Bottom - 6, gauge_rect.Width, (float)GaugeExtension);
                                    g.FillRectangle(new SolidBrush(GaugeBackColor), ext);
                                    g.DrawLine(border_pen, ext.Left, ext.Top, ext.Left, ext.Bottom);
                                    g.DrawLine(border_pen, ext.Right, ext.Top, ext.Right, ext.Bottom);
                                    // The closing line lies 6 pixels past the strip, on the outer
                                    // edge of the extension area, and reaches half a pen width
                                    // beyond each side line. In the example above, ext is
                                    // (10,84,180,20) and this line runs at y 110.
                                    g.DrawLine(border_pen, ext.Left - (float)BorderSize / 2, ext.Bottom + 6, ext.Right + (float)BorderSize / 2, ext.Bottom + 6);
                                }
                                break;
                            case GaugeQuadrant.LeftOnly:
                                {
                                    g.FillPie(new LinearGradientBrush(gauge_rect, GaugeBackColor, GaugeBackColor2nd, 180, false), Rectangle.Round(border_rect), 90, 180);
                                    g.DrawArc(border_pen, border_rect, 90, 180);
                                    RectangleF ext = new RectangleF(gauge_rect.Right - 6, gauge_rect.Y, (float)GaugeExtension, gauge_rect.Height);
                                    g.FillRectangle(new SolidBrush(GaugeBackColor), ext);
                                    g.DrawLine(border_pen, ext.Left, ext.Top, ext.Right, ext.Top);
                                    g.DrawLine(border_pen, ext.Left, ext.Bottom, ext.Right, ext.Bottom);
                                    g.DrawLine(border_pen, ext.Right + 6, ext.Top - (float)BorderSize / 2, ext.Right + 6, ext.Bottom + (float)BorderSize / 2);
                                }
                                break;
                            case GaugeQuadrant.RightOnly:
                                {
                                    g.FillPie(new LinearGradientBrush(gauge_rect, GaugeBackColor, GaugeBackColor2nd, 0, false), Rectangle.Round(border_rect), 270, 180);
                                    g.DrawArc(border_pen, border_rect, 270, 180);
                                    RectangleF ext = new RectangleF(gauge_rect.Left - (float)GaugeExtension + 6, gauge_rect.Y, (float)GaugeExtension, gauge_rect.Height);
                                    g.FillRectangle(new SolidBrush(GaugeBackColor), ext);
                                    g.DrawLine(border_pen, ext.Left, ext.Top, ext.Right, ext.Top);
                                    g.DrawLine(border_pen, ext.Left, ext.Bottom, ext.Right, ext.Bottom);
                                    g.DrawLine(border_pen, ext.Left - 6, ext.Top - (float)BorderSize / 2, ext.Left - 6, ext.Bottom + (float)BorderSize / 2);
                                }
                                break;
                            case GaugeQuadrant.BottomOnly:
                                {
                                    g.FillPie(new LinearGradientBrush(gauge_rect, GaugeBackColor, GaugeBackColor2nd, 90, false), Rectangle.Round(border_rect), 0, 180);
                                    g.DrawArc(border_pen, border_rect, 0, 180);
                                    RectangleF ext = new RectangleF(gauge_rect.Left, gauge_rect.Top - (float)GaugeExtension + 6, gauge_rect.Width, (float)GaugeExtension);
                                    g.FillRectangle(new SolidBrush(GaugeBackColor), ext);
                                    g.DrawLine(border_pen, ext.Left, ext.Top, ext.Left, ext.Bottom);
                                    g.DrawLine(border_pen, ext.Right, ext.Top, ext.Right, ext.Bottom);
                                    g.DrawLine(border_pen, ext.Left - (float)BorderSize / 2, ext.Top - 6, ext.Right + (float)BorderSize / 2, ext.Top - 6);
                                }
                                break;
                            case GaugeQuadrant.Full:
                                // Full mode has no extension, so a solid disc and a closed circle
                                // fill gauge_rect.
                                g.FillPie(new SolidBrush(GaugeBackColor), Rectangle.Round(border_rect), 0, 360);
                                g.DrawArc(border_pen, border_rect, 0, 360);
                                break;
                        }
                    }
                    else
                    {
                        // Square-cornered variant: border_rect grows by GaugeExtension on the flat
                        // side, so that one rectangle covers both the half dial and its extension
                        // strip.
                        switch (VisibleQuadrant)
                        {
                            case GaugeQuadrant.TopOnly:
                                border_rect.Height += (float)GaugeExtension;
                                break;
                            case GaugeQuadrant.LeftOnly:
                                border_rect.Width += (float)GaugeExtension;
                                break;
                            case GaugeQuadrant.RightOnly:
                                border_rect.X -= (float)GaugeExtension;
                                border_rect.Width += (float)GaugeExtension;
                                break;
                            case GaugeQuadrant.BottomOnly:
                                border_rect.Y -= (float)GaugeExtension;
                                border_rect.Height += (float)GaugeExtension;
                                break;
                        }
                        switch (VisibleQuadrant)
                        {
                            case GaugeQuadrant.TopOnly:
                                {
                                    RectangleF ext = new RectangleF(gauge_rect.Left, gauge_rect.Bottom - 6, gauge_rect.Width, (float)GaugeExtension);
                                    // The gradient fills all of border_rect but is laid out on
                                    // gauge_rect. The solid strip then repaints the extension
                                    // area, and the outline goes over both.
                                    g.FillRectangle(new LinearGradientBrush(gauge_rect, GaugeBackColor, GaugeBackColor2nd, 270, false), border_rect);
                                    g.FillRectangle(new SolidBrush(GaugeBackColor), ext);
                                    g.DrawRectangle(border_pen, Rectangle.Round(border_rect));
                                }
                                break;
                            case GaugeQuadrant.LeftOnly:
                                {
                                    RectangleF ext = new RectangleF(gauge_rect.Right - 6, gauge_rect.Y, (float)GaugeExtension, gauge_rect.Height);
                                    g.FillRectangle(new LinearGradientBrush(gauge_rect, GaugeBackColor, GaugeBackColor2nd, 180, false), border_rect);
                                    g.FillRectangle(new SolidBrush(GaugeBackColor), ext);
                                    g.DrawRectangle(border_pen, Rectangle.Round(border_rect));
                                }
                                break;
                            case GaugeQuadrant.RightOnly:
                                {
                                    RectangleF ext = new RectangleF(gauge_rect.Left - (float)GaugeExtension + 6, gauge_rect.Y, (float)GaugeExtension, gauge_rect.Height);
                                    g.FillRectangle(new LinearGradientBrush(gauge_rect, GaugeBackColor, GaugeBackColor2nd, 0, false), border_rect);
                                    g.FillRectangle(new SolidBrush(GaugeBackColor), ext);
                                    g.DrawRectangle(border_pen, Rectangle.Round(border_rect));
                                }
                                break;
                            case GaugeQuadrant.BottomOnly:
                                {
                                    RectangleF ext = new RectangleF(gauge_rect.Left, gauge_rect.Top - (float)GaugeExtension + 6, gauge_rect.Width, (float)GaugeExtension);
                                    g.FillRectangle(new LinearGradientBrush(gauge_rect, GaugeBackColor, GaugeBackColor2nd, 90, false), border_rect);
                                    g.FillRectangle(new SolidBrush(GaugeBackColor), ext);
                                    g.DrawRectangle(border_pen, Rectangle.Round(border_rect));
                                }
                                break;
                            case GaugeQuadrant.Full:
                                {
                                    RectangleF full = new RectangleF(gauge_rect.Left, gauge_rect.Top, gauge_rect.Width, gauge_rect.Height);
                                    g.FillRectangle(new SolidBrush(GaugeBackColor), full);
                                    g.DrawRectangle(border_pen, Rectangle.Round(border_rect));
                                }
                                break;
                        }
                    }
                }
            }

            // Rectangles for bars, sub bars and numbers
            float outer_inset = (float)BorderInnerMargin;
            RectangleF outer_rect = gauge_rect;
            outer_rect.Inflate(-outer_inset, -outer_inset);
            // BarsLength is truncated to an integer here, unlike the other lengths.
            float bar_inset = (float)BorderInnerMargin + (int)BarsLength;
            RectangleF bar_rect = gauge_rect;
            bar_rect.Inflate(-bar_inset, -bar_inset);
            float sub_bar_inset = (float)BorderInnerMargin + (float)SubBarsLength;
            RectangleF sub_bar_rect = gauge_rect;
            sub_bar_rect.Inflate(-sub_bar_inset, -sub_bar_inset);
            // The number ring sits inside the tick ring, further in by BarsInnerMargin.
            float numbers_inset = (float)BorderInnerMargin + (float)BarsLength + (float)BarsInnerMargin;
            RectangleF numbers_rect = gauge_rect;
            numbers_rect.Inflate(-numbers_inset, -numbers_inset);

            // Each ring is first inset on all sides. In half modes, the flat side then gets its
            // inset back and the clipped axis is doubled, so each ring's ellipse is centered on
            // the flat edge of gauge_rect. TopOnly with gauge_rect (10,10,180,80) and
            // BorderInnerMargin 5: outer_rect is (15,15,170,70), its height becomes 75 then 150,
            // giving rx 85, ry 75 and center (100,90).
            switch (VisibleQuadrant)
            {
                case GaugeQuadrant.TopOnly:
                    outer_rect.Height += outer_inset;
                    bar_rect.Height += bar_inset;
                    sub_bar_rect.Height += sub_bar_inset;
                    numbers_rect.Height += numbers_inset;
                    outer_rect.Height *= 2;
                    bar_rect.Height *= 2;
                    sub_bar_rect.Height *= 2;
                    numbers_rect.Height *= 2;
                    break;
                case GaugeQuadrant.LeftOnly:
                    outer_rect.Width += outer_inset;
                    bar_rect.Width += bar_inset;
                    sub_bar_rect.Width += sub_bar_inset;
                    numbers_rect.Width += numbers_inset;
                    outer_rect.Width *= 2;
                    bar_rect.Width *= 2;
                    sub_bar_rect.Width *= 2;
                    numbers_rect.Width *= 2;
                    break;
                case GaugeQuadrant.RightOnly:
                    outer_rect.Width += outer_inset;
                    bar_rect.Width += bar_inset;
                    sub_bar_rect.Width += sub_bar_inset;
                    numbers_rect.Width += numbers_inset;
                    // After the width gets its inset back, X moves left by that width and then by
                    // the inset again, which puts the center on the left edge of gauge_rect. With
                    // X 100, width 80 and inset 5, outer_rect goes X 105, W 75, X 30, X 25, W 150,
                    // so the center is at 100.
                    outer_rect.X -= outer_rect.Width;
                    bar_rect.X -= bar_rect.Width;
                    sub_bar_rect.X -= sub_bar_rect.Width;
                    numbers_rect.X -= numbers_rect.Width;
                    outer_rect.X -= outer_inset;
                    bar_rect.X -= bar_inset;
                    sub_bar_rect.X -= sub_bar_inset;
                    numbers_rect.X -= numbers_inset;
                    outer_rect.Width *= 2;
                    bar_rect.Width *= 2;
                    sub_bar_rect.Width *= 2;
                    numbers_rect.Width *= 2;
                    break;
                case GaugeQuadrant.BottomOnly:
                    outer_rect.Height += outer_inset;
                    bar_rect.Height += bar_inset;
                    sub_bar_rect.Height += sub_bar_inset;
                    numbers_rect.Height += numbers_inset;
                    // The same steps on the vertical axis put the center on the top edge of
                    // gauge_rect.
                    outer_rect.Y -= outer_rect.Height;
                    bar_rect.Y -= bar_rect.Height;
                    sub_bar_rect.Y -= sub_bar_rect.Height;
                    numbers_rect.Y -= numbers_rect.Height;
                    outer_rect.Y -= outer_inset;
                    bar_rect.Y -= bar_inset;
                    sub_bar_rect.Y -= sub_bar_inset;
                    numbers_rect.Y -= numbers_inset;
                    outer_rect.Height *= 2;
                    bar_rect.Height *= 2;
                    sub_bar_rect.Height *= 2;
                    numbers_rect.Height *= 2;
                    break;
            }

            // Half-axes of each ring's ellipse, used as the radii for GetPointOnEllipse.
            double outer_rx = outer_rect.Width / 2;
            double outer_ry = outer_rect.Height / 2;
            double bar_rx = bar_rect.Width / 2;
            double bar_ry = bar_rect.Height / 2;
            double sub_bar_rx = sub_bar_rect.Width / 2;
            double sub_bar_ry = sub_bar_rect.Height / 2;
            double numbers_rx = numbers_rect.Width / 2;
            double numbers_ry = numbers_rect.Height / 2;

            // Ticks, value text, needle and center dot are all drawn only when there are at least
            // two bars, which keeps NumBars - 1 from being zero.
            if (NumBars > 1)
            {
                // With StartAngle 180, StopAngle 360 and NumBars 5, ticks fall 45 degrees apart at
                // 180, 225, 270, 315 and 360, sweeping from left over the top to right; value_step
                // splits _max - _min into four equal parts.
                double bar_angle = (double)(StopAngle - StartAngle) / (double)(NumBars - 1);
                double angle = StartAngle;
                double value_step = (_max - _min) / (NumBars - 1);
                // Center of the outer ring, which in half modes lies on the flat edge.
                PointF center = new PointF(outer_rect.X + outer_rect.Width / 2, outer_rect.Y + outer_rect.Height / 2);

                // Bars, sub bars and numbers
                for (int i = 0; i < NumBars; i += 1)
                {
                    // Brings angles of 360 and above back into the 0..360 range that
                    // GetPointOnEllipse's quadrant checks expect.
                    angle %= 360;
                    PointF bar_start = GetPointOnEllipse(angle, outer_rx, outer_ry, center);
                    PointF bar_end = GetPointOnEllipse(angle, bar_rx, bar_ry, center);
                    PointF number_pos = GetPointOnEllipse(angle, numbers_rx, numbers_ry, center);
                    double bar_value = _min + value_step * i;
                    string number_text = bar_value.ToString(FormatString);
                    SizeF number_size = g.MeasureString(number_text, BarNumbersFont);
                    // The label is centered on its point on the number ring.
                    g.DrawString(number_text, BarNumbersFont, new SolidBrush(BarNumbersColor), new PointF(number_pos.X - number_size.Width / 2, number_pos.Y - number_size.Height / 2));
                    g.DrawLine(new Pen(BarsColor, (float)BarsSize), bar_start, bar_end);

                    // Sub bars fill the gap after each tick except the last one. NumSubBars 4 in a
                    // 45-degree gap gives 9-degree steps at +9, +18, +27 and +36, each drawn from
                    // the outer ring to the sub_bar ring.
                    if (i < NumBars - 1 && NumSubBars > 0)
                    {
                        double sub_angle_step = bar_angle / (NumSubBars + 1);
                        for (int j = 1; j < NumSubBars + 1; j += 1)
                        {
                            double sub_angle = angle + sub_angle_step * j;
                            sub_angle %= 360;
                            bar_start = GetPointOnEllipse(sub_angle, outer_rx, outer_ry, center);
                            PointF sub_bar_end = GetPointOnEllipse(sub_angle, sub_bar_rx, sub_bar_ry, center);
                            g.DrawLine(new Pen(SubBarsColor, (float)SubBarsSize), bar_start, sub_bar_end);
                        }
                    }
                    angle += bar_angle;
                }

                // Needle geometry
                double needle_angle = (StopAngle - StartAngle) / (_max - _min) * (Value - _min) + StartAngle;
                // needle_angle, computed just above, maps Value linearly from _min.._max onto
                // StartAngle..StopAngle: for 0..90, 180..360 and Value 45 it is 2 * 45 + 180 =
                // 270, straight up. needle_rect is inset by ArrowNeedleEndToBorderDistance so that
                // the tip stops short of the border.
                RectangleF needle_rect = gauge_rect;
                float needle_inset = (float)ArrowNeedleEndToBorderDistance;
                needle_rect.Inflate(-needle_inset, -needle_inset);
                // Only the width and height of needle_rect are read afterwards, as radii around
                // center. In TopOnly, for example, the height becomes 2 * (H - inset), so the
                // vertical radius is H - inset.
                switch (VisibleQuadrant)
                {
                    case GaugeQuadrant.TopOnly:
                        needle_rect.Height += needle_inset;
                        needle_rect.Height *= 2;
                        break;
                    case GaugeQuadrant.LeftOnly:
                        needle_rect.Width += needle_inset;
                        needle_rect.Width *= 2;
                        break;
                    case GaugeQuadrant.RightOnly:
                        needle_rect.Width += needle_inset;
                        needle_rect.X -= needle_rect.Width;
                        needle_rect.Width *= 2;
                        break;
                    case GaugeQuadrant.BottomOnly:
                        needle_rect.Height += needle_inset;
                        needle_rect.Y -= needle_rect.Height;
                        needle_rect.Height *= 2;
                        break;
                }

                // Value text
                string value_text = "";
                // The center text is the value formatted with FormatString, with Unit appended
                // directly, after a space, or on its own; an empty Unit adds nothing.
                switch (DisplayValueMode)
                {
                    case DisplayValueModes.ValueOnly:
                        value_text = _real_value.ToString(FormatString);
                        break;
                    case DisplayValueModes.ValueAndUnit:
                        value_text = _real_value.ToString(FormatString);
                        value_text += string.IsNullOrEmpty(Unit) ? "" : Unit;
                        break;
                    case DisplayValueModes.ValueSpaceAndUnit:
                        value_text = _real_value.ToString(FormatString);
                        value_text += string.IsNullOrEmpty(Unit) ? "" : " " + Unit;
                        break;
                    case DisplayValueModes.UnitOnly:
                        value_text = string.IsNullOrEmpty(Unit) ? "" : Unit;
                        break;
                }
                // Empty text, such as UnitOnly without a Unit, is not drawn.
                if (!string.IsNullOrEmpty(value_text))
                {
                    // Measured with the typographic format on a 1000-pixel layout width, so text
                    // narrower than that stays on one line.
                    SizeF value_size = MeasureString(g, value_text, ValueFont, 1000);
                    PointF value_pos = new PointF(0, 0);
                    // The text sits on the dial side of center, ValueToCenterMargin away from it:
                    // above for TopOnly and Full, left for LeftOnly, right for RightOnly and below
                    // for BottomOnly.
                    switch (VisibleQuadrant)
                    {
                        case GaugeQuadrant.TopOnly:
                            value_pos.X = center.X - value_size.Width / 2;
                            value_pos.Y = center.Y - value_size.Height / 2 - (float)ValueToCenterMargin;
                            break;
                        case GaugeQuadrant.LeftOnly:
                            value_pos.X = center.X - value_size.Width - (float)ValueToCenterMargin;
                            value_pos.Y = center.Y - value_size.Height / 2;
                            break;
                        case GaugeQuadrant.RightOnly:
                            value_pos.X = center.X + (float)ValueToCenterMargin;
                            value_pos.Y = center.Y - value_size.Height / 2;
                            break;
                        case GaugeQuadrant.BottomOnly:
                            value_pos.X = center.X - value_size.Width / 2;
                            value_pos.Y = center.Y - value_size.Height / 2 + (float)ValueToCenterMargin;
                            break;
                        case GaugeQuadrant.Full:
                            value_pos.X = center.X - value_size.Width / 2;
                            value_pos.Y = center.Y - value_size.Height / 2 - (float)ValueToCenterMargin;
                            break;
                    }
                    g.DrawString(value_text, ValueFont, new SolidBrush(ValueColor), value_pos);
                }

                // Needle
                double needle_rx = needle_rect.Width / 2;
                double needle_ry = needle_rect.Height / 2;
                // The tip lies on the needle ellipse at needle_angle.
                PointF needle_end = GetPointOnEllipse(needle_angle, needle_rx, needle_ry, center);
                PointF needle_begin = center;
                // The needle is drawn as a filled quadrilateral from a point
                // ArrowNeedleBeginToCenterDistance out from center to the tip; when that distance
                // is not positive, no needle shape is drawn.
                if (ArrowNeedleBeginToCenterDistance > 0)
                {
                    needle_begin = GetPointOnEllipse(needle_angle, ArrowNeedleBeginToCenterDistance, ArrowNeedleBeginToCenterDistance, center);
                    // Each end gets two corners, offset by half its base width to either side,
                    // perpendicular to the needle. At 270 degrees (pointing up) with base width 8,
                    // the offsets at -90 and +90 are (-4,0) and (4,0), so begin_left is 4 pixels
                    // right of needle_begin and begin_right 4 pixels left.
                    double half_width = ArrowNeedleBeginBaseWidth / 2.0;
                    double dy = Math.Sin(RadMatch.Deg2Rad(-90 + needle_angle)) * half_width;
                    double dx = Math.Cos(RadMatch.Deg2Rad(-90 + needle_angle)) * half_width;
                    PointF begin_left = new PointF(needle_begin.X - (float)dx, needle_begin.Y - (float)dy);
                    dy = Math.Sin(RadMatch.Deg2Rad(90 + needle_angle)) * half_width;
                    dx = Math.Cos(RadMatch.Deg2Rad(90 + needle_angle)) * half_width;
                    PointF begin_right = new PointF(needle_begin.X - (float)dx, needle_begin.Y - (float)dy);
                    half_width = ArrowNeedleEndBaseWidth / 2.0;
                    dy = Math.Sin(RadMatch.Deg2Rad(-90 + needle_angle)) * half_width;
                    dx = Math.Cos(RadMatch.Deg2Rad(-90 + needle_angle)) * half_width;
                    PointF end_left = new PointF(needle_end.X - (float)dx, needle_end.Y - (float)dy);
                    dy = Math.Sin(RadMatch.Deg2Rad(90 + needle_angle)) * half_width;
                    dx = Math.Cos(RadMatch.Deg2Rad(90 + needle_angle)) * half_width;
                    PointF end_right = new PointF(needle_end.X - (float)dx, needle_end.Y - (float)dy);

                    // The corners are joined in order around the outline, so the path is one
                    // closed quadrilateral that tapers when the two base widths differ.
                    GraphicsPath needle_path = new GraphicsPath();
                    needle_path.AddLine(begin_right, begin_left);
                    needle_path.AddLine(begin_left, end_left);
                    needle_path.AddLine(end_left, end_right);
                    needle_path.AddLine(end_right, begin_right);
                    g.FillPath(new SolidBrush(ArrowNeedleColor), needle_path);
                    if (ArrowNeedleBorderSize > 0)
                        g.DrawPath(new Pen(ArrowNeedleBorderColor, (float)ArrowNeedleBorderSize), needle_path);
                }

                // Center dot
                if (ArrowCenterDotRadius > 0)
                {
                    // GetSquareAround takes a side length, so ArrowCenterDotRadius becomes the
                    // diameter of the dot.
                    g.FillEllipse(new SolidBrush(ArrowCenterDotColor), GetSquareAround(center, (float)ArrowCenterDotRadius));
                    if (ArrowCenterDotBorderSize > 0)
                        g.DrawEllipse(new Pen(ArrowCenterDotBorderColor, (float)ArrowCenterDotBorderSize), GetSquareAround(center, (float)ArrowCenterDotRadius));
                }
            }

            // Bottom value strip
            RectangleF bottom_rect = ClientRectangle;
            // Both strips are laid out up from the bottom of the client area, start 6 pixels left
            // of it, keep the client's right edge and are 6 pixels shorter than their nominal
            // height. With client height 120, BottomValueHeight 30 and BottomValueSeparatorHeight
            // 10, the value strip spans y 90 to 114 and the separator y 80 to 84.
            bottom_rect.X -= 6;
            bottom_rect.Y = bottom_rect.Height - (float)BottomValueHeight;
            bottom_rect.Width += 6;
            bottom_rect.Height = (float)BottomValueHeight - 6;
            RectangleF separator_rect = ClientRectangle;
            separator_rect.X -= 6;
            separator_rect.Y = separator_rect.Height - (float)BottomValueHeight - (float)BottomValueSeparatorHeight;
            separator_rect.Width += 6;
            separator_rect.Height = (float)BottomValueSeparatorHeight - 6;
            if (BottomValueVisible)
            {
                if (BottomValueSeparatorHeight > 0)
                    g.FillRectangle(new SolidBrush(BottomValueSeparatorColor), separator_rect);
                g.FillRectangle(new SolidBrush(BottomValueBackColor), bottom_rect);
                string bottom_text = _real_value.ToString(FormatString);
                // This strip puts a space before a non-empty Unit whatever DisplayValueMode is.
                bottom_text += string.IsNullOrEmpty(Unit) ? "" : " " + Unit;
                SizeF bottom_size = g.MeasureString(bottom_text, BottomValueFont);
                // Right-aligned against BottomValueRightMargin and centered vertically in the
                // strip.
                PointF bottom_pos = new PointF(bottom_rect.Right - bottom_size.Width - (float)BottomValueRightMargin, bottom_rect.Y + (bottom_rect.Height - bottom_size.Height) / 2);
                g.DrawString(bottom_text, BottomValueFont, new SolidBrush(BottomValueColor), bottom_pos);
            }
            // Restores the default smoothing on the shared Graphics before returning.
            e.Graphics.SmoothingMode = SmoothingMode.Default;
        }

        // Square of the given size centered on a point
        private RectangleF GetSquareAround(PointF center, float size)
        {
            return GetSquareAround(center.X, center.Y, size);
        }

        private RectangleF GetSquareAround(float x, float y, float size)
        {
            // Moves the corner back by half the side, so a size of 10 at (50,50) gives
            // (45,45,10,10).
            x = x - size / 2;
            y -= size / 2;
            return new RectangleF(x, y, size, size);
        }

        // Point on an ellipse around the center for the given angle
        private PointF GetPointOnEllipse(double angle, double radius_x, double radius_y, PointF center)
        {
            // Intersects the ray at the given angle with the ellipse: combining y = x * tan with
            // x²/rx² + y²/ry² = 1 gives x = rx*ry / sqrt(ry² + rx²*tan²). With rx = ry = 50 at 45
            // degrees, x = y = 35.36. tan is taken as an absolute value, and the signs are
            // restored per quadrant below.
            double tan = Math.Abs(Math.Tan(RadMatch.Deg2Rad(angle)));
            double x = Math.Sqrt(Math.Pow(radius_x, 2) * Math.Pow(radius_y, 2) / (Math.Pow(radius_y, 2) + Math.Pow(radius_x, 2) * Math.Pow(tan, 2)));
            double y = x * tan;
            Point point;
            // Angles run clockwise on screen, since y grows downward: 0 to 90 lies right of and
            // below center, 90 to 180 left and below, 180 to 270 left and above, anything else
            // right and above. Near 90 or 270, the huge tan drives x to about 0 and y to about ry.
            if (angle >= 0 && angle < 90)
                point = new Point((int)center.X + (int)x, (int)center.Y + (int)y);
            else if (angle >= 90 && angle < 180)
                point = new Point((int)center.X - (int)x, (int)center.Y + (int)y);
            else if (angle >= 180 && angle < 270)
                point = new Point((int)center.X - (int)x, (int)center.Y - (int)y);
            else
                point = new Point((int)center.X + (int)x, (int)center.Y - (int)y);
            // Both the center and the offsets are truncated to whole pixels through Point, so the
            // 45-degree example lands at (cx + 35, cy + 35).
            return point;
        }

        #endregion

        #region Draw things around

        // This function paints the inner background
        protected virtual void PaintBackground(Graphics g)
        {
            // Nothing is drawn for a transparent back color, a zero border width or an empty
            // cached GaugeRoundRect.
            if (_back_color == Color.Transparent)
                return;
            if (_border_width == 0)
                return;
            if (GaugeRoundRect.IsEmpty)
                return;

            Color col2 = _back_color; //col2 is our gradient ending color  

            // When enabled, the end color switches above HiThValue or below LoThValue; the low
            // check runs second, so it wins if both hold.
            if (EnableBackColorChanges)
            {
                // Standard Range - Context goes from Min to Max
                if (Value > HiThValue)
                    col2 = _over_th_back_color;
                if (Value < LoThValue)
                    col2 = _under_th_back_color;
            }

            //Here, we create the gradient brush centered in the rectangle  
            using (Brush blueGradient = new LinearGradientBrush(GaugeRoundRect, Color.FromArgb(84, 84, 84), col2, 0f)) //Create the brush  
            {
                // Horizontal gradient (angle 0) from a fixed dark gray on the left to col2 on the
                // right, across GaugeRoundRect.
                g.FillRectangle(blueGradient, GaugeRoundRect); //Fill the interior rectangle  
            }
            // Front bg
            g.FillRectangle(new SolidBrush(_back_color), ClientRectangle);
        }

        // This function paints the border part
        protected virtual void PaintBorder(Graphics g)
        {
            if (_border_width == 0)
                return;
            // Create the outer rectangle  
            RectangleF gradRect = GaugeRoundRect;
            // Center of the rectangle  
            gradRect.Inflate(-(float)_border_width / 2, -(float)_border_width / 2);
        }

        protected virtual void PaintInnerShadow(Graphics g)
        {
            // If no border, no inner shadow :)
            if (_border_width == 0)
                return;
            RectangleF gradRect = GaugeRoundRect;
            if (gradRect.IsEmpty)
                return;
            // Both gradient stops are the same translucent black (alpha 58), so the 6-pixel
            // outline has one uniform color.
            Brush redGradient = new LinearGradientBrush(GaugeRoundRect, Color.FromArgb(58, Color.Black), Color.FromArgb(58, Color.Black), 0f);
            // Inner shadow black outline
            using (Pen blackPenOutline = new Pen(redGradient, 6))
            {
                // Coordinates are truncated toward zero when converted to integers.
                Rectangle r = new Rectangle((int)gradRect.X, (int)gradRect.Y, (int)gradRect.Width, (int)gradRect.Height);
                g.DrawRectangle(blackPenOutline, r); //Draw the interior rectangle outline
            }
            redGradient.Dispose();
        }

        // This function paints the numbers on clock
        protected virtual void PaintNumbers(Graphics g)
        {
            // Labels NumBars positions on the cached _numbers_rect ellipse, starting from Min in
            // equal steps of (Max - Min) / (NumBars - 1); Min 0, Max 100 and NumBars 5 give 0, 25,
            // 50, 75 and 100.
            RectangleF rect = _numbers_rect;

            double bar_angle = (double)(StopAngle - StartAngle) / (double)(NumBars - 1);
            double start_angle_tmp = StartAngle;
            double t = (double)(Max - Min) / (double)(NumBars - 1);
            double value_start = Min;
            for (int i = 0; i < NumBars; i += 1)
            {
                // Rounded to _decimals digits before being turned into text.
                string value_str = Math.Round(value_start, _decimals).ToString();
                // The measured size lets GetPosByAngle shift the label inside the ring.
                PointF pos = GetPosByAngle(start_angle_tmp, MeasureString(g, value_str, BarNumbersFont, (int)rect.Width));
                value_start += t;

                // Adding steps counterclockwise on screen, because GetPosByAngle flips y.
                if (_clockwise)
                    start_angle_tmp += bar_angle;
                else
                    start_angle_tmp -= bar_angle;
                using (Brush brush = new SolidBrush(BarNumbersColor))
                {
                    g.DrawString(value_str, BarNumbersFont, brush, pos);
                }
            }
        }

        protected virtual RectangleF rect2rectF(Rectangle r)
        {
            return (new RectangleF(r.X, r.Y, r.Width, r.Height));
        }
        protected virtual Rectangle rectF2rect(RectangleF r)
        {
            // Each value is truncated toward zero, so 2.7 becomes 2 and -2.7 becomes -2.
            return (new Rectangle((int)r.X, (int)r.Y, (int)r.Width, (int)r.Height));
        }

        // This function paints the bars. By the moment painting all bars. By the moment I dont want to use specific characters for numbers and bars
        protected virtual void PaintBars(Graphics g)
        {
            // Draws the tick ring from GaugeRoundRect: main ticks 10 pixels wide between
            // _half_rect and _bar_dist_rect, and sub ticks 7 pixels wide between _bar_dist_rect
            // and _bars_rect.
            RectangleF rr = GaugeRoundRect;
            RectangleF rect2 = rr;
            {
                float rx = rect2.X;
                float ry = rect2.Y;
                float rw = rect2.Width;
                float rh = rect2.Height;
                rect2 = new RectangleF(rx, ry, rw, rh);
            }
            RectangleF rect;
            RectangleF rect3 = rect2; // half rect
            RectangleF r3 = rect3;
            r3.Inflate(-(_bar_dist + BarNumbersFont.Size), -(_bar_dist + BarNumbersFont.Size));
            // Rewrites the shared _bars_rect, _bar_dist_rect, _half_rect and, further down,
            // _numbers_rect with the same formulas CalcularareSuprafeteFolosite uses, from the
            // current GaugeRoundRect and the cached _bar_dist.
            _bars_rect = rect2;
            _bars_rect.Inflate(-((float)_border_width + _bar_outer_margin), -((float)_border_width + _bar_outer_margin));
            _bar_dist_rect = r3;
            _bar_dist_rect.Inflate((float)(_bar_inner_margin + _bar_len), (float)(_bar_inner_margin + _bar_len));
            _half_rect = r3;
            _half_rect.Inflate(_bar_inner_margin, _bar_inner_margin);

            // Without a border, the dial gets a 6-pixel elliptical outline fading from faint black
            // to faint white. It is filled only for a non-transparent back color, which switches
            // to a threshold color as in PaintBackground.
            if (_border_width == 0) // No border
            {
                rect = rect2;
                using (Brush blueGradient = new LinearGradientBrush(GaugeRoundRect, Color.FromArgb(34, Color.Black), Color.FromArgb(53, Color.White), 0f)) //Create the brush  
                using (Pen blackPenOutline = new Pen(blueGradient, 6)) 
                    g.DrawEllipse(blackPenOutline, rect);
                if (_back_color != Color.Transparent)
                {
                    Color col = _back_color; //col is our gradient starting color  
                    if (Value > HiThValue && EnableBackColorChanges)
                        col = _over_th_back_color;
                    if (Value < LoThValue && EnableBackColorChanges)
                        col = _under_th_back_color;
                    // Here we create the gradient brush centered in the rectangle  
                    using (Brush blueGradient = new LinearGradientBrush(rect, col, Color.FromArgb(84, 84, 84), 0f)) //Create the brush  
                        g.FillEllipse(blueGradient, rect); //Fill the interior rectangle  
                }
            }
            _numbers_rect = r3;
            double bar_angle = (double)(StopAngle - StartAngle) / (double)(NumBars - 1);
            double start_angle_tmp = StartAngle;
            // this is the main one
            for (int i = 0; i < NumBars; i += 1)
            {
                // One main tick at each step angle.
                DrawBar(g, _bar_dist_rect, _half_rect, start_angle_tmp, 10, _bar_color);
                if (_clockwise && i < NumBars - 1)
                {
                    double half_bar_angle = bar_angle / (NumSubBars + 1);
                    double start_sub_angle = start_angle_tmp;
                    // Sub ticks run from this tick to the next one inclusive, NumSubBars + 2 lines
                    // in all. A 45-degree gap with NumSubBars 4 gives 9-degree steps at +0, +9 up
                    // to +45, so the sub line at each main tick continues that tick out to
                    // _bars_rect.
                    for (int j = 0; j < NumSubBars + 2; j += 1)
                    {
                        DrawBar(g, _bars_rect, _bar_dist_rect, start_sub_angle, 7, _bar_color);
                        start_sub_angle += half_bar_angle;
                    }
                }
                if (_clockwise)
                    start_angle_tmp += bar_angle;
                else
                    start_angle_tmp -= bar_angle;
            }
        }

        // This function paints the arrows
        protected virtual void PaintArrows(Graphics g)
        {
            // The max-value arrow, when enabled, is drawn first, so the arrow for the current
            // value is painted over it.
            if (EnableMaxValueArrow)
                DrawArrowInClient(g, MaxValue, MaxValueArrowColor);
            DrawArrowInClient(g, Value, ArrowColor);
        }

        // This function paints the texts, main value
        protected virtual void PaintText(Graphics g)
        {
            // The text is centered vertically on _numbers_rect; X comes from the control width
            // instead, as the comment below shows.
            float x = _numbers_rect.Width / 2 + _numbers_rect.X;
            float y = _numbers_rect.Height / 2 + _numbers_rect.Y;
            PointF postext = new PointF(x, y);
            string str = string.Format("{0:" + ValueFormat + "}", _real_value);
            Color c = ValueColor;

            // A non-empty Unit is appended after a space.
            if (Unit.Length > 0)
            {
                str += " " + Unit;
            }
            SizeF strSize = MeasureString(g, str, ValueFont, (int)_numbers_rect.Width);
            // X is measured from the control width. For a width of 110 and a 40-wide text it is
            // 110 - 62 - 26 = 22. Y centres the text on the numbers rectangle.
            PointF adjutor_unit = new PointF(ClientRectangle.Width - strSize.Width * 1.55f - 26, postext.Y - strSize.Height / 2);
            g.DrawString(str, ValueFont, new SolidBrush(c), adjutor_unit);
        }

        // This function draw the bars
        private static void DrawBar(Graphics g, RectangleF rect, RectangleF rect2, double value, float bar_size, Color color)
        {
            // Draws one radial line at the given angle, from the point on rect2's ellipse to the
            // point on rect's ellipse, using the counterclockwise angles of GetPosByAngle.
            using (Pen p = new Pen(color, bar_size))
            {
                PointF point1 = GetPosByAngle(rect2, value);
                PointF point2 = GetPosByAngle(rect, value);
                g.DrawLine(p, point1, point2);
            }
        }

        // To measure a text size
        private static SizeF MeasureString(Graphics g, string text, Font f, int width)
        {
            // GenericTypographic measures without the padding of the default format; trailing
            // spaces are counted, trimming is off, and width bounds the layout line.
            StringFormat frmt = new StringFormat(StringFormat.GenericTypographic);
            frmt.FormatFlags |= StringFormatFlags.MeasureTrailingSpaces;
            frmt.Trimming = StringTrimming.None;
            return (g.MeasureString(text, f, width, frmt));
        }

        // Text position for the given angle, works for rotation sense
        private PointF GetPosByAngle(double angle, SizeF textSize)
        {
            // Shifts the ring point so the label sits inside the ring. At 0 degrees (right), the
            // text's right edge touches the point and it is centered vertically; at 180 its left
            // edge touches. At 90 (top) its top edge touches and it is centered horizontally.
            PointF point = GetPosByAngle(_numbers_rect, angle);
            point.X -= (float)(textSize.Width / 2 * (1 + Math.Cos(RadMatch.Deg2Rad(angle))));
            point.Y -= (float)(textSize.Height / 2 * (1 - Math.Sin(RadMatch.Deg2Rad(angle))));
            return point;
        }

        // Point on the rectangle's ellipse for the given angle, works for rotation sense
        static private PointF GetPosByAngle(RectangleF rect, double angle)
        {
            // Parametric ellipse point with the y term negated, so angles run counterclockwise on
            // screen: for rect (0,0,100,60), 0 degrees gives (100,30) and 90 gives (50,0), the top
            // middle.
            double a = rect.Width / 2;
            double b = rect.Height / 2;
            double x = (float)(a * Math.Cos(RadMatch.Deg2Rad(angle))) + a + rect.X;
            double y = -(float)(b * Math.Sin(RadMatch.Deg2Rad(angle))) + b + rect.Y;
            return new PointF((float)x, (float)y);
        }
        #endregion
        #region Resize
        /// <summary>
        /// Recomputes the cached rectangles for the new ClientRectangle; the repaint itself comes
        /// from ResizeRedraw.
        /// </summary>
        private void LeftMeterAdv_Resize(object obj, EventArgs a)
        {
            CalcularareSuprafeteFolosite();
        }
        #endregion

        // Degree / radian conversions
        internal static class RadMatch
        {
            public static double Deg2Rad(double alpha)
            {
                // 180 degrees gives Math.PI.
                return Math.PI / 180 * alpha;
            }

            public static double Rad2Deg(double alpha)
            {
                // Inverse of Deg2Rad: Math.PI gives 180.
                return alpha * 180 / Math.PI;
            }
        }
    }
}
