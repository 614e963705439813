using System;

using System.Windows.Forms;
using System.ComponentModel;
using System.Drawing;

using System.Timers;

namespace CommonLib.MaxMeters2
{
	#region class Progress

	/**************************************/
	/**************************************/
	/**************************************/
	/// <summary>
	/// This is the base class of progress bar
	/// </summary>
	[ToolboxBitmap(typeof(BaseMeterAdv), "CommonLib.Resources.max_meters_icon")]
	[DefaultProperty("Value")]
	[DefaultEvent("ValueChanged")]
	[Description("Base class for meters")]
	public abstract class BaseMeterAdv : Control
	{
		#region Constants

		/// <summary>
		/// System.Timers.Timer object
		/// </summary>
		private System.Timers.Timer m_tmr = new System.Timers.Timer();
		/// <summary>
		/// The default inner shadow width.
		/// </summary>
		protected const int _default_inner_shadow_width = 1;
		/// <summary>
		/// The default outer shadow width.
		/// </summary>
		protected const int _default_outer_shadow_width = 0;
		/// <summary>
		/// The default bar width.
		/// </summary>
		protected const int _default_bar_width = 3;
		/// <summary>
		/// The bar color.
		/// </summary>
		protected Color _bar_color = Color.Black;

		/// <summary>
		/// The max default.
		/// </summary>
		protected const int _default_max = 100;
		/// <summary>
		/// The min default.
		/// </summary>
		protected const int _default_min = 0;

		#endregion

		#region Protected Members

		/////////////////////  DELAY RETURN OF INDICATOR ///////////////////////////////////////////////////////
		///////////////////////////////////////////////////////////////////////////////////////////////////////

		private int m_delay_return = 0;
		/**
		L'utilizzatore può decidere se abilitare la visualizzazione sul bottom, in tal caso di devono decidere
		posizione, colori e font per il valore, unità, separatore e colore-font dell'unità
		**/
		#region Bottom Values specific properties

		/// <value>
		/// Determina se il bottom diplay value è presente o meno
		/// </value>
		private bool m_bottom_value_visible = false;
        public bool BottomValueVisible
        {
            get
            {
                return m_bottom_value_visible;
            }
            set
            {
                m_bottom_value_visible = value;
            }
        }

		/// <value>
		/// Bottom value height dal border del control
		/// </value>
		private double m_bottom_value_height = 20;
        public double BottomValueHeight
        {
            get
            {
                return m_bottom_value_height;
            }
            set
            {
                m_bottom_value_height = value;
            }
        }

		/// <value>
		/// Bottom value margin da right del control
		/// </value>
		private double m_bottom_value_right_margin = 25;
        public double BottomValueRightMargin
        {
            get
            {
                return m_bottom_value_right_margin;
            }
            set
            {
                m_bottom_value_right_margin = value;
            }
        }

		/// <value>
		/// Bottom value back color
		/// </value>
		private Color m_bottom_value_back_color = Color.Transparent;
        public Color BottomValueBackColor
        {
            get
            {
                return m_bottom_value_back_color;
            }
            set
            {
                m_bottom_value_back_color = value;
            }
        }

		/// <value>
		/// Bottom color per il value
		/// </value>
		private Color m_bottom_value_color = Color.Black;
        public Color BottomValueColor
        {
            get
            {
                return m_bottom_value_color;
            }
            set
            {
                m_bottom_value_color = value;
            }
        }
		
		/// <value>
		/// Bottom font per il value
		/// </value>
		private Font m_bottom_value_font = new System.Drawing.Font("Consolas", 12F, System.Drawing.FontStyle.Bold);
        public Font BottomValueFont
        {
            get
            {
                return m_bottom_value_font;
            }
            set
            {
                m_bottom_value_font = value;
            }
        }
		
		/// <value>
		/// Bottom separator height, dal margine o border del control
		/// </value>
		private double m_bottom_value_separator_height = 10;
        public double BottomValueSeparatorHeight
        {
            get
            {
                return m_bottom_value_separator_height;
            }
            set
            {
                m_bottom_value_separator_height = value;
            }
        }

		/// <summary>
		/// bottom separator color
		/// </summary>
		private Color m_bottom_value_separator_color = Color.Transparent;
        public Color BottomValueSeparatorColor
        {
            get
            {
                return m_bottom_value_separator_color;
            }
            set
            {
                m_bottom_value_separator_color = value;
            }
        }

