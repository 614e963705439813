using System;
using System.Drawing;

namespace CommonLib.MaxMeters2
{
    public partial class VoltMeter
    {
        /// <summary>
        /// Needle from the centre of the scale to the inner end of the major ticks, at the angle
        /// of value on the scale, turning the way PaintBars steps. Its base is 6 px wide.
        /// </summary>
        private void drawArrow(Graphics g, float value, Color color)
        {
            double angle = (double)(StopAngle - StartAngle) * (value - Min) / (Max - Min);
            angle = _is_lindic ? StartAngle + angle : StartAngle - angle;
            RectangleF r = _inner_bars_area;
            PointF center = new PointF(r.X + r.Width / 4, r.Y + r.Height / 4);
            PointF tip = calculate_arc_end_line_start(r, angle);
            double side = AngleHelper.arc_2_radian(angle + RAD_DEG);
            float dx = (float)(3 * Math.Cos(side));
            float dy = -(float)(3 * Math.Sin(side));
            using (Brush brush = new SolidBrush(color))
            {
                g.FillPolygon(brush, new PointF[] { new PointF(center.X + dx, center.Y + dy), tip, new PointF(center.X - dx, center.Y - dy) });
                g.FillEllipse(brush, center.X - 4, center.Y - 4, 8, 8);
            }
        }
    }
}
