/*
 * Hosts one LeftMeterAdv-derived gauge and keeps it at a fixed 490:640 portrait shape, centred
 * inside the control once the margins are removed. Layout is recomputed when the control resizes,
 * when either margin on the inner meter changes, and once at the end of construction. Callers set
 * the range, format and unit through Init, and feed readings as strings through SetValue, which
 * falls back to the minimum on unparsable text.
 */
using System;
using System.Drawing;
using CommonLib.MaxMeters2;
namespace MyApp.BaseForm.Controls
{
    public class AdvGaugeControl : System.Windows.Forms.UserControl
    {
        /// <summary>
        /// Adds left and top margins to the meter. Every assignment raises MarginChanged, even when
        /// the value is unchanged, so the owning control can lay the meter out again.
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
            // Handlers are attached only after InitializeComponent, so the size and margins it
            // sets trigger no layout. The direct call at the end of the constructor covers that
            // first layout.
            this.Resize += (s, e) => AdjustSizeAndLocation();
            meterEx1.MarginChanged += (s, e) => AdjustSizeAndLocation();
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

            // Margins apply on both sides, so each is subtracted twice.
            int usableWidth = this.Width - meterEx1.LeftMargin * 2;
            int usableHeight = this.Height - meterEx1.TopMargin * 2;
            // With usableHeight 0 this double division gives infinity, which takes the first
            // branch and makes a zero-sized meter. When both sizes are 0 it gives NaN, which fails
            // the comparison and takes the second branch.
            double gaugeFactor = (double)usableWidth / (double)usableHeight;
            if (currentFactor < gaugeFactor)
            {
                meterEx1.Height = usableHeight;
                meterEx1.Width = (int)(currentFactor * usableHeight);
                meterEx1.Left = meterEx1.LeftMargin + (usableWidth - meterEx1.Width) / 2;
                meterEx1.Top = meterEx1.TopMargin;
            }
            else
            {
                meterEx1.Width = usableWidth;
                meterEx1.Height = (int)(usableWidth / currentFactor);
                meterEx1.Left = meterEx1.LeftMargin;
                meterEx1.Top = meterEx1.TopMargin + (usableHeight - meterEx1.Height) / 2;
            }
        }
        public void Init(float min, float max, string format_string, string unit)
        {
            // The setters keep Min at or below Max, so Min is first set no higher than the current
            // Max, and again once Max is in place.
            meterEx1.Min = Math.Min(min, meterEx1.Max);
            meterEx1.Max = max;
            meterEx1.Min = min;
            meterEx1.FormatString = format_string;
            meterEx1.Unit = unit;
            meterEx1.Value = min;
        }
        public void Init()
        {
            meterEx1.Min = 0;
            meterEx1.Max = 100;
            // Composite format with one decimal, so 72.345 shows as 72.3.
            meterEx1.FormatString = "{0:###.0}";
            meterEx1.Unit = "";
            meterEx1.Value = 0;
        }
        public void SetValue(string v)
        {
            float data;
            // Parsing follows the current culture. Null, empty or unparsable text shows the
            // current Min instead, so "abc" with Min 0 reads 0.
            if (!float.TryParse(v, out data))
            {
                data = meterEx1.Min;
            }
            meterEx1.Value = data;
        }

        public void SetMinValue()
        {
            meterEx1.Value = meterEx1.Min;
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
            this.meterEx1 = new AdvGaugeControl.MeterEx();
            this.SuspendLayout();
            // 
            // meterEx1
            // 
            this.meterEx1.BackColor = System.Drawing.Color.HotPink;
            this.meterEx1.EnableBackColorChanges = false;
            this.meterEx1.EnableMaxValueArrow = false;
            this.meterEx1.Font = new System.Drawing.Font("Tahoma", 20F);
            this.meterEx1.HiThValue = 15F;
            this.meterEx1.LeftMargin = 2;
            this.meterEx1.Location = new System.Drawing.Point(2, 2);
            this.meterEx1.LoThValue = 5F;
            this.meterEx1.GaugeMargin = new CommonLib.PaddingF(7F);
            this.meterEx1.Max = 100F;
            this.meterEx1.MaxValue = 0F;
            this.meterEx1.MaxValueArrowColor = System.Drawing.Color.Red;
            this.meterEx1.MaxValueReturnDelay = 30;
            this.meterEx1.Min = 0F;
            this.meterEx1.Name = "meterEx1";
            this.meterEx1.OverThBackColor = System.Drawing.Color.Red;
            this.meterEx1.Size = new System.Drawing.Size(300, 300);
            this.meterEx1.StartAngle = 225;
            this.meterEx1.StopAngle = 315;
            this.meterEx1.TabIndex = 0;
            this.meterEx1.TopMargin = 2;
            this.meterEx1.UnderThBackColor = System.Drawing.Color.Red;
            this.meterEx1.Unit = "°F";
            this.meterEx1.Value = 0F;
            this.meterEx1.ValueColor = System.Drawing.Color.Black;
            this.meterEx1.ValueFormat = null;
            // 
            // AdvGaugeControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.meterEx1);
            this.Name = "FourCylDashBord";
            this.Size = new System.Drawing.Size(320, 300);
            this.ResumeLayout(false);

        }

        #endregion

        /// <summary>
        /// Created in InitializeComponent. The constructor relies on it existing before the margin
        /// handler is attached.
        /// </summary>
        internal AdvGaugeControl.MeterEx meterEx1;
    }
}