        #endregion

		#region Arrow specific properties

		private double m_arrow_needle_begin_base_width = 10.0;
        public double ArrowNeedleBeginBaseWidth
        {
            get
            {
                return m_arrow_needle_begin_base_width;
            }
            set
            {
                m_arrow_needle_begin_base_width = value;
            }
        }

		private double m_arrow_needle_end_base_width = 2.0;
        public double ArrowNeedleEndBaseWidth
        {
            get
            {
                return m_arrow_needle_end_base_width;
            }
            set
            {
                m_arrow_needle_end_base_width = value;
            }
        }

		private double m_arrow_needle_begin_to_center_distance = 0.0;
        public double ArrowNeedleBeginToCenterDistance
        {
            get
            {
                return m_arrow_needle_begin_to_center_distance;
            }
            set
            {
                m_arrow_needle_begin_to_center_distance = value;
            }
        }

		private double m_arrow_needle_end_to_border_distance = 0.0;
        public double ArrowNeedleEndToBorderDistance
        {
            get
            {
                return m_arrow_needle_end_to_border_distance;
            }
            set
            {
                m_arrow_needle_end_to_border_distance = value;
            }
        }

		private double m_arrow_needle_border_size = 0.0;
        public double ArrowNeedleBorderSize
        {
            get
            {
                return m_arrow_needle_border_size;
            }
            set
            {
                m_arrow_needle_border_size = value;
            }
        }

		private double m_arrow_center_dot_radius = 5.0;
        public double ArrowCenterDotRadius
        {
            get
            {
                return m_arrow_center_dot_radius;
            }
            set
            {
                m_arrow_center_dot_radius = value;
            }
        }

		private double m_arrow_center_dot_border_size = 0.0;
        public double ArrowCenterDotBorderSize
        {
            get
            {
                return m_arrow_center_dot_border_size;
            }
            set
            {
                m_arrow_center_dot_border_size = value;
            }
        }

		private Color m_arrow_needle_color = Color.Black;
        public Color ArrowNeedleColor
        {
            get
            {
                return m_arrow_needle_color;
            }
            set
            {
                m_arrow_needle_color = value;
            }
        }

		private Color m_arrow_needle_border_color = Color.Black;
        public Color ArrowNeedleBorderColor
        {
            get
            {
                return m_arrow_needle_border_color;
            }
            set
            {
                m_arrow_needle_border_color = value;
            }
        }

		private Color m_arrow_center_dot_color = Color.Black;
        public Color ArrowCenterDotColor
        {
            get
            {
                return m_arrow_center_dot_color;
            }
            set
            {
                m_arrow_center_dot_color = value;
            }
        }

		private Color m_arrow_center_dot_border_color = Color.Gray;
        public Color ArrowCenterDotBorderColor
        {
            get
            {
                return m_arrow_center_dot_border_color;
            }
            set
            {
                m_arrow_center_dot_border_color = value;
            }
        }

        #endregion

		#region Numbers Font specific property

		private Font m_bar_numbers_font = new Font("Microsoft Sans Serif", 7);
        public Font BarNumbersFont
        {
            get
            {
                return m_bar_numbers_font;
            }
            set
            {
                m_bar_numbers_font = value;
            }
        }       
        #endregion

		#region Value Font specific property

		/// <summary>
		/// These modes choose which parts of the value text a derived meter draws.
		/// ValueSpaceAndUnit differs from ValueAndUnit by the space between the value and the unit.
		/// </summary>
		public enum DisplayValueModes
        {
            None,
            ValueOnly,
            ValueAndUnit,
            ValueSpaceAndUnit,
            UnitOnly,
            /// <summary>
            /// Shows value and unit, as ValueAndUnit.
            /// </summary>
            Max = ValueAndUnit,
        }

        private Font m_value_font = new Font("Microsoft Sans Serif", 7);
        public Font ValueFont
        {
            get
            {
                return m_value_font;
            }
            set
            {
                m_value_font = value;
            }
        }

        private DisplayValueModes m_display_value_mode = DisplayValueModes.ValueAndUnit;
        public DisplayValueModes DisplayValueMode
        {
            get
            {
                return m_display_value_mode;
            }
            set
            {
                m_display_value_mode = value;
            }
        }
        
        #endregion

