using System;
using System.Drawing;

namespace CommonLib.MaxMeters2
{
    public partial class LeftMeterAdv
    {
        /// <summary>
        /// Needle from the centre of the scale to the inner end of the bars, at the angle of value
        /// on the scale, turning the way PaintBars steps; its base is ArrowNeedleBeginBaseWidth
        /// wide. Used by PaintArrows, which a derived meter may call; OnPaint draws its own needle.
        /// </summary>
        private void DrawArrowInClient(Graphics g, float value, Color color)
        {
            double angle = (double)(StopAngle - StartAngle) * (value - Min) / (Max - Min);
            angle = _clockwise ? StartAngle + angle : StartAngle - angle;
            RectangleF r = _half_rect;
            PointF center = new PointF(r.X + r.Width / 2, r.Y + r.Height / 2);
            PointF tip = GetPosByAngle(r, angle);
            double side = RadMatch.Deg2Rad(angle + 90);
            float dx = (float)(ArrowNeedleBeginBaseWidth / 2 * Math.Cos(side));
            float dy = -(float)(ArrowNeedleBeginBaseWidth / 2 * Math.Sin(side));
            using (Brush brush = new SolidBrush(color))
            {
                g.FillPolygon(brush, new PointF[] { new PointF(center.X + dx, center.Y + dy), tip, new PointF(center.X - dx, center.Y - dy) });
            }
        }
    }
}
