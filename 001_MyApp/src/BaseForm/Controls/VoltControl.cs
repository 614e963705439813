/*
 * Hosts a VoltMeter-derived gauge and keeps it at a fixed 640:490 landscape shape, centred in the
 * control once the meter's margins are removed. Layout reruns from OnSizeChanged and from the
 * meter's MarginChanged event. Setting Size inside InitializeComponent already triggers the first
 * layout. Init, SetValue and SetMinValue mirror the gauge control's methods, without a format
 * string.
 */
using System;
using System.Drawing;
using CommonLib.MaxMeters2;
namespace MyApp.BaseForm.Controls
{
    public class VoltControl : System.Windows.Forms.UserControl
    {
        /// <summary>
        /// Same margin wrapper as the gauge control's meter. The designer never sets these margins
        /// here, so they stay 0 unless a caller assigns them.
        /// </summary>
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
            this.meterEx1.MarginChanged += meterEx1_MarginChanged;
        }
        void meterEx1_MarginChanged(object sender, EventArgs e)
        {
            AdjustSizeAndLocation();
        }
        private void VoltControl_Load(object sender, EventArgs e)
        {
        }
        private void AdjustSizeAndLocation()
        {
            // Width over height of the target shape. At the designer size 423x318 with zero
            // margins, 423/318 ≈ 1.330 exceeds ≈ 1.306. So the height is 318, the width is
            // (int)415.35 = 415, and Left is (423-415)/2 = 4.
            double currentFactor = (double)640 / (double)490;

            int usableWidth = this.Width - meterEx1.LeftMargin * 2;
            int usableHeight = this.Height - meterEx1.TopMargin * 2;
            double gaugeFactor = (double)usableWidth / (double)usableHeight;
            // A usable area wider than the target ratio is limited by its height. Otherwise the
            // width limits it and the meter is centred vertically.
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
        public void Init(float min, float max, string unit)
        {
            meterEx1.Min = min;
            meterEx1.Max = max;
            meterEx1.Unit = unit;
            // Shows the minimum until the first reading arrives.
            meterEx1.Value = min;
        }
        public void Init()
        {
            meterEx1.Min = 0;
            meterEx1.Max = 100;
            meterEx1.Unit = "";
            meterEx1.Value = 0;
        }
        public void SetValue(string v)
        {
            float data;
            if (!float.TryParse(v, out data))
            {
                // Null, empty or unparsable text, read in the current culture, falls back to the
                // current Min.
                data = meterEx1.Min;
            }
            meterEx1.Value = data;
        }

        public void SetMinValue()
        {
            meterEx1.Value = meterEx1.Min;
        }
        protected override void OnSizeChanged(EventArgs e)
        {
            // Layout runs before base so SizeChanged subscribers see the meter already placed.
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
            this.meterEx1 = new VoltControl.MeterEx();
            this.SuspendLayout();
            // 
            // meterEx1
            // 
            this.meterEx1.ArrowAngleSpan = 5;
            this.meterEx1.BackColor = System.Drawing.Color.Transparent;
            this.meterEx1.OverThBackColor = System.Drawing.Color.Red;
            this.meterEx1.BorderWidth = 2;
            this.meterEx1.EnableBackColorChanges = false;
            this.meterEx1.Font = new System.Drawing.Font("Tahoma", 20F);
            this.meterEx1.ForeColor = System.Drawing.Color.Crimson;
            this.meterEx1.ValueFormat = null;
            this.meterEx1.Location = new System.Drawing.Point(263, 57);
            this.meterEx1.Max = 16F;
            this.meterEx1.Min = 8F;
            this.meterEx1.Name = "meterEx1";
            this.meterEx1.Size = new System.Drawing.Size(400, 300);
            this.meterEx1.StartAngle = 45;
            this.meterEx1.StopAngle = 314;
            this.meterEx1.MaxValue = 0F;
            this.meterEx1.EnableMaxValueArrow = false;
            this.meterEx1.MaxValueArrowColor = System.Drawing.Color.Red;
            this.meterEx1.TabIndex = 0;
            this.meterEx1.ValueColor = System.Drawing.Color.Black;
            this.meterEx1.Unit = "V";
            this.meterEx1.HiThValue = 0F;
            this.meterEx1.Value = 0F;
            // 
            // VoltControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.meterEx1);
            this.Name = "Volt";
            this.Size = new System.Drawing.Size(423, 318);
            this.Load += new System.EventHandler(this.VoltControl_Load);
            this.ResumeLayout(false);

        }

        #endregion

        internal VoltControl.MeterEx meterEx1;

    }
}
