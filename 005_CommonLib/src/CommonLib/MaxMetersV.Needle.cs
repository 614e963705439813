using System;
using System.Drawing;

namespace CommonLib
{
    public partial class MaxMetersV
    {
        /// <summary>
        /// Needle from the centre of the dial to the inner end of the major ticks, at the angle of
        /// value on the scale, turning the way PaintBars steps. Its base is ArrowAngleSpan px wide.
        /// </summary>
        private void DrawArrow(Graphics g, float value, Color color)
        {
            double angle = (double)(this.StopAngle - this.StartAngle) * (value - base.Min) / (base.Max - base.Min);
            angle = this.barsCounterClockwise ? this.StartAngle + angle : this.StartAngle - angle;
            RectangleF r = this.tickInnerRect;
            PointF center = new PointF(r.X + r.Width / 2f, r.Y + r.Height / 2f);
            PointF tip = MaxMetersV.RadPoint(r, angle);
            double side = MaxMetersV.AngleMath.deg2rad(angle + 90.0);
            float dx = (float)(this.arrowAngleSpan / 2.0 * Math.Cos(side));
            float dy = -(float)(this.arrowAngleSpan / 2.0 * Math.Sin(side));
            using (Brush brush = new SolidBrush(color))
            {
                g.FillPolygon(brush, new PointF[] { new PointF(center.X + dx, center.Y + dy), tip, new PointF(center.X - dx, center.Y - dy) });
                g.FillEllipse(brush, center.X - this.arrowAngleSpan / 2f, center.Y - this.arrowAngleSpan / 2f, this.arrowAngleSpan, this.arrowAngleSpan);
            }
        }
    }
}
