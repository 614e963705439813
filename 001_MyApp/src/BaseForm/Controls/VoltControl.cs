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
            this.ur.MarginChanged += uk_MarginChanged;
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

            int usableWidth = this.Width - ur.LeftMargin * 2;
            int usableHeight = this.Height - ur.TopMargin * 2;
            // A usable height of zero makes this ratio infinite rather than throwing, so the
            // height-bound branch is taken.
            double gaugeFactor = (double)usableWidth / (double)usableHeight;
            if (currentFactor < gaugeFactor)
            {
                ur.Height = usableHeight;
                ur.Width = (int)(currentFactor * usableHeight);
                ur.Left = ur.LeftMargin + (usableWidth - ur.Width) / 2;
                ur.Top = ur.TopMargin;
            }
            else
            {
                ur.Width = usableWidth;
                ur.Height = (int)(usableWidth / currentFactor);
                ur.Left = ur.LeftMargin;
                ur.Top = ur.TopMargin + (usableHeight - ur.Height) / 2;
            }
        }
        /// <summary>
        /// Value starts at min so the needle rests at the bottom of the new range.
        /// </summary>
        public void Init(float min, float max, string unit)
        {
            ur.Min = min;
            ur.Max = max;
            ur.Unit = unit;
            ur.Value = min;
        }
        public void Init()
        {
            ur.Min = 0;
            ur.Max = 100;
            ur.Unit = "";
            ur.Value = 0;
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
                data = ur.Min;
            }
            ur.Value = data;
        }

        public void SetMinValue()
        {
            ur.Value = ur.Min;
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
            this.ur = new VoltControl.MeterEx();
            this.SuspendLayout();
            // 
            // ur
            // 
            this.ur.ArrowAngleSpan = 5;
            this.ur.BackColor = System.Drawing.Color.Transparent;
            this.ur.OverThBackColor = System.Drawing.Color.Red;
            this.ur.BorderWidth = 2;
            this.ur.EnableBackColorChanges = false;
            this.ur.Font = new System.Drawing.Font("Tahoma", 20F);
            this.ur.ForeColor = System.Drawing.Color.Crimson;
            this.ur.ValueFormat = null;
            this.ur.Location = new System.Drawing.Point(263, 57);
            this.ur.Max = 16F;
            this.ur.Min = 8F;
            this.ur.Name = "ur";
            this.ur.Size = new System.Drawing.Size(400, 300);
            this.ur.StartAngle = 45;
            this.ur.StopAngle = 314;
            this.ur.MaxValue = 0F;
            this.ur.EnableMaxValueArrow = false;
            this.ur.MaxValueArrowColor = System.Drawing.Color.Red;
            this.ur.TabIndex = 0;
            this.ur.ValueColor = System.Drawing.Color.Black;
            this.ur.Unit = "V";
            this.ur.HiThValue = 0F;
            this.ur.Value = 0F;
            // 
            // VoltControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.ur);
            this.Name = "Volt";
            this.Size = new System.Drawing.Size(423, 318);
            this.Load += new System.EventHandler(this.VoltControl_Load);
            this.ResumeLayout(false);

        }

        #endregion

        internal VoltControl.MeterEx ur;

    }
}
