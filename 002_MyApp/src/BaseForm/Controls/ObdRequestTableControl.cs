using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace MyApp.BaseForm.Controls
{
    /// <summary>
    /// The OBD request table: one ObdRequestRecordControl per 28-byte record of the characteristic,
    /// with Write and Cancel buttons.
    /// </summary>
    public class ObdRequestTableControl : UserControl
    {
        public delegate void ButtonWriteClickedEventHandler(object sender, EventArgs e);
        public delegate void ButtonCancelClickedEventHandler(object sender, EventArgs e);
        public event ButtonWriteClickedEventHandler ButtonWriteClicked;
        public event ButtonCancelClickedEventHandler ButtonCancelClicked;

        private readonly FlowLayoutPanel _records = new FlowLayoutPanel { Dock = DockStyle.Fill, AutoScroll = true, FlowDirection = FlowDirection.TopDown, WrapContents = false };
        private readonly Button _write = new Button { Text = "Write" };
        private readonly Button _cancel = new Button { Text = "Cancel" };

        public ObdRequestTableControl()
        {
            var buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, Height = 32 };
            buttons.Controls.AddRange(new Control[] { _write, _cancel });
            _write.Click += (s, e) => ButtonWriteClicked?.Invoke(this, e);
            _cancel.Click += (s, e) => ButtonCancelClicked?.Invoke(this, e);
            Controls.Add(_records);
            Controls.Add(buttons);
        }

        public List<ObdRequestRecordControl> Records => _records.Controls.Cast<ObdRequestRecordControl>().ToList();

        public bool DisableButtons
        {
            get => !_write.Enabled;
            set => _write.Enabled = _cancel.Enabled = !value;
        }

        private void SetRecordCount(int n)
        {
            while (_records.Controls.Count > n) _records.Controls[_records.Controls.Count - 1].Dispose();
            while (_records.Controls.Count < n)
            {
                var r = new ObdRequestRecordControl();
                r.SetTitle((_records.Controls.Count + 1).ToString());
                _records.Controls.Add(r);
            }
        }

        /// <summary>The records from the bytes of the characteristic.</summary>
        public void Update(byte[] b)
        {
            int n = b.Length / ObdRequestRecordControl.BYTE_ARRAY_SIZE;
            SetRecordCount(n);
            for (int i = 0; i < n; i++) Records[i].Update(b, i * ObdRequestRecordControl.BYTE_ARRAY_SIZE);
        }

        /// <summary>The records from decimal byte strings (a calibration item's values).</summary>
        public void Update(string[] s)
        {
            int n = s.Length / ObdRequestRecordControl.BYTE_ARRAY_SIZE;
            SetRecordCount(n);
            for (int i = 0; i < n; i++) Records[i].Update(s, i * ObdRequestRecordControl.BYTE_ARRAY_SIZE);
        }

        public byte[] GetByteArray() => Records.SelectMany(r => r.GetByteArray()).ToArray();
        public string[] GetByteArrayToStringArray() => Records.SelectMany(r => r.GetByteArrayToStringArray()).ToArray();

        /// <summary>Drops the records read from the ECU.</summary>
        public void ClearReadValues() => SetRecordCount(0);
    }
}
