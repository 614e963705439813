using System;
using System.Drawing;
using CommonLib.MaxMeters2;
namespace MyApp.BaseForm.Controls
{
    /// <summary>
    /// Hosts a voltage meter and keeps it at a fixed 640:490 width-to-height shape whenever the
    /// size or margins change.
    /// </summary>
    public class VoltControl : System.Windows.Forms.UserControl
    {
        public class MeterEx : VoltMeter
        {
            int leftMargin;
            public int LeftMargin
            {
                get { return leftMargin; }
                set
                {
                    leftMargin = value;
                    if (MarginChanged != null)
                        MarginChanged(this, new EventArgs());
                }
            }

            int topMargin;
            public int TopMargin
            {
                get { return topMargin; }
                set
                {
                    topMargin = value;
                    if (MarginChanged != null)
                        MarginChanged(this, new EventArgs());
                }
            }

            public event EventHandler<EventArgs> MarginChanged;
        }

        private System.ComponentModel.IContainer components = null;

        public VoltControl()
        {
            InitializeComponent();
            // A margin change re-fits the meter just as a resize does.
            this._Volt_Options.MarginChanged += uk_MarginChanged;
        }
        void uk_MarginChanged(object sender, EventArgs e)
        {
            AdjustSizeAndLocation();
        }
        private void VoltControl_Load(object sender, EventArgs e)
        {
        }
        /// <summary>
        /// Fits the meter to the largest 640:490 box inside the client area minus the margins. For
        /// example, at 423x318 with zero margins, the ratio is 1.330, which is above 1.306. So the
        /// height is 318, the width is (int)(1.306*318)=415, and Left is (423-415)/2=4.
        /// </summary>
        private void AdjustSizeAndLocation()
        {
            double currentFactor = (double)640 / (double)490;

            int usableWidth = this.Width - _Volt_Options.LeftMargin * 2;
            int usableHeight = this.Height - _Volt_Options.TopMargin * 2;
            // A usable height of zero makes this ratio infinite rather than throwing, so the
            // height-bound branch is taken.
            double gaugeFactor = (double)usableWidth / (double)usableHeight;
            if (currentFactor < gaugeFactor)
            {
                _Volt_Options.Height = usableHeight;
                _Volt_Options.Width = (int)(currentFactor * usableHeight);
                _Volt_Options.Left = (usableWidth - _Volt_Options.Width) / 2;
                _Volt_Options.Top = _Volt_Options.TopMargin;
            }
            else
            {
                _Volt_Options.Width = usableWidth;
                _Volt_Options.Height = (int)(usableWidth / currentFactor);
                _Volt_Options.Left = _Volt_Options.LeftMargin;
                _Volt_Options.Top = (usableHeight - _Volt_Options.Height) / 2;
            }
        }
        /// <summary>
        /// Value starts at min so the needle rests at the bottom of the new range.
        /// </summary>
        public void Init(float min, float max, string unit)
        {
            _Volt_Options.Min = min;
            _Volt_Options.Max = max;
            _Volt_Options.Unit = unit;
            _Volt_Options.Value = min;
        }
        public void Init()
        {
            _Volt_Options.Min = 0;
            _Volt_Options.Max = 100;
            _Volt_Options.Unit = "";
            _Volt_Options.Value = 0;
        }
        /// <summary>
        /// Parsing uses the current culture. Text that does not parse shows Min instead of keeping
        /// the last reading.
        /// </summary>
        public void SetValue(string v)
        {
            float data;
            if (!float.TryParse(v, out data))
            {
                data = _Volt_Options.Min;
            }
            _Volt_Options.Value = data;
        }

        public void SetMinValue()
        {
            _Volt_Options.Value = _Volt_Options.Min;
        }
        /// <summary>
        /// The meter is re-fitted before the base raises SizeChanged, so handlers already see the
        /// new layout.
        /// </summary>
        protected override void OnSizeChanged(EventArgs e)
        {
            AdjustSizeAndLocation();
            base.OnSizeChanged(e);
        }
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this._Volt_Options = new VoltControl.MeterEx();
            this.SuspendLayout();
            // 
            // _Volt_Options
            // 
            this._Volt_Options.ArrowAngleSpan = 5;
            this._Volt_Options.BackColor = System.Drawing.Color.Transparent;
            this._Volt_Options.OverThBackColor = System.Drawing.Color.Red;
            this._Volt_Options.BorderWidth = 2;
            this._Volt_Options.EnableBackColorChanges = false;
            this._Volt_Options.Font = new System.Drawing.Font("Tahoma", 20F);
            this._Volt_Options.ForeColor = System.Drawing.Color.Crimson;
            this._Volt_Options.ValueFormat = null;
            this._Volt_Options.Location = new System.Drawing.Point(263, 57);
            this._Volt_Options.Max = 16F;
            this._Volt_Options.Min = 8F;
            this._Volt_Options.Name = "_Volt_Options";
            this._Volt_Options.Size = new System.Drawing.Size(400, 300);
            this._Volt_Options.StartAngle = 45;
            this._Volt_Options.StopAngle = 314;
            this._Volt_Options.MaxValue = 0F;
            this._Volt_Options.EnableMaxValueArrow = false;
            this._Volt_Options.MaxValueArrowColor = System.Drawing.Color.Red;
            this._Volt_Options.TabIndex = 0;
            this._Volt_Options.ValueColor = System.Drawing.Color.Black;
            this._Volt_Options.Unit = "V";
            this._Volt_Options.HiThValue = 0F;
            this._Volt_Options.Value = 0F;
            // 
            // VoltControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this._Volt_Options);
            this.Name = "Volt";
            this.Size = new System.Drawing.Size(423, 318);
            this.Load += new System.EventHandler(this.VoltControl_Load);
            this.ResumeLayout(false);

        }

        #endregion

        internal VoltControl.MeterEx _Volt_Options;

    }
}
