using System;
using System.Globalization;
using System.Windows.Forms;

namespace M48Lib.Forms
{
    /// <summary>Edits the start and stop address of a memory range, in hex.</summary>
    public class RangeForm : Form
    {
        private readonly TextBox startTextBox;
        private readonly TextBox stopTextBox;

        public RangeForm(CommonLib.Memory.Range range)
        {
            Text = "Range";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            MaximizeBox = MinimizeBox = false;
            ClientSize = new System.Drawing.Size(240, 90);
            startTextBox = new TextBox { Text = range.StartAddress.ToString("X8"), Left = 60, Top = 8, Width = 170 };
            stopTextBox = new TextBox { Text = range.StopAddress.ToString("X8"), Left = 60, Top = 34, Width = 170 };
            Button ok = new Button { Text = "OK", Left = 76, Top = 62 };
            Button cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Left = 156, Top = 62 };
            ok.Click += OnOkClick;
            Controls.AddRange(new Control[] { new Label { Text = "Start", Left = 8, Top = 11, AutoSize = true }, startTextBox,
                new Label { Text = "Stop", Left = 8, Top = 37, AutoSize = true }, stopTextBox, ok, cancel });
            AcceptButton = ok;
            CancelButton = cancel;
        }

        public long StartAddress { get; private set; }
        public long StopAddress { get; private set; }

        /// <summary>The dialog closes only on two hex addresses with start not after stop.</summary>
        private void OnOkClick(object sender, EventArgs e)
        {
            uint start, stop;
            if (!uint.TryParse(startTextBox.Text, NumberStyles.HexNumber, null, out start)
                || !uint.TryParse(stopTextBox.Text, NumberStyles.HexNumber, null, out stop) || start > stop)
            {
                AppContext.ShowError("Invalid range");
                return;
            }
            StartAddress = start;
            StopAddress = stop;
            DialogResult = DialogResult.OK;
        }
    }
}
