using System;
using System.Drawing;

namespace CommonLib
{
    public partial class MaxMetersLeft
    {
        /// <summary>
        /// Needle from the centre of the scale to the inner end of the major ticks, at the angle of
        /// value on the scale, turning the way PaintBars steps. Its base is DividerArrowBase wide.
        /// </summary>
        private void paintTheArrow(Graphics g, float value, Color color)
        {
            double angle = (double)(StopAngle - StartAngle) * (value - Min) / (Max - Min);
            angle = barsClockwise ? StartAngle + angle : StartAngle - angle;
            RectangleF r = bar_nextbox;
            PointF center = new PointF(r.X + r.Width / 4, r.Y + r.Height / 4);
            PointF tip = PointAtAngle(angle, r);
            double side = Calculate.DegreesToRadians(angle + 90);
            float dx = (float)(DividerArrowBase / 2 * Math.Cos(side));
            float dy = -(float)(DividerArrowBase / 2 * Math.Sin(side));
            using (Brush brush = new SolidBrush(color))
            {
                g.FillPolygon(brush, new PointF[] { new PointF(center.X + dx, center.Y + dy), tip, new PointF(center.X - dx, center.Y - dy) });
            }
        }
    }
}