		/// <summary>
		/// The value color.
		/// </summary>
		protected Color _value_color = Color.Gray;
		[Browsable(true), System.ComponentModel.Category("Layout")]
		[DefaultValue(typeof(Color), "Gray")]
		public Color ValueColor
		{
			get
			{
				return _value_color;
			}
			set
			{
				_value_color = value;
				Invalidate();
			}
		}
		/// <summary>
		/// The bar numbers color.
		/// </summary>
		protected Color _bar_numbers_color = Color.Gray;
		[Browsable(true), System.ComponentModel.Category("Layout")]
		[DefaultValue(typeof(Color), "Gray")]
		public Color BarNumbersColor
		{
			get
			{
				return _bar_numbers_color;
			}
			set
			{
				_bar_numbers_color = value;
				Invalidate();
			}
		}
		/// <summary>
		/// The enable back color changes.
		/// </summary>
		protected bool _enable_back_color_changes = false;
		[Browsable(true), System.ComponentModel.Category("Appearance")]
		public bool EnableBackColorChanges
		{
			get
			{
				return _enable_back_color_changes;
			}
			set
			{
				_enable_back_color_changes = value;
				Invalidate();
			}
		}
		/// <summary>
		/// The back color.
		/// </summary>
		protected Color _back_color = Color.Gainsboro;
		[Browsable(true), System.ComponentModel.Category("Appearance")]
		[DefaultValue(typeof(Color), "Peru")]
		public new Color BackColor
		{
			get
			{
				return _back_color;
			}
			set
			{
				_back_color = value;
				Invalidate();
			}
		}
		/// <summary>
		/// The over th back color.
		/// </summary>
		protected Color _over_th_back_color = Color.Red;
		[Browsable(true), System.ComponentModel.Category("Appearance")]
		[DefaultValue(typeof(Color), "Peru")]
		public Color OverThBackColor
		{
			get
			{
				return _over_th_back_color;
			}
			set
			{
				_over_th_back_color = value;
				Invalidate();
			}
		}
		/// <summary>
		/// The under th back color.
		/// </summary>
		protected Color _under_th_back_color = Color.Red;
		[Browsable(true), System.ComponentModel.Category("Appearance")]
		[DefaultValue(typeof(Color), "Peru")]
		public Color UnderThBackColor
		{
			get
			{
				return _under_th_back_color;
			}
			set
			{
				_under_th_back_color = value;
				Invalidate();
			}
		}
		/// <summary>
		/// The hi th value.
		/// </summary>
		protected float _hi_th_value = 11;
		public float HiThValue
		{
			get
			{
				return _hi_th_value;
			}
			set
			{
				_hi_th_value = value;
				Invalidate();
			}
		}
		/// <summary>
		/// The lo th value.
		/// </summary>
		protected float _lo_th_value = 0;
		public float LoThValue
		{
			get
			{
				return _lo_th_value;
			}
			set
			{
				_lo_th_value = value;
				Invalidate();
			}
		}
		/// <summary>
		/// The max value arrow color.
		/// </summary>
		protected Color _max_value_arrow_color = Color.Red;
		public Color MaxValueArrowColor
		{
			get
			{
				return _max_value_arrow_color;
			}
			set
			{
				_max_value_arrow_color = value;
				Invalidate();
			}
		}
		/// <summary>
		/// The arrow color.
		/// </summary>
		protected Color _arrow_color = Color.DarkRed;
		[Browsable(true), System.ComponentModel.Category("Appearance")]
		[DefaultValue(typeof(Color), "DarkRed")]
		[Localizable(true)]
		public Color ArrowColor
		{
			get
			{
				return _arrow_color;
			}
			set
			{
				_arrow_color = value;
				Invalidate();
			}
		}

		/// <summary>
		/// The max (default).
		/// </summary>
		protected const int _max_default = 100;
		/// <summary>
		/// The _max.
		/// </summary>
		protected float _max = 11;
		[Browsable(true)]
		[Description("Gets or sets the max value.")]
		[System.ComponentModel.Category("Layout")]
		[DefaultValue(_max_default)]
		public float Max
		{
			get
			{
				return _max;
			}
			set
			{
				_max = value < _min ? _min : value;
				Invalidate();
			}
		}
		/// <summary>
		/// The min (default).
		/// </summary>
		protected const int _min_default = 0;
		/// <summary>
		/// The _min.
		/// </summary>
		protected float _min = 0;
		[Browsable(true)]
		[Description("Gets or sets the min value.")]
		[System.ComponentModel.Category("Layout")]
		[DefaultValue(_min_default)]
		public float Min
		{
			get
			{
				return _min;
			}
			set
			{
				_min = value > _max ? _max : value;
				Invalidate();
			}
		}

