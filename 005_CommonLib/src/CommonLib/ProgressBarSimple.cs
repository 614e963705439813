using System.Drawing;
using System.Windows.Forms;

namespace CommonLib
{
    /// <summary>
    /// Progress bar that paints itself flat, with CustomText centred over the bar.
    /// </summary>
    public class ProgressBarSimple : ProgressBar
    {
        private string _custom_text;
        public string CustomText
        {
            get { return _custom_text; }
            set { _custom_text = value; Invalidate(); }
        }

        public Color TextColor { get; set; }
        public Font TextFont { get; set; }

        public ProgressBarSimple()
        {
            SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer, true);
            TextColor = Color.Black;
            TextFont = Font;
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            Rectangle r = ClientRectangle;
            e.Graphics.FillRectangle(SystemBrushes.Control, r);
            int range = Maximum - Minimum;
            int width = range > 0 ? (int)((long)r.Width * (Value - Minimum) / range) : 0;
            e.Graphics.FillRectangle(Brushes.LimeGreen, 0, 0, width, r.Height);
            ControlPaint.DrawBorder(e.Graphics, r, SystemColors.ControlDark, ButtonBorderStyle.Solid);
            if (!string.IsNullOrEmpty(_custom_text))
                TextRenderer.DrawText(e.Graphics, _custom_text, TextFont ?? Font, r, TextColor, TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter);
        }
    }
}
