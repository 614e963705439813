/*
 * Hosts a single MeterEx gauge and keeps it at a fixed 266:133 width-to-height ratio, centred
 * inside the control's area minus the gauge's own margins. Layout runs again on a resize, on an
 * explicit AjudstSize call, and whenever either margin on the gauge is set, through its
 * MarginChanged event. The Init overloads set the range and unit and reset the needle to the
 * minimum, and SetValue turns text into a needle value.
 */
namespace MyApp.BaseForm.Controls
{
    using System.Drawing;
    using System.Windows.Forms;
    using System;

    /// <summary>
    /// Meter Control
    /// </summary>
    public class MeterControl : System.Windows.Forms.UserControl
    {
        private System.ComponentModel.IContainer components;
        internal MeterControl.MeterEx meterEx1;

        /// <summary>Size Change</summary>
        public void AjudstSize()
        {
            this.UpdateMargin();
        }

        /// <summary>構築</summary>
        public MeterControl()
        {
            this.InitializeComponent();
            // Subscribed after InitializeComponent, so margin changes made during designer setup
            // do not trigger layout.
            this.meterEx1.MarginChanged += new EventHandler<EventArgs>(this.MeterBaseEx1_MarginChanged);
        }

        /// <summary>Margin Change</summary>
        private void MeterBaseEx1_MarginChanged(object sender, EventArgs e)
        {
            this.UpdateMargin();
        }

        /// <summary>メーターコントロールのロードイベント</summary>
        private void MeterControl_Load(object sender, System.EventArgs e)
        {
        }

        /// <summary>Margin Update</summary>
        private void UpdateMargin()
        {
            int control_width = 266;
            int control_height = 133;
            // The gauge keeps a 2:1 shape whatever size the host control has.
            double control_aspectRatio = (double)control_width / control_height;
            int fit_width = this.Width - this.meterEx1.LeftMargin * 2;
            int fit_height = this.Height - this.meterEx1.TopMargin * 2;
            double current_aspectRatio = (double)fit_width / fit_height;

            // A wider area fits by height and is centred across; a taller area fits by width and
            // is centred down. Example: 400x200 with margins 10 gives a fit area of 380x180, ratio
            // 2.11 > 2, so the gauge is 360x180 at Left 20, Top 10.
            if (control_aspectRatio < current_aspectRatio)
            {
                this.meterEx1.Height = fit_height;
                this.meterEx1.Width = (int)(control_aspectRatio * fit_height);
                // The centring offset is measured inside the fit area and LeftMargin is added
                // to it.
                this.meterEx1.Left = this.meterEx1.LeftMargin + (fit_width - this.meterEx1.Width) / 2;
                this.meterEx1.Top = this.meterEx1.TopMargin;
            }
            else
            {
                this.meterEx1.Width = fit_width;
                // Example: 300x200 with zero margins gives ratio 1.5, so the gauge is 300x150 at
                // Top 25.
                this.meterEx1.Height = (int)(fit_width / control_aspectRatio);
                this.meterEx1.Left = this.meterEx1.LeftMargin;
                this.meterEx1.Top = this.meterEx1.TopMargin + (fit_height - this.meterEx1.Height) / 2;
            }
        }

        /// <summary>Initialize</summary>
        public void Init(float min, float max, string unit)
        {
            this.meterEx1.Min = min;
            this.meterEx1.Max = max;
            this.meterEx1.Unit = unit;
            // Resets the needle to the new minimum, so no value from the old range stays on the
            // gauge.
            this.meterEx1.Value = min;
        }

        /// <summary>Initizlize</summary>
        public void Init()
        {
            this.meterEx1.Min = (float)0;
            this.meterEx1.Max = 200;
            this.meterEx1.Unit = "";
            this.meterEx1.Value = (float)0;
        }

        /// <summary>SetValue</summary>
        public void SetValue(string v)
        {
            float fv;
            // Parsed with the current culture; text that cannot be parsed drops the needle to Min
            // instead of keeping the old value.
            if (float.TryParse(v, out fv) == false)
            {
                fv = this.meterEx1.Min;
            }

            this.meterEx1.Value = fv;
        }

        /// <summary>SetMinValue</summary>
        public void SetMinValue()
        {
            this.meterEx1.Value = this.meterEx1.Min;
        }

        /// <summary>
        /// Size Changed
        /// </summary>
        protected override void OnSizeChanged(System.EventArgs e)
        {
            this.UpdateMargin();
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

        private void InitializeComponent()
        {
            this.meterEx1 = new MyApp.BaseForm.Controls.MeterControl.MeterEx();
            this.SuspendLayout();
            //
            // meterExe1
            //
            this.meterEx1.BackColor = System.Drawing.Color.HotPink;
            this.meterEx1.EnableBackColorChanges = false;
            this.meterEx1.Font = new System.Drawing.Font("Microsoft Sans Serif", 20F);
            this.meterEx1.ValueFormat = null;
            this.meterEx1.Location = new System.Drawing.Point(133, 3);
            this.meterEx1.Max = 200F;
            this.meterEx1.Min = 0F;
            this.meterEx1.Name = "meterEx1";
            this.meterEx1.Size = new System.Drawing.Size(260, 260);
            this.meterEx1.StartAngle = 135;
            this.meterEx1.StopAngle = 45;
            this.meterEx1.MaxValue = 0F;
            this.meterEx1.EnableMaxValueArrow = false;
            this.meterEx1.MaxValueArrowColor = System.Drawing.Color.Red;
            this.meterEx1.TabIndex = 0;
            this.meterEx1.ValueColor = System.Drawing.Color.Black;
            this.meterEx1.Unit = "N";
            this.meterEx1.HiThValue = 250F;
            this.meterEx1.Value = 0F;
            //
            // MeterControl
            //
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.meterEx1);
            this.Name = "MeterControl";
            this.Size = new System.Drawing.Size(280, 266);
            this.Load += new System.EventHandler(this.MeterControl_Load);
            this.ResumeLayout(false);
        }

        /// <summary>Meter Ex Class</summary>
        public class MeterEx : CommonLib.MaxMeters2.LeftMeter
        {
            /// <summary>Margin Changed Event</summary>
            public event EventHandler<EventArgs> MarginChanged;

            /// <summary>Left Margin</summary>
            public int LeftMargin
            {
                get { return this.mLeftMargin; }
                set
                {
                    this.mLeftMargin = value;
                    // The event is raised on every set, even when the value does not change, so
                    // each set forces a layout of the host.
                    MarginChanged?.Invoke(this, new EventArgs());
                }
            }

            /// <summary>Top Margin</summary>
            public int TopMargin
            {
                get { return this.mTopMargin; }
                set
                {
                    this.mTopMargin = value;
                    MarginChanged?.Invoke(this, new EventArgs());
                }
            }

            private int mLeftMargin;
            private int mTopMargin;
        }
    }
}
