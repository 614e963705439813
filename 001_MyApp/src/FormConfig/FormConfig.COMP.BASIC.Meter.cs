/*
 * Holds the display settings of two gauge-style forms and lets them be cloned. _MeterOptions keeps
 * each setting in a private field, with colors and the font stored as SerializableColor and
 * SerializableFont. Many color settings appear twice over one field: a System.Drawing.Color
 * property for the property grid, skipped by XML serialization, and a hidden "Ex" property of the
 * serializable type that XML serialization writes. FormConfigVolt and FormConfigMeter each wrap a
 * nested options class derived from _MeterOptions and create it lazily on first read. Their clones
 * get their own options copy, made by constructing fresh defaults and copying properties over
 * them.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using CommonLib;


namespace MyApp.FormConfig
{
    /// <summary>
    /// Base options for both gauge forms; the constructor fills the colors, the font and most
    /// numeric settings with defaults, and derived option classes then overwrite the angles and
    /// margins.
    /// </summary>
    public class _MeterOptions
    {
        /// <summary>
        /// These three settings are Browsable(false) and kept apart from EnableBackColorChanges,
        /// HiThValue and LoThValue further down; each has its own field, so setting one never
        /// changes the other.
        /// </summary>
        private bool _EnableChangeBackColor;
        private float _ThChangeBackColor;
        private bool _StoreMax;
 
        /// <summary>
        /// TextColorEx, ForeColorEx and BackColor_OverThEx have no Color-typed partner, so they are
        /// hidden from the property grid and can only be changed from code or by loading serialized
        /// data.
        /// </summary>
        private SerializableColor _TextColor;
        [Browsable(false)]
        public bool EnableChangeBackColor { get { return _EnableChangeBackColor; } set { _EnableChangeBackColor = value; } }
        [Browsable(false)]
        public float ThChangeBackColor { get { return _ThChangeBackColor; } set { _ThChangeBackColor = value; } }
        [Browsable(false)]
        public bool StoreMax { get { return _StoreMax; } set { _StoreMax = value; } }
	    /// <summary>Gets or sets the Color of the inner text string</summary>
        [Browsable(false)]
        public SerializableColor TextColorEx { get { return _TextColor; } set { _TextColor = value; } }

        private SerializableColor _ForeColor;
        [Browsable(false)]
        public SerializableColor ForeColorEx { get { return _ForeColor; } set { _ForeColor = value; } }

        private SerializableColor _BackColor_OverTh;
        [Browsable(false)]
        public SerializableColor BackColor_OverThEx { get { return _BackColor_OverTh; } set { _BackColor_OverTh = value; } }
 
        /// <summary>
        /// ArrowColor and ArrowColorEx read and write the same _ArrowColor field, using
        /// SerializableColor's conversions to and from Color, so a value edited in the grid is the
        /// one that gets serialized; the same pairing repeats for the other Color properties below.
        /// </summary>
        private SerializableColor _ArrowColor;
        [System.Xml.Serialization.XmlIgnore]
        [Category("Arrow"), NotifyParentProperty(true)]
        public System.Drawing.Color ArrowColor { get { return _ArrowColor; } set { _ArrowColor = value; } }
        [Browsable(false)]
        public SerializableColor ArrowColorEx { get { return _ArrowColor; } set { _ArrowColor = value; } }
        private SerializableColor _MaxValueArrowColor;
        [System.Xml.Serialization.XmlIgnore]
        [Category("Arrow"), NotifyParentProperty(true)]
        public System.Drawing.Color MaxValueArrowColor { get { return _MaxValueArrowColor; } set { _MaxValueArrowColor = value; } }

        [Browsable(false)]
        public SerializableColor MaxValueArrowColorEx { get { return _MaxValueArrowColor; } set { _MaxValueArrowColor = value; } }
        private SerializableColor _BackColor;
        [System.Xml.Serialization.XmlIgnore]
        [Category("Back"), NotifyParentProperty(true)]
        public System.Drawing.Color BackColor { get { return _BackColor; } set { _BackColor = value; } }
        [Browsable(false)]
        public SerializableColor BackColorEx { get { return _BackColor; } set { _BackColor = value; } }
        private SerializableColor _BackOverTh;
        [System.Xml.Serialization.XmlIgnore]
        [Category("Back"), NotifyParentProperty(true)]
        public System.Drawing.Color OverThBackColor { get { return _BackOverTh; } set { _BackOverTh = value; } }
        [Browsable(false)]
        public SerializableColor OverThBackColorEx { get { return _BackOverTh; } set { _BackOverTh = value; } }
        private SerializableColor _BackUnderTh;
        [System.Xml.Serialization.XmlIgnore]
        [Category("Back"), NotifyParentProperty(true)]
        public System.Drawing.Color UnderThBackColor { get { return _BackUnderTh; } set { _BackUnderTh = value; } }
        [Browsable(false)]
        public SerializableColor UnderThBackColorEx { get { return _BackUnderTh; } set { _BackUnderTh = value; } }

        private SerializableColor _ValueColor;
        [System.Xml.Serialization.XmlIgnore]
        [Category("Texts"), NotifyParentProperty(true)]
        public System.Drawing.Color ValueColor { get { return _ValueColor; } set { _ValueColor = value; } }
        [Browsable(false)]
        public SerializableColor ValueColorEx { get { return _ValueColor; } set { _ValueColor = value; } }
        private SerializableColor _BarNumbersColor;
        [System.Xml.Serialization.XmlIgnore]
        [Category("Texts"), NotifyParentProperty(true)]
        public System.Drawing.Color BarNumbersColor { get { return _BarNumbersColor; } set { _BarNumbersColor = value; } }
        [Browsable(false)]
        public SerializableColor BarNumbersColorEx { get { return _BarNumbersColor; } set { _BarNumbersColor = value; } }
        /// <summary>
        /// Builds a new bold Verdana font on each call; GraphicsUnit.Pixel makes the size 10 pixels
        /// rather than 10 points.
        /// </summary>
        internal SerializableFont CreateFont() { return new SerializableFont(new System.Drawing.Font("Verdana",10, System.Drawing.FontStyle.Bold,System.Drawing.GraphicsUnit.Pixel)); }

        private SerializableFont _Font;
        /// <summary>
        /// FontEx never returns null: when the field is null it stores and returns a new default
        /// font, so assigning null only resets the font on the next read.
        /// </summary>
        [Browsable(false)]
        public SerializableFont FontEx { get { return _Font ?? (_Font=(CreateFont())); } set { _Font = value; } }
        /// <summary>
        /// Shares _Font with FontEx and falls back to the same lazily created default; the grid
        /// edits this Font property while XML serialization goes through FontEx.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        [Category("Texts"), NotifyParentProperty(true)]
        public System.Drawing.Font Font { get { return _Font ?? (_Font=(CreateFont())); } set { _Font = value; } }
        private bool _EnableBackColorChanges;
        [Category("Back"), NotifyParentProperty(true)]
        public bool EnableBackColorChanges { get { return _EnableBackColorChanges; } set { _EnableBackColorChanges = value; } }
        private float _HiThValue;
        [Category("Back"), NotifyParentProperty(true)]
        public float HiThValue { get { return _HiThValue; } set { _HiThValue = value; } }
        private float _LoThValue;
        [Category("Back"), NotifyParentProperty(true)]
        public float LoThValue { get { return _LoThValue; } set { _LoThValue = value; } }
        private bool _EnableMaxValueArrow;
        [Category("Arrow"), NotifyParentProperty(true)]
        public bool EnableMaxValueArrow { get { return _EnableMaxValueArrow; } set { _EnableMaxValueArrow = value; } }
        private int _MaxValueReturnDelay;
        [Category("Arrow"), NotifyParentProperty(true)]
        public int MaxValueReturnDelay { get { return _MaxValueReturnDelay; } set { _MaxValueReturnDelay = value; } }
        private float _DividerArrowBase;
        [Category("Arrow"), NotifyParentProperty(true)]
        public float DividerArrowBase { get { return _DividerArrowBase; } set { _DividerArrowBase = value; } }
        private int _ArrowAngleSpan;
        [Category("Arrow"), NotifyParentProperty(true)]
        public int ArrowAngleSpan { get { return _ArrowAngleSpan; } set { _ArrowAngleSpan = value; } }

        //##Bars

        private int _BarHeight;
        [Category("Bars"), NotifyParentProperty(true)]
        public int BarHeight { get { return _BarHeight; } set { _BarHeight = value; } }
        private int _BarInnerMargin;
        [Category("Bars"), NotifyParentProperty(true)]
        public int BarInnerMargin { get { return _BarInnerMargin; } set { _BarInnerMargin = value; } }
        private int _BarOuterMargin;
        [Category("Bars"), NotifyParentProperty(true)]
        public int BarOuterMargin { get { return _BarOuterMargin; } set { _BarOuterMargin = value; } }
        private int _NumBars;
        [Category("Bars"), NotifyParentProperty(true)]
        public int NumBars { get { return _NumBars; } set { _NumBars = value; } }
        private int _NumSubBars;
        [Category("Bars"), NotifyParentProperty(true)]
        public int NumSubBars { get { return _NumSubBars; } set { _NumSubBars = value; } }

        //##General
        private int _BorderWidth;
        [Category("General"), NotifyParentProperty(true)]
        public int BorderWidth { get { return _BorderWidth; } set { _BorderWidth = value; } }
        private int _StartAngle;
        [Category("General"), NotifyParentProperty(true)]
        public int StartAngle { get { return _StartAngle; } set { _StartAngle = value; } }
        private int _StopAngle;
        [Category("General"), NotifyParentProperty(true)]
        public int StopAngle { get { return _StopAngle; } set { _StopAngle = value; } }
        //##Margin
        private int _LeftMargin;
        [Category("Margins"), NotifyParentProperty(true)]
        public int LeftMargin { get { return _LeftMargin; } set { _LeftMargin = value; } }
        private int _TopMargin;
        [Category("Margins"), NotifyParentProperty(true)]
        public int TopMargin { get { return _TopMargin; } set { _TopMargin = value; } }

        /// <summary>
        /// Sets defaults for every property except LeftMargin and TopMargin, which stay at 0 here;
        /// the Ex setters store the colors, so the Color-typed properties read the same values.
        /// Derived constructors run after this one, so their angle and margin values win.
        /// </summary>
        public _MeterOptions()
        {
            EnableChangeBackColor = false;
            ThChangeBackColor = 0;
            StoreMax = false;
            TextColorEx = (SerializableColor)Color.Black;
            ForeColorEx = (SerializableColor)Color.Black;
            BackColor_OverThEx = (SerializableColor)Color.Black;
            ArrowColorEx = (SerializableColor)Color.Red;
            MaxValueArrowColorEx = (SerializableColor)Color.DarkRed;
            BackColorEx = (SerializableColor)Color.Gainsboro;
            OverThBackColorEx = (SerializableColor)Color.Red;
            UnderThBackColorEx = (SerializableColor)Color.Red;
            ValueColorEx = (SerializableColor)Color.Black;
            BarNumbersColorEx = (SerializableColor)Color.Black;
            FontEx = CreateFont();
            EnableBackColorChanges = false;
            HiThValue = 0;
            LoThValue = 0;
            EnableMaxValueArrow = false;
            MaxValueReturnDelay = 10;
            DividerArrowBase = 180;
            ArrowAngleSpan = 0;
            BarHeight = 14;
            BarInnerMargin = 16;
            BarOuterMargin = 14;
            BorderWidth = 4;
            NumBars = 16;
            NumSubBars = 16;
            StartAngle = 30;
            StopAngle = 31;
            StoreMax = false;
        }
    }
    /// <summary>
    /// Configuration of the V-Meter form; it adds one VoltOptions object to what FormConfigBase
    /// holds.
    /// </summary>
    [Serializable]
    public class FormConfigVolt : FormConfigBase
    {
        /// <summary>
        /// _DEFAULT_TITLE is a compile-time constant, so it is already available when this static
        /// field is initialized even though it is declared below it.
        /// </summary>
        public static MenuInfo MyMenuInfo = new MenuInfo(_DEFAULT_TITLE);
        private VoltOptions _CurrentVoltOptions;
        protected const string _DEFAULT_TITLE = "V-Meter";
        /// <summary>
        /// Creates default VoltOptions on first read when the field is null, which is the state
        /// left by the parameterless constructor.
        /// </summary>
        public VoltOptions CurrentVoltOptions { get { if (_CurrentVoltOptions == null) _CurrentVoltOptions = new VoltOptions(); return _CurrentVoltOptions; } set { _CurrentVoltOptions = value; } }
        
        public FormConfigVolt()
        {
        }
        
        public FormConfigVolt(int form_id, string page_key,int p_container_width): base(form_id, page_key,p_container_width)
        {
            Title = "V-Meter";
            CurrentVoltOptions = new VoltOptions();
        }

        public override object Clone()
        {
            // The cast needs base.Clone to return an object whose runtime type is FormConfigVolt;
            // any other type throws InvalidCastException here.
            FormConfigVolt o = (FormConfigVolt)base.Clone();
            // Replaces whatever options reference the base copy holds with a new VoltOptions built
            // by VoltOptions.Clone, so the clone and this instance no longer hold the same options
            // object.
            o.CurrentVoltOptions = (VoltOptions)CurrentVoltOptions.Clone();
            return o;
        }        

        [Serializable]
        public class VoltOptions : _MeterOptions, ICloneable, IFormConfigOptions
        {

            public event EventHandler CollectionChanged;

            /// <summary>
            /// Runs after the _MeterOptions constructor, so it overrides StartAngle 30 and
            /// StopAngle 31 with 33 and 2, and the margins of 0 with 2.
            /// </summary>
            public VoltOptions()
            {
                StartAngle = 33;
                StopAngle = 2;
                LeftMargin = 2;
                TopMargin = 2;
            }

            public object Clone()
            {
                // Starting from a new instance means the copy first gets all constructor defaults;
                // Reflection.CopyProperties then writes this object's values over them.
                VoltOptions o = new VoltOptions();
                Reflection.CopyProperties(this, o);
                return o;
            }
        }
        
    }

    /// <summary>
    /// Configuration of the Meter form; it follows the same pattern as FormConfigVolt, with
    /// MeterOptions in place of VoltOptions.
    /// </summary>
    [Serializable]
    public class FormConfigMeter : FormConfigBase
    {
        public static MenuInfo MyMenuInfo = new MenuInfo(_DEFAULT_TITLE);
        private MeterOptions _CurrentMeterOptions;
        protected const string _DEFAULT_TITLE = "Meter";
        /// <summary>
        /// Lazily creates default MeterOptions when the field is null, as after the parameterless
        /// constructor.
        /// </summary>
        public MeterOptions CurrentMeterOptions { get { if (_CurrentMeterOptions == null) _CurrentMeterOptions = new MeterOptions(); return _CurrentMeterOptions; } set { _CurrentMeterOptions = value; } }
        
        public FormConfigMeter()
        {
        }
        
        public FormConfigMeter(int form_id, string page_key,int p_container_width): base(form_id, page_key,p_container_width)
        {
            Title = "Meter";
            CurrentMeterOptions = new MeterOptions();
        }

        public override object Clone()
        {
            // As in FormConfigVolt.Clone, the cast requires base.Clone to return a
            // FormConfigMeter, and the options are then replaced by a separate MeterOptions
            // instance.
            FormConfigMeter o = (FormConfigMeter)base.Clone();
            o.CurrentMeterOptions = (MeterOptions)CurrentMeterOptions.Clone();
            return o;
        }        

        [Serializable]
        public class MeterOptions : _MeterOptions, ICloneable, IFormConfigOptions
        {


            public event EventHandler CollectionChanged;

            public MeterOptions()
            {
                // Repeats the base angles 30 and 31, so compared with _MeterOptions only
                // LeftMargin and TopMargin change, from 0 to 2.
                StartAngle = 30;
                StopAngle = 31;
                LeftMargin = 2;
                TopMargin = 2;
            }

            public object Clone()
            {
                // Same two-step copy as VoltOptions.Clone: constructor defaults first, then this
                // object's properties copied over them.
                MeterOptions o = new MeterOptions();
                Reflection.CopyProperties(this, o);
                return o;
            }
        }
        
    }
}