		/// <summary>
		/// The default num bars.
		/// </summary>
		protected const int _default_num_bars = 11;
		/// <summary>
		/// The _num bars.
		/// </summary>
		protected int _num_bars = 81;
		[Browsable(true)]
		[Description("Numero di barre grandi da far vedere fra min e max.")]
		[System.ComponentModel.Category("Layout")]
		[DefaultValue(_default_num_bars)]
		public int NumBars
		{
			get
			{
				return _num_bars;
			}
			set
			{
				_num_bars = value;
				Invalidate();
			}
		}

		/// <summary>
		/// This auto property does not call Invalidate, so a change shows only at the next repaint
		/// caused by something else. The same holds for the other auto properties and the bottom
		/// value, arrow and font properties.
		/// </summary>
		public Color BarsColor {get; set;} = Color.LightGreen;

		/// <summary>
		/// The default num sub bars.
		/// </summary>
		protected const int _default_num_sub_bars = 4;
		/// <summary>
		/// The _num sub bars.
		/// </summary>
		protected int _num_sub_bars = 13;
		[Browsable(true)]
		[Description("Numero di sotto barre da far vedere fra 2 barre grandi.")]
		[System.ComponentModel.Category("Layout")]
		[DefaultValue(_default_num_sub_bars)]
		public int NumSubBars
		{
			get
			{
				return _num_sub_bars;
			}
			set
			{
				_num_sub_bars = value;
				Invalidate();
			}
		}
		public Color SubBarsColor {get; set;} = Color.Gray;
		/// <summary>
		/// A size or length of 0 is the default. What 0 means is left to the derived drawing code.
		/// </summary>
		public double SubBarsSize {get; set;} = 0;
		public double SubBarsLength {get; set;} = 0;

		/// <summary>
		/// The enable max value arrow.
		/// </summary>
		protected bool _enable_max_value_arrow = true;
		[Browsable(true)]
		[Description("Gets or sets a value indicating whether to store the max value.")]
		[System.ComponentModel.Category("Layout")]
		[DefaultValue(true)]
		public bool EnableMaxValueArrow
		{
			get
			{
				return _enable_max_value_arrow;
			}
			set
			{
				_enable_max_value_arrow = value;
				Invalidate();
			}
		}
		/// <summary>
		/// The default max value return dealy.
		/// </summary>
		protected const int _default_max_value_return_dealy = 100;
		/// <summary>
		/// The _max value return dealy.
		/// </summary>
		protected int _max_value_return_dealy = 34;
		[Browsable(true)]
		[System.ComponentModel.Category("Layout")]
		[DefaultValue(true)]
		public int MaxValueReturnDelay
		{
			get
			{
				return _max_value_return_dealy;
			}
			set
			{
				_max_value_return_dealy = value;
				Invalidate();
			}
		}
		/// <summary>
		/// The start angle (default).
		/// </summary>
		protected const int _start_angle_default = 150;
		/// <summary>
		/// The _start angle.
		/// </summary>
		protected int _start_angle = 80;
		[Browsable(true)]
		[Description("Gets or sets the layout start (degrees).")]
		[System.ComponentModel.Category("Layout")]
		[DefaultValue(_start_angle_default)]
		public int StartAngle
		{
			get
			{
				return _start_angle;
			}
			set
			{
				// Angles above 79 are cut down to 79. There is no lower bound, so negative angles
				// are kept.
				if (value > 79)
					value = 79;
				_start_angle = value;
				Invalidate();
			}
		}
		/// <summary>
		/// The stop angle (default).
		/// </summary>
		protected const int _stop_angle_default = 30;
		/// <summary>
		/// The _stop angle.
		/// </summary>
		protected int _stop_angle = 53;
		[Browsable(true)]
		[Description("Gets or sets the layout stop (degrees).")]
		[System.ComponentModel.Category("Layout")]
		[DefaultValue(_stop_angle_default)]
		public int StopAngle
		{
			get
			{
				return _stop_angle;
			}
			set
			{
				// This uses the same upper limit of 79 as StartAngle.
				if (value > 79)
					value = 79;
				_stop_angle = value;
				Invalidate();
			}
		}
		/// <summary>
		/// The _max value.
		/// </summary>
		protected float _max_value = 0;
		[Browsable(true)]
		[Description("Gets or sets the stored max.")]
		[System.ComponentModel.Category("Layout")]
		[DefaultValue(0)]
		public float MaxValue
		{
			get
			{
				return _max_value;
			}
			set
			{
				// The clamps run in this order: first to Min, then to Max, then raised to the
				// current Value. So the stored peak is never below the value being shown. Value is
				// itself kept inside Min..Max, so the last step cannot push the peak out of range.
				if (value < _min)
					value = _min;
				if (value > _max)
					value = _max;
				if (value < Value)
					value = Value;
				_max_value = value;
				Invalidate();
			}
		}
		/// <summary>
		/// The _real value.
		/// </summary>
		protected float _real_value;
		/// <summary>
		/// The _value.
		/// </summary>
		protected float _value;
		[Browsable(true)]
		[Description("Gets or sets the value.")]
		[System.ComponentModel.Category("Layout")]
		[DefaultValue(0)]
		public float Value
		{
			get
			{
				return _value;
			}
			set
			{
				// The raw input is kept here before clamping, so derived meters can still see how
				// far out of range the value was.
				_real_value = value;
				if (value < _min)
					value = _min;
				if (value > _max)
					value = _max;
				_value = value;
				// A new peak is recorded only when the arrow is enabled. It also reloads the hold
				// countdown, so the decay restarts from the full delay.
				if (value > _max_value && _enable_max_value_arrow)
				{
					// The delay is copied when the peak is set. A later change to
					// MaxValueReturnDelay only affects the next peak.
					m_delay_return = _max_value_return_dealy;
					_max_value = value;
				}
				// The event fires on every assignment, even when the clamped value is unchanged.
				// It fires before the repaint is queued.
				ValueChanged?.Invoke(this, new EventArgs());
				Invalidate();
			}
		}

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

