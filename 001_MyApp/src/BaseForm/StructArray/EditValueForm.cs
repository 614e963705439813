using System.Drawing;
using System.Windows.Forms;
using ASAP2Lib.Sections;

namespace MyApp.BaseForm.StructArray
{
    /// <summary>Edits the value of the selected struct array cells; CurrentValue holds it after OK.</summary>
    public class EditValueForm : Form
    {
        private readonly TextBox _value = new TextBox { Dock = DockStyle.Top };
        public string CurrentValue => _value.Text.Trim();

        public EditValueForm(T_MEASUREMENT m, string value, StructArrayControl.SelectionType selection) : this(m.P_Name, value) { }
        public EditValueForm(T_CHARACTERISTIC c, string value, StructArrayControl.SelectionType selection) : this(c.P_Name, value) { }

        private EditValueForm(string name, string value)
        {
            Text = name;
            FormBorderStyle = FormBorderStyle.FixedToolWindow;
            StartPosition = FormStartPosition.Manual;
            ClientSize = new Size(200, 50);
            _value.Text = value;
            var ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Dock = DockStyle.Bottom };
            Controls.AddRange(new Control[] { _value, ok });
            AcceptButton = ok;
        }

        public void SetStartPos(Point p) => Location = p;
    }
}
