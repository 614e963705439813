using System;
using System.Drawing;
using System.Windows.Forms;

namespace MyApp.Forms
{
    /// <summary>Asks for a new text (a form title, a page title); NewText holds it after OK.</summary>
    public class RenameForm : Form
    {
        private readonly TextBox _text = new TextBox { Dock = DockStyle.Top };
        public string NewText => _text.Text;

        public RenameForm(string text)
        {
            Text = "Rename";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            MinimizeBox = MaximizeBox = false;
            ClientSize = new Size(300, 56);
            _text.Text = text;
            var ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Location = new Point(140, 28) };
            var cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Location = new Point(220, 28) };
            Controls.AddRange(new Control[] { _text, ok, cancel });
            AcceptButton = ok;
            CancelButton = cancel;
        }
    }

    /// <summary>Shows the help text (translator comment) of a form or an item.</summary>
    public class SimpleHelpForm : Form
    {
        public SimpleHelpForm(string title, string text)
        {
            Text = title;
            StartPosition = FormStartPosition.Manual;
            ShowInTaskbar = false;
            ClientSize = new Size(320, 160);
            Controls.Add(new TextBox { Multiline = true, ReadOnly = true, Dock = DockStyle.Fill, ScrollBars = ScrollBars.Vertical, Text = text ?? "" });
        }
    }

    /// <summary>Edits one number at a screen position; CurrentValue holds it after OK.</summary>
    public class NumEditForm : Form
    {
        private readonly NumericUpDown _num = new NumericUpDown { Dock = DockStyle.Top };
        public decimal CurrentValue => _num.Value;

        public NumEditForm(string text, int decimals, decimal increment, decimal min, decimal max, int x, int y)
        {
            FormBorderStyle = FormBorderStyle.FixedToolWindow;
            StartPosition = FormStartPosition.Manual;
            Location = new Point(x, y);
            ClientSize = new Size(160, 50);
            _num.DecimalPlaces = decimals;
            _num.Increment = increment;
            _num.Minimum = min;
            _num.Maximum = max;
            decimal v;
            if (decimal.TryParse(text, out v)) _num.Value = Math.Max(min, Math.Min(max, v));
            var ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Dock = DockStyle.Bottom };
            Controls.AddRange(new Control[] { _num, ok });
            AcceptButton = ok;
        }
    }
}