		/// <summary>
		/// The default decimals.
		/// </summary>
		protected const int _default_decimals = 2;
		/// <summary>
		/// The _decimals.
		/// </summary>
		protected int _decimals = 9;
		[Browsable(true)]
		[Description("Gets or sets the decimals.")]
		[System.ComponentModel.Category("Appearance")]
		[DefaultValue(_default_decimals)]
		public int Decimals
		{
			get
			{
				return _decimals;
			}
			set
			{
				_decimals = value;
				Invalidate();
			}
		}

		/// <summary>
		/// The default border width.
		/// </summary>
		protected const double _default_border_width = 2.0f;
		/// <summary>
		/// The _border width.
		/// </summary>
		protected double _border_width = 0;
		[Browsable(true), System.ComponentModel.Category("Appearance")]
		[DefaultValue(_default_border_width)]
		public double BorderSize
		{
			get
			{
				return _border_width;
			}
			set
			{
				// Any width outside 4..40 is stored as 0, not clamped to the nearest bound. For
				// example, 3 becomes 0 and 41 becomes 0.
				if (value < 4 || value > 40)
					value = 0;
				_border_width = value;
				Invalidate();
			}
		}

		/// <summary>
		/// The border color.
		/// </summary>
		public Color BorderColor { get; set; } = Color.Black;

		/// <summary>
		/// The rounded border.
		/// </summary>
		public bool RoundedBorder { get; set; } = false;
		/// <summary>
		/// The border inner margin.
		/// </summary>
		public double BorderInnerMargin { get; set; } = 0;

		/// <summary>
		/// Color of background.
		/// </summary>
		public Color GaugeBackColor { get; set; } = Color.DodgerBlue;

		/// <summary>
		/// Color of second background.
		/// </summary>
		public Color GaugeBackColor2nd { get; set; } = Color.FromArgb(155, 55, 155, 35);

		/// <summary>
		/// The gauge extension.
		/// </summary>
		public double GaugeExtension { get; set; } = 0.0f;

		/// <summary>
		/// The visible quadrant
		/// </summary>
		public GaugeQuadrant VisibleQuadrant { get; set; } = GaugeQuadrant.BottomLeft; // default
		/// <summary>
		/// This value and the one below are distances used by derived drawing code. Neither is
		/// clamped.
		/// </summary>
		public double ValueToCenterMargin { get; set; } = 57; // default
		public double BarsInnerMargin { get; set; } = 120; // default
		/// <summary>
		/// The default arrow angle span.
		/// </summary>
		protected const int _default_arrow_angle_span = 10;
		/// <summary>
		/// The _arrow angle span.
		/// </summary>
		protected int _arrow_angle_span = 16;
		[Browsable(true), System.ComponentModel.Category("Appearance")]
		[DefaultValue(_default_arrow_angle_span)]
		public int ArrowAngleSpan
		{
			get
			{
				return _arrow_angle_span;
			}
			set
			{
				// A span outside 2..34 falls back to 16.
				if (value < 2 || value > 34)
					value = 16;
				_arrow_angle_span = value;
				Invalidate();
			}
		}

