/*
 * Holds the state of a dial-style meter as an abstract Windows Forms control: its range, current
 * value, a decaying peak marker, thresholds, colors, angles, bar layout and texts. Each property
 * setter stores its field and calls Invalidate to request a repaint; no drawing is done here, and
 * the protected fields expose the state to subclasses. Setting Value clamps it into [Min, Max],
 * may raise the peak and restart its hold countdown, and then fires ValueChanged. A
 * System.Timers.Timer started in the constructor ticks every 10 ms on a thread-pool thread. It
 * first counts the hold down, then lowers the peak toward the current value. Dispose stops and
 * releases that timer.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Timers;
using System.Threading;

namespace CommonLib.MaxMeters2
{
    /// <summary>
    /// Abstract, so it is only used through a subclass. The designer attributes make Value the
    /// default property in the property grid and ValueChanged the default event when the control is
    /// double-clicked.
    /// </summary>
    [DefaultProperty("Value")]
    [DefaultEvent("ValueChanged")]
    [Description("Base class for meters")]
    [ToolboxBitmap(typeof(BaseMeter), "CommonLib.Resources.max_meters_icon")]
    public abstract class BaseMeter : System.Windows.Forms.Control
    {
        #region METER VARS

        /// <summary>
        /// Created in the constructor and started by InitializeComponent. It has no
        /// SynchronizingObject, so Elapsed runs on a pool thread, not the UI thread, and touches
        /// _value and _max_value at the same time as the UI-thread setters do.
        /// </summary>
        private System.Timers.Timer UpdateTimer;

        protected const int _default_inner_shadow_width = 1;
        protected const int _default_outer_shadow_width = 0;

        #region BAR

        protected const int _default_bar_width = 3;
        protected Color _bar_color = Color.Black;
        #endregion

        protected const int _default_max = 100;
        protected const int _default_min = 0;

        protected Color _value_color = Color.Gray;
        protected Color _bar_numbers_color = Color.Gray;

        #region BACK

        /// <summary>
        /// Only stored and invalidated here. Together with the two threshold colors and
        /// HiThValue/LoThValue it forms the state a subclass can use to pick a background.
        /// </summary>
        protected bool _enable_back_color_changes = false;

        protected Color _back_color = Color.Gainsboro;
        protected Color _over_th_back_color = Color.Red;
        protected Color _under_th_back_color = Color.Red;

        #endregion BACK

        protected const int _max_default = 100;
        protected const int _min_default = 0;

        #region LOW AND HIGH TH

        protected float _hi_th_value = _default_num_bars;
        protected float _lo_th_value = 0;

        #endregion LOW AND HIGH TH

        #region ARROW

        protected Color _max_value_arrow_color = Color.Red;
        protected Color _arrow_color = Color.DarkRed;

        #endregion ARROW

        #region LAYOUT

        protected float _max = _default_num_bars;
        protected float _min = 0;

        protected const int _default_num_bars = 11;
        protected int _num_bars = _default_num_bars;

        protected const int _default_num_sub_bars = 4;
        protected int _num_sub_bars = _default_num_sub_bars;

        protected bool _enable_max_value_arrow = true;

        protected const int _default_max_value_return_dealy = 100; // in millis
        protected int _max_value_return_dealy = _default_max_value_return_dealy; // in millis
        /// <summary>
        /// Hold countdown for the peak marker, counted in timer ticks, not milliseconds. The Value
        /// setter reloads it from _max_value_return_dealy whenever a new peak is set.
        /// UpdateTimer_Elapsed decrements it once per 10 ms tick while it is above 2.
        /// </summary>
        private int adelay = 0;

        protected const int _start_angle_default = 150;
        protected int _start_angle = _start_angle_default;
        protected const int _stop_angle_default = 30;
        protected int _stop_angle = _stop_angle_default;

        #endregion LAYOUT

        #region HISTORY

        /// <summary>
        /// Current peak position. It is raised synchronously by the Value setter and lowered
        /// asynchronously by the timer, and it is never left below _value by either path.
        /// </summary>
        protected float _max_value = 0;

        #endregion HISTORY

        #region VALUE

        /// <summary>
        /// Keeps the value exactly as it was passed to Value, before clamping, so it can lie
        /// outside [Min, Max]. The clamped copy lives in _value.
        /// </summary>
        protected float _real_value = 0;
        protected float _value = 0;

        #endregion VALUE

        #region BORDER

        protected const int _default_decimals = 2;
        protected int _decimals = _default_decimals;

        protected const int _default_border_width = 2;
        protected int _border_width = _default_border_width;

        #endregion BORDER

        #region ARC

        protected const int _default_arrow_angle_span = 10;
        protected int _arrow_angle_span = _default_arrow_angle_span;

        protected const float _default_divider_arrow_base = 1.4f;
        protected float _divider_arrow_base = _default_divider_arrow_base;

        #endregion ARC

        #region DESIGN

        protected const int _default_bar_height = 5;
        protected int _bar_height = _default_bar_height;

        protected const int _default_bar_outer_margin = 2;
        protected int _bar_outer_margin = _default_bar_outer_margin;

        protected const int _default_bar_inner_margin = 5;
        protected int _bar_inner_margin = _default_bar_inner_margin;

        #endregion DESIGN

        #region TEXTS

        private const string _description_default = "";
        private string _description = _description_default;

        protected const string _unit_default = "";
        protected string _unit = _unit_default;

        private const string _value_format_default = "0.00";
        private string _value_format = _value_format_default;

        #endregion TEXT

        #endregion METER VARS

        #region METER PROPERTIES

        #region APPEARANCE

        #region VALUE APPEARANCE

        /// <summary>
        /// Like every appearance and layout setter below, it only stores the field and calls
        /// Invalidate. Nothing is redrawn until the control's next paint, and no change event other
        /// than ValueChanged exists.
        /// </summary>
        [Browsable(true)]
        [Category("Layout")]
        [DefaultValue(typeof(Color), "Gray")]
        public Color ValueColor
        {
            get
            {
                return this._value_color;
            }
            set
            {
                this._value_color = value;
                this.Invalidate();
            }
        }

        [Browsable(true)]
        [Category("Layout")]
        [DefaultValue(typeof(Color), "Gray")]
        public Color BarNumbersColor
        {
            get
            {
                return this._bar_numbers_color;
            }
            set
            {
                this._bar_numbers_color = value;
                this.Invalidate();
            }
        }

        #endregion VALUE APPEARANCE

        #region BACK APPEARANCE

        [Browsable(true)]
        [Category("Appearance")]
        public bool EnableBackColorChanges
        {
            get
            {
                return this._enable_back_color_changes;
            }
            set
            {
                this._enable_back_color_changes = value;
                this.Invalidate();
            }
        }

        /// <summary>
        /// Declared with new, so it hides Control.BackColor instead of overriding it. Setting it
        /// through a BaseMeter-typed reference changes only _back_color. Code that holds the
        /// control as a plain Control, or reads base.BackColor, still sees the Windows Forms back
        /// color.
        /// </summary>
        [Browsable(true)]
        [Category("Appearance")]
        [DefaultValue(typeof(Color), "Peru")]
        public new Color BackColor
        {
            get
            {
                return this._back_color;
            }
            set
            {
                this._back_color = value;
                this.Invalidate();
            }
        }

        [Browsable(true)]
        [Category("Appearance")]
        [DefaultValue(typeof(Color), "Peru")]
        public Color OverThBackColor
        {
            get
            {
                return this._over_th_back_color;
            }
            set
            {
                this._over_th_back_color = value;
                this.Invalidate();
            }
        }

        [Browsable(true)]
        [Category("Appearance")]
        [DefaultValue(typeof(Color), "Peru")]
        public Color UnderThBackColor
        {
            get
            {
                return this._under_th_back_color;
            }
            set
            {
                this._under_th_back_color = value;
                this.Invalidate();
            }
        }

        /// <summary>
        /// No clamping and no ordering check against LoThValue or the range. Any float is stored as
        /// given.
        /// </summary>
        public float HiThValue
        {
            get
            {
                return this._hi_th_value;
            }
            set
            {
                this._hi_th_value = value;
                this.Invalidate();
            }
        }

        public float LoThValue
        {
            get
            {
                return this._lo_th_value;
            }
            set
            {
                this._lo_th_value = value;
                this.Invalidate();
            }
        }

        #endregion BACK APPEARANCE

        #region ARROW APPEARANCE

        public Color MaxValueArrowColor
        {
            get
            {
                return this._max_value_arrow_color;
            }
            set
            {
                this._max_value_arrow_color = value;
                this.Invalidate();
            }
        }

        [Browsable(true)]
        [Category("Appearance")]
        [DefaultValue(typeof(Color), "DarkRed")]
        [Localizable(true)]
        public Color ArrowColor
        {
            get
            {
                return this._arrow_color;
            }
            set
            {
                this._arrow_color = value;
                this.Invalidate();
            }
        }

        #endregion ARROW APPEARANCE

        #endregion APPEARANCE

        #region VALUES

        [Browsable(true)]
        [Description("Gets or sets the max value.")]
        [Category("Layout")]
        [DefaultValue(_max_default)]
        public float Max
        {
            get
            {
                return this._max;
            }
            set
            {
                this._max = value;
                this.Invalidate();
            }
        }

        [Browsable(true)]
        [Description("Gets or sets the min value.")]
        [Category("Layout")]
        [DefaultValue(_min_default)]
        public float Min
        {
            get
            {
                return this._min;
            }
            set
            {
                this._min = value;
                this.Invalidate();
            }
        }

        [Browsable(true)]
        [Description("Numero di barre grandi da far vedere fra min e max.")]
        [Category("Layout")]
        [DefaultValue(_default_num_bars)]
        public int NumBars
        {
            get
            {
                return this._num_bars;
            }
            set
            {
                this._num_bars = value;
                this.Invalidate();
            }
        }

        [Browsable(true)]
        [Description("Numero di sotto barre da far vedere fra 2 barre grandi.")]
        [Category("Layout")]
        [DefaultValue(_default_num_sub_bars)]
        public int NumSubBars
        {
            get
            {
                return this._num_sub_bars;
            }
            set
            {
                this._num_sub_bars = value;
                this.Invalidate();
            }
        }

        [Browsable(true)]
        [Description("Gets or sets a value indicating whether to store the max value.")]
        [Category("Layout")]
        [DefaultValue(true)]
        public bool EnableMaxValueArrow
        {
            get
            {
                return this._enable_max_value_arrow;
            }
            set
            {
                this._enable_max_value_arrow = value;
                this.Invalidate();
            }
        }

        /// <summary>
        /// The stored number becomes the hold countdown in 10 ms timer ticks, so the default of 100
        /// holds the peak for about one second. A new value only takes effect at the next peak set
        /// through Value, not on a hold already running.
        /// </summary>
        [Browsable(true)]
        [Category("Layout")]
        [DefaultValue(true)]
        public int MaxValueReturnDelay
        {
            get
            {
                return this._max_value_return_dealy;
            }
            set
            {
                this._max_value_return_dealy = value;
                this.Invalidate();
            }
        }

        [Browsable(true)]
        [Description("Gets or sets the layout start (degrees).")]
        [Category("Layout")]
        [DefaultValue(_start_angle_default)]
        public int StartAngle
        {
            get
            {
                return this._start_angle;
            }
            // Values above 150 are cut down to 150. Smaller values, including negative ones, are
            // stored unchanged.
            set
            {
                if (value > _start_angle_default)
                    value = _start_angle_default;

                this._start_angle = value;
                this.Invalidate();
            }
        }

        [Browsable(true)]
        [Description("Gets or sets the layout stop (degrees).")]
        [Category("Layout")]
        [DefaultValue(_stop_angle_default)]
        public int StopAngle
        {
            get
            {
                return this._stop_angle;
            }
            set
            {
                if (value > _start_angle_default)
                    value = _start_angle_default;

                this._stop_angle = value;
                this.Invalidate();
            }
        }

        [Browsable(true)]
        [Description("Gets or sets the stored max.")]
        [Category("Layout")]
        [DefaultValue(0)]
        public float MaxValue
        {
            get
            {
                return this._max_value;
            }
            // The steps run in this order: clamp into [Min, Max], then raise to the current Value.
            // The peak therefore never sits below the needle. Example with Min 0, Max 11 and Value
            // 5: setting 3 stores 5, setting 20 stores 11, and setting 8 stores 8. The hold
            // countdown is not reset here, so the timer may start lowering it on its next tick.
            set
            {
                if (value < _min)
                    value = _min;
                else if (value > _max)
                    value = _max;

                if (value < Value)
                    value = Value;

                this._max_value = value;
                this.Invalidate();
            }
        }

        [Browsable(true)]
        [Description("Gets or sets the value.")]
        [Category("Layout")]
        [DefaultValue(0)]
        public float Value
        {
            get
            {
                return this._value;
            }
            // Runs even when the new value equals the old one, so ValueChanged fires on every
            // assignment. Example with Min 0, Max 11, the arrow enabled and the peak at 4: setting
            // 15 stores 15 in _real_value and 11 in _value. Because 11 is above 4, the peak jumps
            // to 11 and the hold countdown restarts at 100.
            set
            {
                this._real_value = value;

                if (value < _min)
                    value = _min;
                else if (value > _max)
                    value = _max;

                this._value = value;
                // The comparison uses the clamped value, so the peak can never exceed Max through
                // this path. With the arrow disabled the peak is not raised here. The timer still
                // pulls it down to the current value whenever it is above.
                if (value > _max_value && this._enable_max_value_arrow)
                {
                    this.adelay = _max_value_return_dealy;
                    _max_value = value;
                }

                // Raised on the thread that set Value, before Invalidate, so handlers can read the
                // updated Value and MaxValue.
                if (this.ValueChanged != null)
                    this.ValueChanged(this, new EventArgs());

                this.Invalidate();
            }
        }

        /// <summary>
        /// Hidden from the property grid; get and set simply pass through to Control.Text.
        /// </summary>
        [Browsable(false)]
        public override string Text
        {
            get
            {
                return base.Text;
            }
            set
            {
                base.Text = value;
            }
        }

        [Browsable(true)]
        [Description("Gets or sets the decimals.")]
        [Category("Appearance")]
        [DefaultValue(_default_decimals)]
        public int Decimals
        {
            get
            {
                return this._decimals;
            }
            set
            {
                this._decimals = value;
                this.Invalidate();
            }
        }

        #endregion VALUES

        #region DESIGN

        [Browsable(true)]
        [Category("Appearance")]
        [DefaultValue(_default_border_width)]
        public int BorderWidth
        {
            get
            {
                return this._border_width;
            }
            // Values under 2 fall back to 2, and values over 10 also fall back to the default of 2
            // rather than being capped at 10.
            set
            {
                if (value < _default_border_width)
                    value = _default_border_width;
                else if (value > _default_border_width * 5)
                    value = _default_border_width;

                this._border_width = value;
                this.Invalidate();
            }
        }

        [Browsable(true)]
        [Category("Appearance")]
        [DefaultValue(_default_arrow_angle_span)]
        public int ArrowAngleSpan
        {
            get
            {
                return this._arrow_angle_span;
            }
            // Integer division makes the lower bound 10 / 5 = 2. A value under 2 or over 30 resets
            // to the default of 10; for example, 1 becomes 10, 25 stays 25 and 40 becomes 10.
            set
            {
                if (value < _default_arrow_angle_span / 5)
                    value = _default_arrow_angle_span;
                else if (value > _default_arrow_angle_span * 3)
                    value = _default_arrow_angle_span;

                this._arrow_angle_span = value;
                this.Invalidate();
            }
        }

        [Browsable(true)]
        [Category("Appearance")]
        [DefaultValue(_default_divider_arrow_base)]
        public float DividerArrowBase
        {
            get
            {
                return this._divider_arrow_base;
            }
            // Stored without any range check.
            set
            {
                this._divider_arrow_base = value;
                this.Invalidate();
            }
        }

        [Browsable(true)]
        [Category("Appearance")]
        [DefaultValue(_default_bar_height)]
        public int BarHeight
        {
            get
            {
                return this._bar_height;
            }
            set
            {
                if (value < _default_border_width)
                    value = _default_bar_height;
                else if (value > _start_angle_default)
                    value = _default_bar_height;

                this._bar_height = value;
                this.Invalidate();
            }
        }

        [Browsable(true)]
        [Category("Appearance")]
        [DefaultValue(_default_bar_outer_margin)]
        public int BarOuterMargin
        {
            get
            {
                return this._bar_outer_margin;
            }
            set
            {
                if (value < _default_border_width)
                    value = _default_bar_outer_margin;
                else if (value > _start_angle_default)
                    value = _default_bar_outer_margin;

                this._bar_outer_margin = value;
                this.Invalidate();
            }
        }

        [Browsable(true)]
        [Category("Appearance")]
        [DefaultValue(_default_bar_inner_margin)]
        public int BarInnerMargin
        {
            get
            {
                return this._bar_inner_margin;
            }
            set
            {
                if (value < _default_border_width)
                    value = _default_bar_inner_margin;
                else if (value > _start_angle_default)
                    value = _default_bar_inner_margin;

                this._bar_inner_margin = value;
                this.Invalidate();
            }
        }

        #endregion DESIGN

        #region TEXT

        [Browsable(true)]
        [Description("Gets or sets the description.")]
        [Category("Layout")]
        [DefaultValue(_description_default)]
        [Localizable(true)]
        public string Description
        {
            get
            {
                return this._description;
            }
            set
            {
                this._description = value;
                this.Invalidate();
            }
        }

        [Browsable(true)]
        [Category("Layout")]
        [DefaultValue(_unit_default)]
        [Localizable(true)]
        public string Unit
        {
            get
            {
                return this._unit;
            }
            set
            {
                this._unit = value;
                this.Invalidate();
            }
        }

        [Browsable(true)]
        [Category("Layout")]
        [DefaultValue(_value_format_default)]
        [Localizable(true)]
        public string ValueFormat
        {
            get
            {
                return this._value_format;
            }
            set
            {
                this._value_format = value;
                this.Invalidate();
            }
        }

        #endregion TEXT

        #region CUSTOM EVENTS

        [Browsable(true)]
        [EditorBrowsable(EditorBrowsableState.Always)]
        [Category("Property Changed")]
        public event EventHandler ValueChanged;

        #endregion CUSTOM EVENTS

        #endregion METER PROPERTIES

        /// <summary>
        /// The base constructor runs before the body of any subclass constructor. The timer is
        /// already started when this returns, so ticks can arrive before a subclass finishes
        /// initializing its own fields.
        /// </summary>
        protected BaseMeter()
        {
            this.UpdateTimer = new System.Timers.Timer();

            InitializeComponent();
        }

        /// <summary>
        /// Subscribes the handler before calling Start so that no tick is missed. AutoReset true
        /// makes the 10 ms interval repeat until Dispose stops it.
        /// </summary>
        private void InitializeComponent()
        {
            this.Name = "BaseMeter";

            //
            // UpdateTimer
            //

            UpdateTimer.Elapsed += new ElapsedEventHandler(UpdateTimer_Elapsed);
            UpdateTimer.Interval = 10;
            UpdateTimer.AutoReset = true;
            UpdateTimer.Start();
        }

        /// <summary>
        /// The timer is released only on an explicit Dispose. Stopping first and then unhooking
        /// means no new tick can enter UpdateTimer_Elapsed after this point. The removal works
        /// because a new delegate for the same target and method compares equal to the one that was
        /// added.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                UpdateTimer.Stop();
                UpdateTimer.Elapsed -= new ElapsedEventHandler(UpdateTimer_Elapsed);
                UpdateTimer.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Runs every 10 ms on a timer thread and drives the peak marker. While adelay is above 2
        /// it only counts down, so the peak is held for about (delay - 2) ticks. With the default
        /// delay of 100 that is 98 ticks, roughly 0.98 s. After that the peak falls by (Max - Min) /
        /// 11 per tick until it meets the current value. With Min = 0 and Max = 11 it falls 1 unit per
        /// tick; with Max = 100 it falls about 9.09 per tick.
        /// </summary>
        private void UpdateTimer_Elapsed(object sender, EventArgs e)
        {
            if (adelay > _default_border_width)
                adelay--;
            else
            {
                try
                {
                    // Once the hold has run out, a peak above the needle steps down. Example with
                    // Min 0, Max 11 and Value 3: a peak of 7 goes to 6, then 5, then 4, then 3,
                    // and then stays pinned to the value.
                    if (this._max_value > this._value)
                    {
                        this._max_value -= (this._max - this._min) / _default_num_bars;
                        // Stops the downward step from overshooting when the last decrement would
                        // pass the needle. Example with Max 100, Min 0 and Value 50: a peak of 52
                        // minus about 9.09 gives about 42.9, which is then raised back to 50.
                        if (this._max_value < this._value)
                            this._max_value = this._value;
                    }
                    else
                        this._max_value = this._value;
                    
                    // Runs on every tick after the hold expires, even when the peak already equals
                    // the value, so the control keeps requesting a repaint every 10 ms. Any
                    // exception thrown in this block, including one from Invalidate, is swallowed
                    // by the empty catch, and the timer keeps running.
                    Invalidate();
                }
                catch (Exception)
                {
                }
            }
        }
    }
}
