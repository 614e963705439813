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
            this.Resize += (s, e) => AdjustSizeAndLocation();
            uk.MarginChanged += (s, e) => AdjustSizeAndLocation();
            AdjustSizeAndLocation();
        }

        /// <summary>
        /// Fits the gauge to the largest 490:640 box inside the client area minus the margins. For
        /// example, at 320x300 with margins of 2, the usable area is 316x296 (ratio about 1.07).
        /// That is wider than 0.766, so the height is 296, the width is (int)(0.766*296)=226, and
        /// Left is 47.
        /// </summary>
        private void AdjustSizeAndLocation()
        {
            double currentFactor = (double)490 / (double)640;

            int usableWidth = this.Width - uk.LeftMargin * 2;
            int usableHeight = this.Height - uk.TopMargin * 2;
            // A usable height of zero makes this ratio infinite rather than throwing, so the
            // height-bound branch is taken.
            double gaugeFactor = (double)usableWidth / (double)usableHeight;
            if (currentFactor < gaugeFactor)
            {
                uk.Height = usableHeight;
                uk.Width = (int)(currentFactor * usableHeight);
                uk.Left = uk.LeftMargin + (usableWidth - uk.Width) / 2;
                uk.Top = uk.TopMargin;
            }
            else
            {
                uk.Width = usableWidth;
                uk.Height = (int)(usableWidth / currentFactor);
                uk.Left = uk.LeftMargin;
                uk.Top = uk.TopMargin + (usableHeight - uk.Height) / 2;
            }
        }
        /// <summary>
        /// Value starts at min so the needle rests at the bottom of the new range.
        /// </summary>
        public void Init(float min, float max, string format_string, string unit)
        {
            // The setters keep Min at or below Max, so Min is first set no higher than the current
            // Max, and again once Max is in place.
            uk.Min = Math.Min(min, uk.Max);
            uk.Max = max;
            uk.Min = min;
            uk.FormatString = format_string;
            uk.Unit = unit;
            uk.Value = min;
        }
        public void Init()
        {
            uk.Min = 0;
            uk.Max = 100;
            uk.FormatString = "{0:###.0}";
            uk.Unit = "";
            uk.Value = 0;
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
                data = uk.Min;
            }
            uk.Value = data;
        }

        public void SetMinValue()
        {
            uk.Value = uk.Min;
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
            this.uk = new AdvGaugeControl.MeterEx();
            this.SuspendLayout();
            // 
            // uk
            // 
            this.uk.BackColor = System.Drawing.Color.HotPink;
            this.uk.EnableBackColorChanges = false;
            this.uk.EnableMaxValueArrow = false;
            this.uk.Font = new System.Drawing.Font("Tahoma", 20F);
            this.uk.HiThValue = 15F;
            this.uk.LeftMargin = 2;
            this.uk.Location = new System.Drawing.Point(2, 2);
            this.uk.LoThValue = 5F;
            this.uk.GaugeMargin = new CommonLib.PaddingF(7F);
            this.uk.Max = 100F;
            this.uk.MaxValue = 0F;
            this.uk.MaxValueArrowColor = System.Drawing.Color.Red;
            this.uk.MaxValueReturnDelay = 30;
            this.uk.Min = 0F;
            this.uk.Name = "uk";
            this.uk.OverThBackColor = System.Drawing.Color.Red;
            this.uk.Size = new System.Drawing.Size(300, 300);
            this.uk.StartAngle = 225;
            this.uk.StopAngle = 315;
            this.uk.TabIndex = 0;
            this.uk.TopMargin = 2;
            this.uk.UnderThBackColor = System.Drawing.Color.Red;
            this.uk.Unit = "°F";
            this.uk.Value = 0F;
            this.uk.ValueColor = System.Drawing.Color.Black;
            this.uk.ValueFormat = null;
            // 
            // AdvGaugeControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.uk);
            this.Name = "FourCylDashBord";
            this.Size = new System.Drawing.Size(320, 300);
            this.ResumeLayout(false);

        }

        #endregion

        internal AdvGaugeControl.MeterEx uk;
    }
}