		/// <summary>
		/// The default divider arrow base.
		/// </summary>
		protected const float _default_divider_arrow_base = 1.4f;
		/// <summary>
		/// The _divider arrow base.
		/// </summary>
		protected float _divider_arrow_base = 31;
		[Browsable(true), System.ComponentModel.Category("Appearance")]
		[DefaultValue(_default_divider_arrow_base)]
		public float DividerArrowBase
		{
			get
			{
				return _divider_arrow_base;
			}
			set
			{
				_divider_arrow_base = value;
				Invalidate();
			}
		}

		/// <summary>
		/// The default bar len.
		/// </summary>
		protected const double _default_bar_len = 5.0f;
		/// <summary>
		/// The _bar len.
		/// </summary>
		protected double _bar_len = 41;
		[Browsable(true), System.ComponentModel.Category("Appearance")]
		[DefaultValue(_default_bar_len)]
		public double BarsLength
		{
			get
			{
				return _bar_len;
			}
			set
			{
				// A length outside 4..40 is replaced by 41, which is itself outside that range.
				if (value < 4 || value > 40)
					value = 41;
				_bar_len = value;
				Invalidate();
			}
		}
		/// <summary>
		/// This has no range check, unlike BarsLength.
		/// </summary>
		public double BarsSize {get; set;} = 0;

		/// <summary>
		/// The default bar outer margin.
		/// </summary>
		protected const int _default_bar_outer_margin = 2;
		/// <summary>
		/// The _bar outer margin.
		/// </summary>
		protected int _bar_outer_margin = 9;
		[Browsable(true), System.ComponentModel.Category("Appearance")]
		[DefaultValue(_default_bar_outer_margin)]
		public int BarOuterMargin
		{
			get
			{
				return _bar_outer_margin;
			}
			set
			{
				// A margin outside 2..30 falls back to 9.
				if (value < 2 || value > 30)
					value = 9;
				_bar_outer_margin = value;
				Invalidate();
			}
		}

		/// <summary>
		/// The default bar inner margin.
		/// </summary>
		protected const int _default_bar_inner_margin = 5;
		/// <summary>
		/// The _bar inner margin.
		/// </summary>
		protected int _bar_inner_margin = 10;
		[Browsable(true), System.ComponentModel.Category("Appearance")]
		[DefaultValue(_default_bar_inner_margin)]
		public int BarInnerMargin
		{
			get
			{
				return _bar_inner_margin;
			}
			set
			{
				// A margin outside 2..30 falls back to 10.
				if (value < 2 || value > 30)
					value = 10;
				_bar_inner_margin = value;
				Invalidate();
			}
		}

		/// <summary>
		/// The desc.
		/// </summary>
		private const string desc = "";
		/// <summary>
		/// The _description.
		/// </summary>
		private string _description = desc;
		[Browsable(true)]
		[Description("Gets or sets the description.")]
		[System.ComponentModel.Category("Layout")]
		[DefaultValue("")]
		[Localizable(true)]
		public string Description
		{
			get
			{
				return _description;
			}
			set
			{
				_description = value;
				Invalidate();
			}
		}
		/// <summary>
		/// The unit default.
		/// </summary>
		protected const string _unit_default = "";
		/// <summary>
		/// The _unit.
		/// </summary>
		protected string _unit = _unit_default;
		[Browsable(true), System.ComponentModel.Category("Layout")]
		[DefaultValue("")]
		[Localizable(true)]
		public string Unit
		{
			get
			{
				return _unit;
			}
			set
			{
				_unit = value;
				Invalidate();
			}
		}
		/// <summary>
		/// This is a separate property from ValueFormat and is not set from _format_string_default.
		/// </summary>
		public string FormatString { get; set; }
		/// <summary>
		/// The _format string default.
		/// </summary>
		private const string _format_string_default = "0.00";
		/// <summary>
		/// The _value format.
		/// </summary>
		private string _value_format;
		[Browsable(true), System.ComponentModel.Category("Layout")]
		[DefaultValue("0.00")]
		[Localizable(true)]
		public string ValueFormat
		{
			get
			{
				return _value_format;
			}
			set
			{
				_value_format = value;
				Invalidate();
			}
		}

