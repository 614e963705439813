/*
 * Draws a WinForms meter control: a scale of tick marks and value labels along an elliptical arc,
 * arrows for the value and an optional maximum, and the value, unit and description as text. The
 * constructor turns on double-buffered user painting and sets default geometry. ResetAreas then
 * derives a nest of rectangles from the client area on every resize and paint. OnPaint runs the
 * painting steps in a fixed order, and PaintBars replaces the ring rectangles with ones built from
 * the top half of the meter area, so PaintNumbers and PaintText read the _outer_area it leaves
 * behind. Every arc point comes from calculate_arc_end_line_start, which takes angles in degrees
 * and converts them through AngleHelper.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.ComponentModel;
using Microsoft.Win32;

namespace CommonLib.MaxMeters2
{
    public partial class VoltMeter: BaseMeter
    {

        #region Declarations

        /// <summary>
        /// Client rectangle shrunk by 5 px on each side, then by 3 px more in width and height;
        /// every other area starts from it.
        /// </summary>
        RectangleF _area;

        /// <summary>
        /// Shrunk by 6 px per side and then shifted 6 px up and left, so its left and top edges
        /// match _area's while its right and bottom edges end 12 px short.
        /// </summary>
        RectangleF _meter_area;
        /// <summary>
        /// Ellipse bounds for the arc geometry; ResetAreas sets them, and PaintBars overwrites
        /// several on every paint.
        /// </summary>
        RectangleF _outer_area;
        RectangleF _inner_numbers_area;
        RectangleF _inner_bars_area;
        RectangleF _outer_numbers_area;
        RectangleF _inner_thrVal_area;

        /// <summary>
        /// Set true in the constructor; when true, angles advance by +angleSpace and minor ticks
        /// are drawn, otherwise angles step by -angleSpace and no minor ticks appear.
        /// </summary>
        bool _is_lindic;
        private const int DEFAULT_WIDTH = 450;
        private const int DEFAULT_HEIGHT = 250;
        private const int IN_MARGIN = 11;
        private const float RAD_DEG = 90;

       /// <summary>
       /// Sum of both bar margins, bar height and IN_MARGIN, recomputed by ResetAreas; it shrinks
       /// the meter area down to the label ellipse.
       /// </summary>
       int _offset = 0;


        #endregion


        #region Constructors
        public VoltMeter()
        {

            _is_lindic = true;
            // Together these make OnPaint draw everything into an off-screen buffer, and
            // ResizeRedraw repaints the whole control after a size change.
            SetStyle(ControlStyles.AllPaintingInWmPaint, true);
            SetStyle(ControlStyles.UserPaint, true);
            SetStyle(ControlStyles.DoubleBuffer, true);
            SetStyle(ControlStyles.ResizeRedraw, true);
            SetStyle(ControlStyles.ContainerControl, false);
            SetStyle(ControlStyles.SupportsTransparentBackColor, true);
            Init();
        }

        void Init()
        {
            string name = ("Kompteur");
            Width = DEFAULT_WIDTH;
            Height = DEFAULT_HEIGHT;
            this.Name = name;
            _start_angle = 83;
            _stop_angle = 0;
            _back_color = Color.Transparent;

            Font = new Font("Courier New", 10, GraphicsUnit.Point);
            // The 250 px default height does not survive this call, because ResetAreas forces
            // Height to Width / 2.5, giving a 450 by 180 control.
            ResetAreas();
            // ResetAreas itself sets Height, so a width change is followed by a matching height
            // change.
            Resize += new EventHandler(VoltMeter_Resize);
        }

        void VoltMeter_Resize(object sender, EventArgs e)
        {
            ResetAreas();
        }

        

        #endregion

        #region Other Methods

        protected override void OnPaint(PaintEventArgs e)
        {

            System.Drawing.Graphics g = e.Graphics; ;
            g.SmoothingMode = SmoothingMode.AntiAlias;
            // Areas are rebuilt at each paint so they match the current size and font. PaintBars
            // must run before PaintNumbers and PaintText because it rewrites _outer_area; text is
            // painted last so it lies on top.
            ResetAreas();
            PaintBackground(e.Graphics);
            PaintBorder(e.Graphics);
            PaintInnerShadow(e.Graphics);
            PaintBars(e.Graphics);
            PaintArrows(e.Graphics);
            PaintNumbers(e.Graphics);
            PaintText(e.Graphics);
            e.Graphics.SmoothingMode = SmoothingMode.Default;
        }
        protected virtual void PaintBackground(Graphics g)
        {
            // With zero border width, PaintBars fills an ellipse instead, so only one of the two
            // fills happens per paint.
            if (_back_color == Color.Transparent) return;
            if (_border_width == 0) return;
            if (_meter_area.IsEmpty) return;

            Color col = _back_color;
            
            // The over check comes first and the under check second, so if both hold the under
            // color wins; neither applies unless EnableBackColorChanges is set.
            if(Value > HiThValue)
                if (EnableBackColorChanges)
                    col = _over_th_back_color;
            if (Value < LoThValue) 
                if (EnableBackColorChanges) col = _under_th_back_color;
            using (Brush br = new LinearGradientBrush(_meter_area,
                Color.FromArgb(84, 84, 84),
                col, LinearGradientMode.ForwardDiagonal
                ))
                g.FillRectangle(br, _meter_area);
        }
        protected virtual void PaintBorder(Graphics g)
        {
            if (_border_width == 0) return;

            RectangleF area = _meter_area;    

            area.Inflate(-_border_width / 9, -_border_width / 9);
        }
        protected virtual void PaintInnerShadow(Graphics g)
        {
            if (_border_width == 0) return;

            RectangleF area = _meter_area;
            if (area.IsEmpty) return;

            // Both gradient stops are the same translucent black (alpha 58), so the 6 px pen
            // paints a uniform shade along an outline truncated to whole pixels.
            Brush innerBrush = new LinearGradientBrush(_meter_area,
                Color.FromArgb(58, Color.Black),
                Color.FromArgb(58, Color.Black), LinearGradientMode.ForwardDiagonal
                );
            using (Pen bsp = new Pen(innerBrush, 6))
            {
                Rectangle rect = new Rectangle((int)area.X, (int)area.Y, (int)area.Width, (int)area.Height);
                g.DrawRectangle(bsp, rect);
            }
            innerBrush.Dispose();
        }
        protected virtual void PaintNumbers(Graphics g)
        {
            // Example: Min 0, Max 100, NumBars 5 give valueSpace 25 and labels 0, 25, 50, 75, 100;
            // StartAngle 83 and StopAngle 0 give angleSpace -20.75, placing them at 83, 62.25,
            // 41.5, 20.75 and 0.
            double angleSpace = (double)(StopAngle - StartAngle) / (double)(NumBars - 1);
            double valueSpace = (double)(Max - Min) / (double)(NumBars - 1);
            double curAngle = StartAngle;
            double curValue = Min;
            for (int i = 0; i < NumBars; i++)
            {
                // Rounding hides accumulated floating error, e.g. 0.1 added three times prints as
                // 0.3 with one decimal.
                string strValue = Math.Round(curValue, _decimals).ToString();
                PointF pos = calculate_arc_end_numbers(curAngle,
                    MyCalcuateStringSize(g, strValue, Font, (int)_outer_area.Width));                
                curValue += valueSpace;
                // The position was taken before stepping, so label i uses bar i's angle.
                if (!_is_lindic)
                    curAngle -= angleSpace;
                else
                    curAngle += angleSpace;
                using (Brush strBrush = new SolidBrush(BarNumbersColor))
                    g.DrawString(strValue, Font, strBrush, pos);
            }
        }
        protected virtual RectangleF rect2rectF(Rectangle r)
        {
            return new RectangleF((float)r.X, (float)r.Y, (float)r.Width, (float)r.Height);
        }
        /// <summary>
        /// Casts truncate toward zero, e.g. 10.7 becomes 10.
        /// </summary>
        protected virtual Rectangle rectF2rect(RectangleF r)
        {
            return new Rectangle((int)r.X, (int)r.Y, (int)r.Width, (int)r.Height);
        }        
        protected virtual void PaintBars(Graphics g)
        {
            RectangleF outrect=_meter_area;
            RectangleF tmpThrRect;
            // Top half of the meter area; this paint's dial rectangles are rebuilt from it,
            // replacing ResetAreas' values.
            tmpThrRect = new RectangleF(outrect.X, outrect.Y, outrect.Width,outrect.Height * 0.5F);
            
            RectangleF  r = tmpThrRect;

            r.Inflate(-(_offset+Font.Size), -(_offset+Font.Size));

            _inner_numbers_area = tmpThrRect;
            _inner_numbers_area.Inflate(-(_border_width + _bar_outer_margin), -(_border_width + _bar_outer_margin));
            _outer_numbers_area = r;
            // Extending r outward by inner margin plus bar height, and _inner_bars_area by inner
            // margin only, makes each major tick span exactly the bar height.
            _outer_numbers_area.Inflate(_bar_inner_margin + _bar_height, _bar_inner_margin + _bar_height);
            _inner_bars_area = r;
            _inner_bars_area.Inflate(_bar_inner_margin, _bar_inner_margin);            

            // With no border, the dial is outlined as an ellipse and filled only when a back color
            // is set.
            if (_border_width == 0)
            {
                RectangleF thr_rect = tmpThrRect;
                using (Brush boder_br = new LinearGradientBrush(_meter_area,
                    Color.FromArgb(34, Color.Black),
                    Color.FromArgb(53, Color.White), LinearGradientMode.ForwardDiagonal
                    ))
                using (Pen p = new Pen(boder_br, 6))
                {
                    g.DrawEllipse(p, thr_rect);
                    if (_back_color != Color.Transparent)
                    {
                        Color col = _back_color;
                        if (Value > HiThValue)
                            if (EnableBackColorChanges)
                                col = _over_th_back_color;
                        if (Value < LoThValue)
                            if (EnableBackColorChanges)
                                col = _under_th_back_color;
                        using (Brush br = new LinearGradientBrush(thr_rect,
                            col,
                            Color.FromArgb(84, 84, 84), LinearGradientMode.ForwardDiagonal
                            ))
                            g.FillEllipse(br, thr_rect);
                    }
                }
            }
            // PaintNumbers, PaintText and calculate_arc_end_numbers use this replacement
            // afterwards.
            _outer_area = r;
            double angleSpace = (double)(StopAngle - StartAngle) / (double)(NumBars - 1);
            double curAngle = StartAngle;
            for (int i = 0; i < NumBars; i++)
            {
                
                DrawLine(g, _outer_numbers_area, _inner_bars_area, curAngle, 10, _bar_color);                
                // No minor ticks follow the last bar. The first minor tick overlaps the major one:
                // with angleSpace -20 and NumSubBars 3, the step is -5, giving ticks at cur,
                // cur-5, cur-10 and cur-15, and the next major tick covers cur-20.
                if (_is_lindic && (i < (NumBars - 1)))
                {
                    double betweenAngle = angleSpace / (NumSubBars + 1);
                    double innerAngle = curAngle;
                    for (int j = 0; j < NumSubBars + 1; j++)
                    {
                        DrawLine(g, _inner_numbers_area, _outer_numbers_area, innerAngle, 7, _bar_color);
                        innerAngle += betweenAngle;
                    }
                }
                if (!_is_lindic)
                    curAngle -= angleSpace;
                else
                    curAngle += angleSpace;
            }
        }
        protected virtual void PaintArrows(Graphics g)
        {
            // The maximum arrow is drawn first so the current-value arrow lands on top.
            if (EnableMaxValueArrow)
                drawArrow(g, MaxValue, MaxValueArrowColor);
            drawArrow(g, Value, ArrowColor);
        }
        protected virtual void PaintText(Graphics g)
        {
            // A quarter of the width and height in from the corner is the centre of the arc
            // ellipse, since arc points use quarter-size radii.
            float x = (float)(_outer_area.Width / 4) + _outer_area.X;
            float y = (float)(_outer_area.Height / 4) + _outer_area.Y;
            PointF pnt = new PointF(x, y);

            // ValueFormat is spliced into the format string, so any placeholder in it receives
            // _real_value and any brace in it is read as format syntax.
            string strValue = string.Format("Value: " + ValueFormat + "\r\n", _real_value);
            if (Unit.Length > 0)
                strValue += "Unit: " + Unit;
            float yy;
            using (Font valueFont = new Font(Font.FontFamily, Font.Size + 10, FontStyle.Regular))
            {
                Color color = ValueColor;
                SizeF szStrMl;
                Brush valueBrush = new SolidBrush(color);
                
                szStrMl = MyCalcuateStringSize(g, strValue, valueFont, (int)_outer_area.Width);
                // Shifted left by a quarter of the measured width and up by a ninth of the arc
                // height.
                PointF strPos = new PointF(pnt.X - szStrMl.Width / 4, pnt.Y - _outer_area.Height / 9);
                g.DrawString(strValue, valueFont, valueBrush, strPos);
                // Bottom of the value block; the description starts there.
                yy = szStrMl.Height + strPos.Y;
            }
            if (Description.Length <= 0) return;
            using (Font descFont = new Font(Font.FontFamily, Font.Size, FontStyle.Regular))
            {
                Color color = ValueColor;
                SizeF szStrDl = MyCalcuateStringSize(g, Description, descFont, (int)_outer_area.Width);
                Brush descBrush = new SolidBrush(color);
                PointF descPos = new PointF(pnt.X - szStrDl.Width / 4, yy);
                g.DrawString(Description, descFont, descBrush, descPos);
            }
        }
        /// <summary>
        /// Both endpoints use the same angle on two concentric ellipses, so each tick is a radial
        /// segment whose length is the gap between the rectangles.
        /// </summary>
        static void DrawLine(Graphics g, RectangleF startElp, RectangleF endElp,
            double angle, float width, Color color)
        {
            using (Pen pen = new Pen(color, width))
            {
                PointF startPnt = calculate_arc_end_line_start(startElp, angle);
                PointF endPnt = calculate_arc_end_line_start(endElp, angle);
                g.DrawLine(pen, startPnt, endPnt);
            }
        }
        static SizeF MyCalcuateStringSize(Graphics gr, string text, Font font, int width)
        {
            // Typographic format without padding that counts trailing spaces. NoWrap keeps the
            // width from breaking lines, though explicit line breaks still give several lines.
            StringFormat f = new StringFormat(StringFormat.GenericTypographic);
            f.FormatFlags |= StringFormatFlags.MeasureTrailingSpaces | StringFormatFlags.NoClip | StringFormatFlags.NoWrap;
            f.Trimming = StringTrimming.None;
            return gr.MeasureString(text, font, width, f);
        }        
        PointF calculate_arc_end_numbers(double angle, SizeF textSize)
        {
            PointF tmp = calculate_arc_end_line_start(_outer_area, angle);
            // At angle 0 the label moves left by half its width and up by a quarter of its height;
            // at 90 it moves left by a quarter of its width and not at all vertically.
            tmp.X -= (float)(textSize.Width / 4 * (1 + Math.Cos(VoltMeter.AngleHelper.arc_2_radian(angle))));
            tmp.Y -= (float)(textSize.Height / 4 * (1 - Math.Sin(VoltMeter.AngleHelper.arc_2_radian(angle))));
            return tmp;
        }
        
        static PointF calculate_arc_end_line_start(RectangleF rf, double angle)
        {
            double c;
            // The point lies on an ellipse with quarter-width and quarter-height radii centred at
            // (X+w/4, Y+h/4), with Y negated so larger angles rise on screen. For rf
            // (0,0,400,200), angle 0 gives (200,50) and angle 90 gives (100,0).
            double offset_y = rf.Height / 4;

            c = rf.Width / 4;

            double newPosX = (float)(c * Math.Cos(VoltMeter.AngleHelper.arc_2_radian(angle))) + c + rf.X;
            double newPosY = -(float)(offset_y * Math.Sin(VoltMeter.AngleHelper.arc_2_radian(angle))) + offset_y + rf.Y;
            return new PointF((float)newPosX, (float)newPosY);
        }
        void ResetAreas()
        {
            // The height is forced to 40% of the width, e.g. 450 gives 180.
            int w = (int)(Width / 2.5F);
            Height = w;
            _offset = _bar_outer_margin + _bar_inner_margin + IN_MARGIN + _bar_height;
            _area = ClientRectangle;
            _area.Inflate(-5, -5);
            _area.Width -= 3;
            _area.Height -= 3;

            _meter_area = _area;
            _meter_area.Inflate(-6, -6);
            _meter_area.Offset(-6, -6);

            _outer_area = _meter_area;
            // Shrinking by _offset plus the font size in points (10 by default) leaves room for
            // the bars and labels outside this ellipse.
            _outer_area.Inflate(-(_offset + Font.Size), -(_offset + Font.Size));
            _inner_numbers_area = _meter_area;
            _inner_numbers_area.Inflate(-(_border_width + _bar_outer_margin), -(_border_width + _bar_outer_margin));
            _outer_numbers_area = _outer_area;
            _outer_numbers_area.Inflate(_bar_inner_margin + _bar_height, _bar_inner_margin + _bar_height);
            _inner_bars_area = _outer_area;
            _inner_bars_area.Inflate(_bar_inner_margin, _bar_inner_margin);
            _inner_thrVal_area = _outer_area;
            // This area grows by the inner margin plus twice IN_MARGIN (22 px).
            int offs = _bar_inner_margin+2*IN_MARGIN;
            _inner_thrVal_area.Inflate(offs, offs);
            _inner_text_area = _outer_area;
            // Both axes shrink by an eighth of the width, not of the height.
            _inner_text_area.Inflate(-_outer_area.Width / 8, -_outer_area.Width / 8);
        }

        #endregion

        #region vars
        /// <summary>
        /// Set at the end of ResetAreas.
        /// </summary>
        RectangleF _inner_text_area;

        #endregion

        internal static class AngleHelper
        {
            /// <summary>
            /// Degrees to radians, e.g. 90 becomes π/2; radian_2_arc is the inverse.
            /// </summary>
            public static double arc_2_radian(double arc)
            {
                return Math.PI * arc / 180.0D;
            }
            public static double radian_2_arc(double rad)
            {
                return rad * 180.0D / Math.PI;
            }
        }
    }
}
