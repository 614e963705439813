/*
 * Edits one fixed-size 28-byte request record and converts it to and from bytes in both
 * directions. Update decodes a record into the checkboxes, hex text boxes and LabelNum fields, and
 * GetByteArray packs those same controls back into the same layout. The CAN identifier is stored
 * in a packed 32-bit field. _get_canidfield builds it from the addressing controls, and
 * _update_from_canidfield reverses it. The event handlers keep enabled states in step, so only the
 * fields that matter for the sniffed, functional or physical mode can be edited.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Text;
using System.Windows.Forms;

namespace MyApp.BaseForm.Controls
{
    public partial class ObdRequestRecordControl : UserControl
    {
        /// <summary>
        /// Record length. Byte 0 holds the flags, bytes 2-3 the period (high byte first), bytes 6-9
        /// the identifier field, bytes 10-17 the request, bytes 18-19 the start and length, and
        /// bytes 20-23 and 24-27 the two floats.
        /// </summary>
        public const int BYTE_ARRAY_SIZE = 28;

        public ObdRequestRecordControl()
        {
            InitializeComponent();

            this.labelTitle.ForeColor = Color.FromArgb(0, 120, 215);

            // _txt must be filled before Update or GetByteArray index into it.
            _init_txt_array();
            textBoxTargetAddress.Text = "00";
            textBoxFrameAddress.Text = "000";
            textBoxFrameAddress.MaxLength = 3;
            _update_functional_addressing_frame();
            // Called by hand because the checkbox starts unchecked and so never raises
            // CheckedChanged on its own. Without this call, the initial enabled states from the
            // designer would stay in place.
            checkBoxSniffedData_CheckedChanged(null, null);
        }

        private void OBDRequestRecord_Load(object sender, EventArgs e)
        {

        }

        /// <summary>
        /// Target is editable only under physical addressing, and source only under physical plus
        /// extended addressing. Any box that gets disabled is reset to "00", so stale digits never
        /// reach _get_canidfield.
        /// </summary>
        private void _update_functional_addressing_frame()
        {
            textBoxTargetAddress.Enabled = radioButtonPhysicalAddressing.Checked && radioButtonPhysicalAddressing.Enabled;
            textBoxSourceAddress.Enabled = radioButtonPhysicalAddressing.Checked && radioButtonPhysicalAddressing.Enabled && checkBoxExtendedAddresing.Checked;
            if (!textBoxTargetAddress.Enabled) textBoxTargetAddress.Text = "00";
            if (!textBoxSourceAddress.Enabled) textBoxSourceAddress.Text = "00";
        }

        private void checkBoxExtendedAddresing_CheckedChanged(object sender, EventArgs e)
        {
            string t = this.textBoxTargetAddress.Text;
            int n = 0;
            try
            {
                // Hex text such as "FFFFFFFF" parses to -1, which is why the negative case is
                // clamped too.
                n = Convert.ToInt32(t, 16);
                if (!checkBoxExtendedAddresing.Checked)
                {
                    // Standard physical addressing only uses 0..7 (see the % 8 in
                    // _get_canidfield). For example, "0A" becomes 10, is clamped to 7 and is shown
                    // as "07".
                    if (n < 0) n = 0;
                    else if (n >= 8) n = 7;
                }
            }
            catch (Exception)
            {
                n = 0;
            }
            this.textBoxTargetAddress.Text = n.ToString("X2");
            if (!checkBoxExtendedAddresing.Checked)
            {
                // Switching the width wipes any frame address typed earlier and sets the digit
                // limit: 3 hex digits for 11-bit IDs, 8 for 29-bit IDs.
                textBoxFrameAddress.Text = "000";
                textBoxFrameAddress.MaxLength = 3;
            }
            else
            {
                textBoxFrameAddress.Text = "00000000";
                textBoxFrameAddress.MaxLength = 8;
            }
            _update_functional_addressing_frame();
        }

        private void _init_txt_array()
        {
            _txt[0] = textBoxSentMessage1;
            _txt[1] = textBoxSentMessage2;
            _txt[2] = textBoxSentMessage3;
            _txt[3] = textBoxSentMessage4;
            _txt[4] = textBoxSentMessage5;
            _txt[5] = textBoxSentMessage6;
            _txt[6] = textBoxSentMessage7;
            _txt[7] = textBoxSentMessage8;
        }

        private TextBox[] _txt = new TextBox[8];

        public void SetFocus()
        {
            checkBoxEnabled.Select();
        }

        /// <summary>
        /// Sniffed data takes the identifier typed into the frame address box. Otherwise the
        /// identifier comes from the addressing mode. The result is then packed into the layout
        /// that _update_from_canidfield decodes.
        /// </summary>
        private UInt32 _get_canidfield()
        {
            uint u = 0;
            if (checkBoxSniffedData.Checked)
            {
                u = _hex_to_uint(textBoxFrameAddress.Text);
            }
            else if (radioButtonFunctionalAddressing.Checked)
            {
                if (checkBoxExtendedAddresing.Checked)
                {
                    u = 0x18FEDF51;//FUNCTIONAL ADDRESSING BROADCAST OBD REQUEST
                }
                else
                {
                    u = 0x7DF;//FUNCTIONAL ADDRESSING BROADCAST OBD REQUEST
                }
            }
            else//PHYSICAL ADDRESSING
            {
                if (checkBoxExtendedAddresing.Checked)
                {
                    // Target goes in bits 8-15 and source in bits 0-7. For example, target 33 and
                    // source F1 give 0x18DA33F1.
                    u = 0x18DA0000 |
                        (_hex_to_uint(textBoxTargetAddress.Text) << 8) | _hex_to_uint(textBoxSourceAddress.Text);
                }
                else
                {
                    // For example, target "05" gives 0x7E5.
                    u = 0x7E0 | _hex_to_uint(textBoxTargetAddress.Text) % 8;
                }
            }
            uint s;
            if (checkBoxExtendedAddresing.Checked)
            {
                // u bits 18-28 move to bits 21-31, u bits 0-17 move to bits 1-18, and bits 19 and
                // 20 are set as markers. For example, 0x18DA33F1 packs to 0xC6DC67E2.
                s = ((u << 3) & 0xFFE00000) | 0x180000 | ((u << 1) & 0x7FFFE);
            }
            else
            {
                // The 11-bit ID sits in bits 21-31 with bit 19 clear. For example, 0x7DF packs to
                // 0xFBE00000.
                s = (u << 5) << 16;
            }
            return s;
        }

        /// <summary>
        /// Setting checkBoxExtendedAddresing first can fire its handler, which resets the frame
        /// address and target text. Every text is therefore written after that point, so the
        /// decoded values are the ones that remain.
        /// </summary>
        private void _update_from_canidfield(UInt32 n)
        {
            uint u = 0;
            // Bit 19 marks a 29-bit identifier, because only the extended packing sets it.
            checkBoxExtendedAddresing.Checked = (n & 0x80000) != 0;
            if (checkBoxExtendedAddresing.Checked)
            {
                // Reverses the extended packing. For example, 0xC6DC67E2 gives 0x18D80000 |
                // 0x233F1 = 0x18DA33F1.
                u = ((n & 0xFFE00000) >> 3) | ((n & 0x7FFFE) >> 1);
                // Depends on checkBoxSniffedData, which Update must set before calling this
                // method.
                if (checkBoxSniffedData.Checked)
                {
                    textBoxFrameAddress.Text = u.ToString("X8").ToUpper(); ;
                }
                else
                {
                    radioButtonFunctionalAddressing.Checked = u == 0x18FEDF51;//FUNCTIONAL
                    radioButtonPhysicalAddressing.Checked = !radioButtonFunctionalAddressing.Checked;
                    if (radioButtonFunctionalAddressing.Checked)
                    {
                        // The functional identifier carries no per-target address, so fixed
                        // display values are filled into the boxes.
                        // _update_functional_addressing_frame disables both boxes in this mode.
                        textBoxTargetAddress.Text = 0x33.ToString("X2").ToUpper();
                        textBoxSourceAddress.Text = 0xF1.ToString("X2").ToUpper();
                    }
                    else
                    {
                        textBoxTargetAddress.Text = ((u >> 8) & 0xFF).ToString("X2").ToUpper();
                        textBoxSourceAddress.Text = ((u) & 0xFF).ToString("X2").ToUpper();
                    }
                }
            }
            else
            {
                // The same as n >> 21. For example, 0xFBE00000 gives 0x7DF, which selects
                // functional addressing.
                u = (n >> 5) >> 16;
                u = u & 0x7ff;
                if (checkBoxSniffedData.Checked)
                {
                    textBoxFrameAddress.Text = u.ToString("X3").ToUpper();
                }
                else
                {
                    radioButtonFunctionalAddressing.Checked = (u == 0x7DF);//FUNCTIONAL
                    radioButtonPhysicalAddressing.Checked = !radioButtonFunctionalAddressing.Checked;
                    if (radioButtonFunctionalAddressing.Checked)
                        textBoxTargetAddress.Text = 0x0.ToString("X2").ToUpper();
                    else
                        textBoxTargetAddress.Text = ((u & 0x7)).ToString("X2").ToUpper();
                }
                textBoxSourceAddress.Text = 0xF1.ToString("X2").ToUpper();
            }
        }

        /// <summary>
        /// Returns 0 instead of throwing when the text is empty, not hex, or too large for 32 bits.
        /// </summary>
        private UInt32 _hex_to_uint(string t)
        {
            uint u;
            try
            {
                u = Convert.ToUInt32(t, 16);
            }
            catch (Exception)
            {
                u = 0;
            }

            return u;
        }

        /// <summary>
        /// Reads BYTE_ARRAY_SIZE decimal strings starting at index, the same format
        /// GetByteArrayToStringArray writes. Text that is not a number, or a value outside 0..255,
        /// throws from Convert.ToByte.
        /// </summary>
        public void Update(string[] s, int index) 
        {
            byte[] n = new byte[BYTE_ARRAY_SIZE];
            for (int i = 0; i < BYTE_ARRAY_SIZE; i++)
            {
                string ss = s[index + i];
                n[i] = Convert.ToByte(ss);
            }
            Update(n);
        }

        /// <summary>
        /// Copies the 28-byte window starting at index. Array.Copy throws if the source is shorter
        /// than index + 28.
        /// </summary>
        public void Update(byte[] n, int index) //n.length>=index+BYTE_ARRAY_SIZE
        {
            byte[] b = new byte[BYTE_ARRAY_SIZE];
            Array.Copy(n, index, b, 0, BYTE_ARRAY_SIZE);
            Update(b);
        }

        public void Update(byte[] b)// BYTE_ARRAY_SIZE length byte array input
        {
            if (b.Length != BYTE_ARRAY_SIZE) throw new Exception("wrong b length");

            // Each bit of byte 0 maps to one checkbox, mirroring the additions in GetByteArray.
            // Bit 0x80 and byte 1 are ignored.
            checkBoxEnabled.Checked = (b[0] & 0x01) != 0;
            checkBoxSignedRawValue.Checked = (b[0] & 0x02) != 0;
            // Must come before _update_from_canidfield, which branches on this checkbox. Changing
            // it also runs checkBoxSniffedData_CheckedChanged.
            checkBoxSniffedData.Checked = (b[0] & 0x04) != 0;
            checkBoxMultipleResponder.Checked = (b[0] & 0x08) != 0;
            checkBoxMotorola.Checked = (b[0] & 0x10) != 0;
            checkBoxReadOnCAN4.Checked = (b[0] & 0x20) != 0;
            checkBoxJ1939IdFilter.Checked = (b[0] & 0x40) != 0;

            // Big-endian: bytes 0x01 and 0xF4 give 500.
            numericUpDownPollingPeriodicity.Value = (ushort)(b[2] * 256 + b[3]);

            UInt32 n;
            n = CommonLib.Utils.BitConverter.ToUInt32(b, 6, CommonLib.Utils.BitConverter.ByteOrder.Intel);
            _update_from_canidfield(n);

            for (int i = 0; i < 8; i++)
                _txt[i].Text = b[10 + i].ToString("X2").ToUpper();

            // LabelNum.Value does not clamp, so any byte value is shown as it is.
            numericUpDownDataStart.Value = b[18];
            numericUpDownDataLength.Value = b[19];
            // The floats are stored in Intel byte order and widened to decimal for display.
            numericUpDownResolution.Value = (decimal)CommonLib.Utils.BitConverter.ToSingle(b, 20, CommonLib.Utils.BitConverter.ByteOrder.Intel);
            numericUpDownOffset.Value = (decimal)CommonLib.Utils.BitConverter.ToSingle(b, 24, CommonLib.Utils.BitConverter.ByteOrder.Intel);
        }

        public byte[] GetByteArray()//BYTE_ARRAY_SIZE length byte array output
        {
            byte[] b = new byte[BYTE_ARRAY_SIZE];

            byte stateByte = 0;
            // The flags are distinct powers of two, so adding them equals OR-ing them. For
            // example, enabled plus sniffed gives 0x05.
            if (checkBoxEnabled.Checked) stateByte = 0x01;
            if (checkBoxSignedRawValue.Checked) stateByte += 2;
            if (checkBoxSniffedData.Checked) stateByte += 4;
            if (checkBoxMultipleResponder.Checked) stateByte += 8;
            if (checkBoxMotorola.Checked) stateByte += 16;
            if (checkBoxReadOnCAN4.Checked) stateByte += 32;
            if (checkBoxJ1939IdFilter.Checked) stateByte += 64;
            b[0] = stateByte;//STATE BYTE
            b[1] = 0;

            // The cast drops any fraction. The designer limits this field to 0..50000, which fits
            // in 16 bits.
            ushort n = (ushort)numericUpDownPollingPeriodicity.Value;
            b[2] = (byte)((n >> 8) & 0xFF);
            b[3] = (byte)(n & 0xFF);

            b[4] = 0;
            // Bytes 4 and 5 are always written as 0 and 8, and Update never reads them.
            b[5] = (byte)8;

            UInt32 u = _get_canidfield();
            CommonLib.Utils.BitConverter.GetBytes(u, CommonLib.Utils.BitConverter.ByteOrder.Intel).CopyTo(b, 6);

            for (int i = 0; i < 8; i++)
                b[10 + i] = (byte)(_hex_to_uint(_txt[i].Text) & 0xFF);

            b[18] = (byte)numericUpDownDataStart.Value;
            b[19] = (byte)numericUpDownDataLength.Value;
            // Narrowing decimal to float keeps about 7 significant digits, so a value with five
            // decimals may not read back exactly.
            CommonLib.Utils.BitConverter.GetBytes((float)numericUpDownResolution.Value, CommonLib.Utils.BitConverter.ByteOrder.Intel).CopyTo(b, 20);
            CommonLib.Utils.BitConverter.GetBytes((float)numericUpDownOffset.Value, CommonLib.Utils.BitConverter.ByteOrder.Intel).CopyTo(b, 24);
            return b;
        }

        public string[] GetByteArrayToStringArray()
        {
            // Each byte is written as a decimal string, which is the input format for
            // Update(string[], int).
            byte[] b = GetByteArray();
            List<string> l = new List<string>();
            foreach (byte n in b)
            {
                l.Add(n.ToString());
            }
            return l.ToArray();
        }

        public string GetByteArrayToHexString()
        {
            byte[] b = GetByteArray();
            // The library's output is trimmed of surrounding whitespace.
            string s = CommonLib.Utils.Convert.ByteArrayToHexString(b).Trim();
            return s;
        }

        public delegate void EnableChangedEventHandler(object sender, EventArgs e);
        public event EnableChangedEventHandler EnableChanged = null;

        /// <summary>
        /// Fires for every change of the checkbox, including changes made by Update.
        /// </summary>
        private void checkBoxEnabled_CheckedChanged(object sender, EventArgs e)
        {
            if (EnableChanged != null)
            {
                EnableChanged(this, new EventArgs());
            }
        }

        public bool IsEnabled { get { return checkBoxEnabled.Checked; } }
        public void SetTitle(string s)
        {
            this.labelTitle.Text = s;
        }

        private void radioButtonFunctionalAddressing_CheckedChanged(object sender, EventArgs e)
        {
            _update_functional_addressing_frame();
        }

        private void radioButtonPhysicalAddressing_CheckedChanged(object sender, EventArgs e)
        {
            _update_functional_addressing_frame();
        }

        private void textBox_HEX_KeyPress(object sender, KeyPressEventArgs e)
        {
            // Backspace is let through. Every other key that is not a hex digit is swallowed.
            if (e.KeyChar == (char)Keys.Back) return;
            e.Handled = !Uri.IsHexDigit(e.KeyChar);
        }

        private void textBox_HEX_Enter(object sender, EventArgs e)
        {
            TextBox t = (TextBox)sender;
            t.SelectAll();
        }

        private void textBox_HEX_Leave(object sender, EventArgs e)
        {
            // Pads one digit to two ("A" becomes "0A") and empty text to "00". Longer text, such
            // as a 3-digit frame address, is only upper-cased.
            TextBox t = (TextBox)sender;
            t.Text = t.Text.ToUpper();
            if (t.Text.Length == 0) t.Text = "00";
            else if (t.Text.Length == 1) t.Text = "0" + t.Text;
        }

        private void checkBoxSniffedData_CheckedChanged(object sender, EventArgs e)
        {
            // Sniffed mode reads a given frame instead of sending a request. The frame address and
            // byte-order option are enabled, the request and addressing fields are disabled, and
            // the period field is relabelled.
            if (checkBoxSniffedData.Checked)
            {
                textBoxFrameAddress.Enabled = true;
                panelFunctionalAddressing.Enabled = false;
                groupBoxRequestFrame.Enabled = false;
                checkBoxMultipleResponder.Enabled = false;
                checkBoxMotorola.Enabled = true;
                numericUpDownPollingPeriodicity.Enabled = true;
                labelPollingPeriodicity.Text = "Data lifetime (ms):";
            }
            else
            {
                textBoxFrameAddress.Enabled = false;
                panelFunctionalAddressing.Enabled = true;
                groupBoxRequestFrame.Enabled = true;
                checkBoxMultipleResponder.Enabled = true;
                checkBoxMotorola.Enabled = false;
                numericUpDownPollingPeriodicity.Enabled = true;
                labelPollingPeriodicity.Text = "Polling periodicity (ms):";
            }
        }

        /// <summary>
        /// A label that stands in for a numeric up-down box. It keeps a decimal value and shows it
        /// with DecimalPlaces decimals, and clicking it opens an editor dialog.
        /// </summary>
        public class LabelNum : Label
        {
            private ToolTip toolTip1 = new ToolTip();
            decimal _value = 0;

            public LabelNum()
            {
                // DecimalPlaces is still 0 at this point, so the text is "0". It is reformatted
                // only when Value is set again.
                Value = 0;
                toolTip1.AutoPopDelay = 5000;
                toolTip1.InitialDelay = 500;
                toolTip1.ReshowDelay = 0;
                toolTip1.ShowAlways = true;
                toolTip1.SetToolTip(this, "Click to edit");
            }

            public int DecimalPlaces { get; set; }
            public decimal Minimum { get; set; }
            public decimal Maximum { get; set; }
            public decimal Increment { get; set; }

            public decimal Value
            {
                get
                {
                    return _value;
                }
                set
                {
                    _value = value;
                    // Formatting follows the current culture. A setter for DecimalPlaces alone
                    // does not refresh the text.
                    this.Text = value.ToString("F" + DecimalPlaces.ToString());
                }
            }

            protected override void OnMouseUp(MouseEventArgs e)
            {
                // Places the dialog one pixel left of the label's screen origin and just below its
                // bottom edge.
                Point p = this.PointToScreen(Point.Empty);
                p.X -= 1;
                p.Y += this.Height + 1;
                Forms.NumEditForm f = new Forms.NumEditForm(this.Text, DecimalPlaces, Increment, Minimum, Maximum, p.X, p.Y);
                {
                    // The value changes only when the dialog returns OK. Cancelling leaves Value
                    // as it was.
                    if (f.ShowDialog() == DialogResult.OK)
                    {
                        this.Value = f.CurrentValue;
                    }
                }
                base.OnMouseUp(e);
            }

            protected override void Dispose(bool disposing)
            {
                if (disposing && toolTip1 != null) toolTip1.Dispose();
                base.Dispose(disposing);
            }
        }

    }
}
