using System.Windows.Forms;

namespace MyApp.Forms
{
    /// <summary>Asks for one line of text.</summary>
    public class InputForm : Form
    {
        private readonly TextBox valueTextBox;

        public InputForm(string title, string label, string value)
        {
            Text = title;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            MaximizeBox = MinimizeBox = false;
            ClientSize = new System.Drawing.Size(300, 80);
            valueTextBox = new TextBox { Text = value, Left = 8, Top = 24, Width = 284 };
            Button ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Left = 136, Top = 50 };
            Button cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Left = 216, Top = 50 };
            Controls.AddRange(new Control[] { new Label { Text = label, Left = 8, Top = 4, AutoSize = true }, valueTextBox, ok, cancel });
            AcceptButton = ok;
            CancelButton = cancel;
        }

        public string NewValue { get { return valueTextBox.Text; } }
    }
}
