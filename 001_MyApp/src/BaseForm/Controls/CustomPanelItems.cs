using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace MyApp.BaseForm.Controls
{
    /// <summary>Caption of a custom panel item.</summary>
    public class CustomPanelTextLabel : Label
    {
        private readonly ToolTip _help = new ToolTip();
        private string _help_message = "";

        /// <summary>Space around the caption text.</summary>
        public Padding TextPadding { get => Padding; set => Padding = value; }
        /// <summary>Space kept between the caption and its data control for the help marker.</summary>
        public double TextHelpSpace { get; set; }
        /// <summary>Help text of the item, shown as tool tip.</summary>
        public string HelpMessage
        {
            get => _help_message;
            set { _help_message = value ?? ""; _help.SetToolTip(this, _help_message); }
        }

        /// <summary>Size of a text wrapped at the given width.</summary>
        public static SizeF MeasureText(Graphics g, string text, Font font, int width) => g.MeasureString(text, font, width);
    }

    /// <summary>Shows a measurement value, with an optional (rounded) border.</summary>
    public class CustomPanelDataLabel : Label
    {
        public float BorderSize { get; set; }
        public Color BorderColor { get; set; }
        public int BorderRadius { get; set; }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            if (BorderSize <= 0) return;
            using (var pen = new Pen(BorderColor, BorderSize))
            {
                var r = new Rectangle(0, 0, Width - 1, Height - 1);
                if (BorderRadius <= 0) { e.Graphics.DrawRectangle(pen, r); return; }
                int d = Math.Min(BorderRadius * 2, Math.Min(r.Width, r.Height));
                using (var path = new GraphicsPath())
                {
                    path.AddArc(r.X, r.Y, d, d, 180, 90);
                    path.AddArc(r.Right - d, r.Y, d, d, 270, 90);
                    path.AddArc(r.Right - d, r.Bottom - d, d, d, 0, 90);
                    path.AddArc(r.X, r.Bottom - d, d, d, 90, 90);
                    path.CloseFigure();
                    e.Graphics.DrawPath(pen, path);
                }
            }
        }
    }

    /// <summary>
    /// Two-state parameter shown as a check box; its back colour shows the state. SkipMod keeps a
    /// click (in design mode) from writing; a warning text, when set, is confirmed before the
    /// state changes.
    /// </summary>
    public class CustomPanelDataCheckBox : CheckBox
    {
        private bool _set;
        public bool FillBackColor { get; set; }
        public Color BackColorOnDisable { get; set; }
        public Color BackColorOnFalse { get; set; }
        public Color BackColorOnTrue { get; set; }
        public Color BorderColor { get; set; }
        public float BorderSize { get; set; }
        public BorderStyle BorderStyle { get; set; }
        public string WarningMessageOnFalse { get; set; } = "";
        public string WarningMessageOnTrue { get; set; } = "";
        public bool SkipMod { get; set; }

        public CustomPanelDataCheckBox()
        {
            AutoCheck = false;
        }

        /// <summary>The state has been read or set at least once.</summary>
        public bool IsSet() => _set;
        public bool IsTrue() => Checked;

        public void SetState(bool state)
        {
            _set = true;
            Checked = state;
            UpdateBackColor();
        }

        protected override void OnEnabledChanged(EventArgs e)
        {
            base.OnEnabledChanged(e);
            UpdateBackColor();
        }

        private void UpdateBackColor()
        {
            if (FillBackColor) BackColor = !Enabled ? BackColorOnDisable : Checked ? BackColorOnTrue : BackColorOnFalse;
        }

        protected override void OnMouseClick(MouseEventArgs e)
        {
            if (!SkipMod)
            {
                string warning = Checked ? WarningMessageOnFalse : WarningMessageOnTrue;
                if (string.IsNullOrEmpty(warning) || MessageBox.Show(warning, "", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) == DialogResult.OK)
                    SetState(!Checked);
            }
            base.OnMouseClick(e);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            if (BorderSize > 0)
                using (var pen = new Pen(BorderColor, BorderSize))
                    e.Graphics.DrawRectangle(pen, 0, 0, Width - 1, Height - 1);
        }
    }

    /// <summary>Parameter with a value list; SkipMod marks a selection made by the program.</summary>
    public class CustomPanelDataComboBox : ComboBox
    {
        public bool SkipMod { get; set; }

        public void SetSelectedValue(string value)
        {
            if (DataSource != null) SelectedValue = value;
            else SelectedItem = value;
        }
    }

    /// <summary>
    /// Numeric parameter. ValueModified is raised when the user changes the value, not when the
    /// program sets it with SkipMod on; CurrentValue is the value as text.
    /// </summary>
    public class CustomPanelDataNumericUpDown : NumericUpDown
    {
        public event EventHandler ValueModified;
        public bool SkipMod { get; set; } = true;
        public string CurrentValue => Value.ToString("F" + DecimalPlaces, System.Globalization.CultureInfo.InvariantCulture);

        public void SetText(string text)
        {
            bool skip = SkipMod;
            SkipMod = true;
            decimal v;
            if (decimal.TryParse(text, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out v))
                Value = Math.Max(Minimum, Math.Min(Maximum, v));
            SkipMod = skip;
        }

        // Mono's NumericUpDown can leave a Text it is given out of Value and later reset the text, so
        // setting Text sets Value as SetText does.
        public override string Text
        {
            get { return base.Text; }
            set { base.Text = value; SetText(value); }
        }

        protected override void OnValueChanged(EventArgs e)
        {
            base.OnValueChanged(e);
            if (!SkipMod) ValueModified?.Invoke(this, e);
        }
    }
}
