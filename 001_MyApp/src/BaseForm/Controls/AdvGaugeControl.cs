using System;
using System.Drawing;
using CommonLib.MaxMeters2;
namespace MyApp.BaseForm.Controls
{
    /// <summary>
    /// Hosts a single dial gauge and keeps it at a fixed 490:640 width-to-height shape inside its
    /// own bounds.
    /// </summary>
    public class AdvGaugeControl : System.Windows.Forms.UserControl
    {
        /// <summary>
        /// Adds margin properties to the gauge; every change to either margin raises MarginChanged.
        /// </summary>
        public class MeterEx : LeftMeterAdv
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

        public AdvGaugeControl()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Fits the gauge to the largest 490:640 box inside the client area minus the margins. For
        /// example, at 320x300 with margins of 2, the usable area is 316x296 (ratio about 1.07).
        /// That is wider than 0.766, so the height is 296, the width is (int)(0.766*296)=226, and
        /// Left is 45.
        /// </summary>
        private void AdjustSizeAndLocation()
        {
            double currentFactor = (double)490 / (double)640;

            int usableWidth = this.Width - meter1.LeftMargin * 2;
            int usableHeight = this.Height - meter1.TopMargin * 2;
            // A usable height of zero makes this ratio infinite rather than throwing, so the
            // height-bound branch is taken.
            double gaugeFactor = (double)usableWidth / (double)usableHeight;
            if (currentFactor < gaugeFactor)
            {
                meter1.Height = usableHeight;
                meter1.Width = (int)(currentFactor * usableHeight);
                meter1.Left = (usableWidth - meter1.Width) / 2;
                meter1.Top = meter1.TopMargin;
            }
            else
            {
                meter1.Width = usableWidth;
                meter1.Height = (int)(usableWidth / currentFactor);
                meter1.Left = meter1.LeftMargin;
                meter1.Top = (usableHeight - meter1.Height) / 2;
            }
        }
        /// <summary>
        /// Value starts at min so the needle rests at the bottom of the new range.
        /// </summary>
        public void Init(float min, float max, string format_string, string unit)
        {
            meter1.Min = min;
            meter1.Max = max;
            meter1.FormatString = format_string;
            meter1.Unit = unit;
            meter1.Value = min;
        }
        public void Init()
        {
            meter1.Min = 0;
            meter1.Max = 100;
            meter1.FormatString = "{0:###.0}";
            meter1.Unit = "";
            meter1.Value = 0;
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
                data = meter1.Min;
            }
            meter1.Value = data;
        }

        public void SetMinValue()
        {
            meter1.Value = meter1.Min;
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
            this.meter1 = new AdvGaugeControl.MeterEx();
            this.SuspendLayout();
            // 
            // meter1
            // 
            this.meter1.BackColor = System.Drawing.Color.HotPink;
            this.meter1.EnableBackColorChanges = false;
            this.meter1.EnableMaxValueArrow = false;
            this.meter1.Font = new System.Drawing.Font("Tahoma", 20F);
            this.meter1.HiThValue = 15F;
            this.meter1.LeftMargin = 2;
            this.meter1.Location = new System.Drawing.Point(2, 2);
            this.meter1.LoThValue = 5F;
            this.meter1.GaugeMargin = new CommonLib.PaddingF(7F);
            this.meter1.Max = 100F;
            this.meter1.MaxValue = 0F;
            this.meter1.MaxValueArrowColor = System.Drawing.Color.Red;
            this.meter1.MaxValueReturnDelay = 30;
            this.meter1.Min = 0F;
            this.meter1.Name = "meter1";
            this.meter1.OverThBackColor = System.Drawing.Color.Red;
            this.meter1.Size = new System.Drawing.Size(300, 300);
            this.meter1.StartAngle = 225;
            this.meter1.StopAngle = 315;
            this.meter1.TabIndex = 0;
            this.meter1.TopMargin = 2;
            this.meter1.UnderThBackColor = System.Drawing.Color.Red;
            this.meter1.Unit = "°F";
            this.meter1.Value = 0F;
            this.meter1.ValueColor = System.Drawing.Color.Black;
            this.meter1.ValueFormat = null;
            // 
            // AdvGaugeControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.meter1);
            this.Name = "FourCylDashBord";
            this.Size = new System.Drawing.Size(320, 300);
            this.ResumeLayout(false);

        }

        #endregion

        internal AdvGaugeControl.MeterEx meter1;
    }
}