		/// <summary>
		/// The gauge margin.
		/// </summary>
		[Browsable(true), System.ComponentModel.Category("Layout")]
		private PaddingF _gauge_margin = new PaddingF(5);
		public PaddingF GaugeMargin
		{
			get
			{
				return _gauge_margin;
			}
			set
			{
				_gauge_margin = value;
				Invalidate();
			}
		}

		#endregion

		#region Events

		/// <summary>
		/// The value changed.
		/// </summary>
		/// <p align="center">
		/// <img align="middle" src="progress_bar_source/ValueChanged.png" alt="ValueChanged">
		/// </p>
		[Browsable(true)]
		[EditorBrowsable(EditorBrowsableState.Always)]
		[System.ComponentModel.Category("Property Changed")]
		public event EventHandler ValueChanged;

		#endregion

		#region Constructors

		/// <summary>
		/// Initializes a new instance of the <see cref="BaseMeterAdv"/> class.
		/// </summary>
		protected BaseMeterAdv() : base()
		{
			// The constructor runs before any derived constructor body, so the timer is already
			// ticking while derived meters set their properties.
			InitMeter();
		}

		/// <summary>
		/// Inits the meter.
		/// </summary>
		private void InitMeter()
		{
			// Every instance gets this same name, so a designer or any code that needs distinct
			// names must set its own afterwards.
			this.Name = GlobalConsts.AdvProgressMeterName;

			//setup delay return timer

			m_tmr.Elapsed += new ElapsedEventHandler(m_ReturnTimerUpdate);
			// This interval is the time base for both MaxValueReturnDelay, counted in ticks, and
			// the decay speed. Changing it changes how long the peak is held and how fast it
			// falls.
			m_tmr.Interval = 25;
			m_tmr.AutoReset = true;
			// The timer starts from the constructor and runs for the life of the control, even
			// when the max value arrow is disabled.
			m_tmr.Start();
		
		}

		/// <summary>
		/// Stops and releases the delay return timer.
		/// </summary>
		/// <param name="disposing"></param>
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				m_tmr.Stop();
				m_tmr.Elapsed -= new ElapsedEventHandler(m_ReturnTimerUpdate);
				m_tmr.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// DelayReturn event
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void m_ReturnTimerUpdate(object sender, System.EventArgs e)
		{
			// The timer ticks every 25 ms. A peak is held while the countdown is above 2, then it
			// starts to fall. With the default delay of 34, the countdown takes 32 ticks to go
			// from 34 to 2, so the peak is held for about 800 ms. After that the countdown stays
			// at 2, so every later tick takes the decay branch until a new peak reloads it.
			if (m_delay_return > 2)
				m_delay_return -= 1;
			else
			{
				// The handler runs on a System.Timers thread because no synchronizing object is
				// set. Any exception is swallowed here, so a failed tick never stops the AutoReset
				// timer.
				try
				{
					// Value is read here off the UI thread while the setter may be writing the
					// same fields from the UI thread.
					if (_max_value > Value)
					{
						// The peak falls by a fixed step of (Max - Min)/81 per tick, not by a
						// fraction of the gap. With Max 11 and Min 0 the step is about 0.136, so
						// falling across the whole scale takes 81 ticks, about 2 s. The step stays
						// positive whenever Max is above Min, whatever the sign of Max.
						_max_value -= (_max - _min) / 81;
						// This clamp stops the decay step from carrying the peak below the current
						// value.
						if (_max_value < Value)
							_max_value = Value;
					}
					else
						_max_value = Value;
					Invalidate();
				}
				catch (Exception)
				{ }
			}

		}

		#endregion

		/// <summary>
		/// The Gauge Quadrants.
		/// <p align="center">
		/// <img align="middle" src="progress_bar_source/Round_Progress.png" alt="Round_Progress">
		/// </p>
		/// </summary>
		public enum GaugeQuadrant
		{
			TopLeft,
			TopOnly,
			TopRight,
			LeftOnly,
			RightOnly,
			BottomLeft,
			BottomOnly,
			BottomRight,
			Full,
			All = Full,
		}
	}

	#endregion
}
