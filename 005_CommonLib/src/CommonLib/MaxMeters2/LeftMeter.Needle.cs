using System;
using System.Drawing;

namespace CommonLib.MaxMeters2
{
    public partial class LeftMeter
    {
        /// <summary>
        /// Needle from the centre of the scale to the inner end of the major bars, at the angle of
        /// value on the scale, turning the way PaintBars steps. Its base is 6 px wide.
        /// </summary>
        private void PaintIntArrow(Graphics g, float value, Color color)
        {
            double angle = (double)(StopAngle - StartAngle) * (value - Min) / (Max - Min);
            angle = _demo_mode ? StartAngle + angle : StartAngle - angle;
            RectangleF r = _intBar;
            PointF center = new PointF(r.X + r.Width / 4, r.Y + r.Height / 4);
            PointF tip = GetPositionFromAngle(r, angle);
            double side = MathUtil.DegreeToRadian(angle + 90);
            float dx = (float)(3 * Math.Cos(side));
            float dy = -(float)(3 * Math.Sin(side));
            using (Brush _b = new SolidBrush(color))
            {
                g.FillPolygon(_b, new PointF[] { new PointF(center.X + dx, center.Y + dy), tip, new PointF(center.X - dx, center.Y - dy) });
                g.FillEllipse(_b, center.X - 4, center.Y - 4, 8, 8);
            }
        }
    }
}
