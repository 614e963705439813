/*
 * Holds the stored settings for a linear gauge view. A nested options class keeps every color and
 * font in a serializable wrapper field and exposes each one twice: a hidden "Ex" property that XML
 * serialization reads and writes, and an XmlIgnore'd Color or Font property that the property grid
 * edits, both backed by the same field. The options constructor sets the defaults, and its Clone
 * starts from a fresh default instance before copying the properties across. The outer form config
 * owns one options instance, creates it lazily, and replaces it with a clone when the whole config
 * is cloned, so a copy never keeps a reference to the original's options object.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Xml.Serialization;
using System.ComponentModel;

using CommonLib;
using ASAP2Lib;


namespace MyApp.FormConfig
{
    /// <summary>
    /// Form configuration for the linear gauge. Its only state beyond the base class is the options
    /// object below, which Clone handles separately from base.Clone.
    /// </summary>
    [Serializable]
    public class FormConfigLinearGauge : FormConfigBase
    {
        #region Subclasses

        /// <summary>
        /// Gauge appearance and threshold settings. The Category attributes group the properties in
        /// the property grid, and NotifyParentProperty(true) makes the grid refresh the parent
        /// entry when a nested value changes. No XmlElement attributes are used, so each public
        /// property name is also its XML element name, and renaming a property changes the stored
        /// format.
        /// </summary>
        [Serializable]
        public class LinearGaugeOptions : ICloneable, IFormConfigOptions
        {
            #region "User Options"

            /// <summary>
            /// Hidden from the grid and never set by the constructor, so a new instance holds 0.
            /// </summary>
            [Category("Options"), Browsable(false), NotifyParentProperty(true)]
            public int UpgradeValue { get; set; }

            #region Colors

            /// <summary>
            /// The serialized side of the bars color pair. XmlSerializer cannot round-trip
            /// System.Drawing.Color, so only this wrapper goes into the XML, and BarsColor below is
            /// excluded with XmlIgnore.
            /// </summary>
            [Browsable(false)]
            public SerializableColor BarsColorEx
            {
                get { return _BarsColor; }
                set { _BarsColor = value; }
            }

            /// <summary>
            /// The grid-facing view of the same _BarsColor field. Each get and set converts between
            /// Color and SerializableColor through the wrapper's explicit casts.
            /// </summary>
            [XmlIgnore]
            [Category("Bars"), NotifyParentProperty(true)]
            public Color BarsColor
            {
                get
                {
                    return (Color)_BarsColor;
                }
                set
                {
                    _BarsColor = (SerializableColor)value;
                }
            }
            private SerializableColor _BarsColor;

            /// <summary>
            /// Defaults to 23 (and NumSubBars to 24). Nothing in this class checks these counts for
            /// zero or negative values.
            /// </summary>
            [Category("Bars"), NotifyParentProperty(true)]
            public int NumBars { get; set; }

            [Category("Bars"), NotifyParentProperty(true)]
            public double BarsSize { get; set; }

            [Category("Bars"), NotifyParentProperty(true)]
            public double LeftRightBorderSize { get; set; }

            /// <summary>
            /// Serialized wrapper for the sub-bar color. It follows the same Ex/XmlIgnore pairing
            /// as BarsColorEx.
            /// </summary>
            [Browsable(false)]
            public SerializableColor SubBarsColorEx
            {
                get { return _SubBarsColor; }
                set { _SubBarsColor = value; }
            }

            [XmlIgnore]
            [Category("SubBars"), NotifyParentProperty(true)]
            public Color SubBarsColor
            {
                get
                {
                    return (Color)_SubBarsColor;
                }
                set
                {
                    _SubBarsColor = (SerializableColor)value;
                }
            }
            private SerializableColor _SubBarsColor;

            [Category("SubBars"), NotifyParentProperty(true)]
            public int NumSubBars { get; set; }

            [Category("SubBars"), NotifyParentProperty(true)]
            public double SubBarsSize { get; set; }

            [Category("SubBars"), NotifyParentProperty(true)]
            public double SubBarsLength { get; set; }


            [Browsable(false)]
            public SerializableColor BackColorEx
            {
                get { return _BackColor; }
                set { _BackColor = value; }
            }

            /// <summary>
            /// Defaults to White, while DefaultBackColor defaults to Yellow. The two are separate
            /// fields and neither is derived from the other.
            /// </summary>
            [XmlIgnore]
            [Category("General"), NotifyParentProperty(true)]
            public Color BackColor
            {
                get
                {
                    return (Color)_BackColor;
                }
                set
                {
                    _BackColor = (SerializableColor)value;
                }
            }
            private SerializableColor _BackColor;

            [Browsable(false)]
            public SerializableColor DefaultBackColorEx
            {
                get { return _DefaultBackColor; }
                set { _DefaultBackColor = value; }
            }

            [XmlIgnore]
            [Category("General"), NotifyParentProperty(true)]
            public Color DefaultBackColor
            {
                get
                {
                    return (Color)_DefaultBackColor;
                }
                set
                {
                    _DefaultBackColor = (SerializableColor)value;
                }
            }
            private SerializableColor _DefaultBackColor;

            /// <summary>
            /// PaddingFConverter lets the property grid display and edit this PaddingF value. The
            /// constructor builds it from the single value 7.0.
            /// </summary>
            [Category("General"), NotifyParentProperty(true)]
            [TypeConverter(typeof(CommonLib.PaddingFConverter))]
            public PaddingF GaugeMargin { get; set; }

            /// <summary>
            /// Integer Padding hidden from the grid but still serialized, because it has no
            /// XmlIgnore. The constructor sets Left 22, Top 1, Right 22, Bottom 1.
            /// </summary>
            [Browsable(false)]
            public Padding Margin { get; set; }


            [Browsable(false)]
            public SerializableColor ValueColorEx
            {
                get { return _ValueColor; }
                set { _ValueColor = value; }
            }

            [XmlIgnore]
            [Category("Value"), NotifyParentProperty(true)]
            public Color ValueColor
            {
                get
                {
                    return (Color)_ValueColor;
                }
                set
                {
                    _ValueColor = (SerializableColor)value;
                }
            }
            private SerializableColor _ValueColor;


            /// <summary>
            /// Builds a new wrapper on every call, holding Arial 8.25 pt bold. It serves both the
            /// lazy getters below and the constructor.
            /// </summary>
            internal SerializableFont CreateDefaultValueFont()
            {
                return new SerializableFont(new Font("Arial", 8.25f, FontStyle.Bold, GraphicsUnit.Point));
            }

            [Browsable(false)]
            public SerializableFont ValueFontEx
            {
                // The null-coalescing assignment means the getter never returns null. If the field
                // was never set, or was set to null (for example by deserialization), the first
                // read stores and returns a new default font. Setting ValueFontEx = null and then
                // reading ValueFont therefore yields Arial 8.25 bold.
                get { return _ValueFont ?? (_ValueFont = CreateDefaultValueFont()); }
                set { _ValueFont = value; }
            }

            [XmlIgnore]
            [Category("Value"), NotifyParentProperty(true)]
            public Font ValueFont
            {
                get
                {
                    // Applies the same lazy default as ValueFontEx before converting the wrapper
                    // to a Font. Reading either property first leaves the field filled for the
                    // other.
                    return (Font)(_ValueFont ?? (_ValueFont = CreateDefaultValueFont()));
                }
                set
                {
                    _ValueFont = (SerializableFont)value;
                }
            }
            private SerializableFont _ValueFont;

            [Category("Value"), NotifyParentProperty(true)]
            public double ValueRightMargin { get; set; }

            [Category("Value"), NotifyParentProperty(true)]
            public bool ValueShowInArrow { get; set; }

            [Category("Value"), NotifyParentProperty(true)]
            public bool BottomValueVisible { get; set; }

            /// <summary>
            /// The bottom value settings below only store sizes and colors. BottomValueVisible
            /// defaults to false.
            /// </summary>
            [Category("Value"), NotifyParentProperty(true)]
            public double BottomValueHeight { get; set; }

            [Category("Value"), NotifyParentProperty(true)]
            public double BottomValueRightMargin { get; set; }

            [Browsable(false)]
            public SerializableColor BottomValueBackColorEx
            {
                get { return _BottomValueBackColor; }
                set { _BottomValueBackColor = value; }
            }

            [XmlIgnore]
            [Category("Value"), NotifyParentProperty(true)]
            public Color BottomValueBackColor
            {
                get
                {
                    return (Color)_BottomValueBackColor;
                }
                set
                {
                    _BottomValueBackColor = (SerializableColor)value;
                }
            }
            private SerializableColor _BottomValueBackColor;

            [Browsable(false)]
            public SerializableColor BottomValueColorEx
            {
                get { return _BottomValueColor; }
                set { _BottomValueColor = value; }
            }

            [XmlIgnore]
            [Category("Value"), NotifyParentProperty(true)]
            public Color BottomValueColor
            {
                get
                {
                    return (Color)_BottomValueColor;
                }
                set
                {
                    _BottomValueColor = (SerializableColor)value;
                }
            }
            private SerializableColor _BottomValueColor;


            /// <summary>
            /// Same font as CreateDefaultValueFont, kept as a separate method so the bottom value
            /// default can be changed on its own.
            /// </summary>
            internal SerializableFont CreateDefaultBottomValueFont()
            {
                return new SerializableFont(new Font("Arial", 8.25f, FontStyle.Bold, GraphicsUnit.Point));
            }

            [Browsable(false)]
            public SerializableFont BottomValueFontEx
            {
                // Uses the same lazy default as ValueFontEx, so neither the serialized property
                // nor BottomValueFont ever hands out null.
                get { return _BottomValueFont ?? (_BottomValueFont = CreateDefaultBottomValueFont()); }
                set { _BottomValueFont = value; }
            }

            [XmlIgnore]
            [Category("Value"), NotifyParentProperty(true)]
            public Font BottomValueFont
            {
                get
                {
                    return (Font)(_BottomValueFont ?? (_BottomValueFont = CreateDefaultBottomValueFont()));
                }
                set
                {
                    _BottomValueFont = (SerializableFont)value;
                }
            }
            private SerializableFont _BottomValueFont;

            [Category("Value"), NotifyParentProperty(true)]
            public double BottomValueSeparatorHeight { get; set; }

            [Browsable(false)]
            public SerializableColor BottomValueSeparatorColorEx
            {
                get { return _BottomValueSeparatorColor; }
                set { _BottomValueSeparatorColor = value; }
            }

            [XmlIgnore]
            [Category("Value"), NotifyParentProperty(true)]
            public Color BottomValueSeparatorColor
            {
                get
                {
                    return (Color)_BottomValueSeparatorColor;
                }
                set
                {
                    _BottomValueSeparatorColor = (SerializableColor)value;
                }
            }
            private SerializableColor _BottomValueSeparatorColor;



            /// <summary>
            /// Serialized wrapper for the background color tied to the high threshold. It defaults
            /// to Red, while UnderLoThBackColor defaults to Green.
            /// </summary>
            [Browsable(false)]
            public SerializableColor OverHiThBackColorEx
            {
                get { return _OverHiThBackColor; }
                set { _OverHiThBackColor = value; }
            }

            [XmlIgnore]
            [Category("Th"), NotifyParentProperty(true)]
            public Color OverHiThBackColor
            {
                get
                {
                    return (Color)_OverHiThBackColor;
                }
                set
                {
                    _OverHiThBackColor = (SerializableColor)value;
                }
            }
            private SerializableColor _OverHiThBackColor;

            [Browsable(false)]
            public SerializableColor UnderLoThBackColorEx
            {
                get { return _UnderLoThBackColor; }
                set { _UnderLoThBackColor = value; }
            }

            [XmlIgnore]
            [Category("Th"), NotifyParentProperty(true)]
            public Color UnderLoThBackColor
            {
                get
                {
                    return (Color)_UnderLoThBackColor;
                }
                set
                {
                    _UnderLoThBackColor = (SerializableColor)value;
                }
            }
            private SerializableColor _UnderLoThBackColor;

            /// <summary>
            /// Defaults are LoThValue 5 and HiThValue 6. Nothing here requires LoThValue to stay at
            /// or below HiThValue, so an edit in the grid can invert them.
            /// </summary>
            [Category("Th"), NotifyParentProperty(true)]
            public float LoThValue { get; set; }

            [Category("Th"), NotifyParentProperty(true)]
            public float HiThValue { get; set; }


            /// <summary>
            /// The n.d. settings default to a 7 to 8 range with empty NdText and NdEnabled false.
            /// As with the thresholds, no ordering between Lo and Hi is enforced here.
            /// </summary>
            [Category("n.d."), NotifyParentProperty(true)]
            public float NdThValueLo { get; set; }

            [Category("n.d."), NotifyParentProperty(true)]
            public float NdThValueHi { get; set; }

            [Category("n.d."), NotifyParentProperty(true)]
            public string NdText { get; set; }

            [Category("n.d."), NotifyParentProperty(true)]
            public bool NdEnabled { get; set; }


            /// <summary>
            /// The arrow geometry values default to width 5, edge width 4, height 4, right margin 4
            /// and border size 2.
            /// </summary>
            [Category("Arrow"), NotifyParentProperty(true)]
            public double ArrowWidth { get; set; }

            [Category("Arrow"), NotifyParentProperty(true)]
            public double ArrowEdgeWidth { get; set; }

            [Category("Arrow"), NotifyParentProperty(true)]
            public double ArrowHeight { get; set; }

            [Category("Arrow"), NotifyParentProperty(true)]
            public double ArrowRightMargin { get; set; }

            [Category("Arrow"), NotifyParentProperty(true)]
            public double ArrowBorderSize { get; set; }

            [Category("Arrow"), NotifyParentProperty(true)]
            public bool ArrowFullLine { get; set; }

            [Browsable(false)]
            public SerializableColor ArrowColorEx
            {
                get { return _ArrowColor; }
                set { _ArrowColor = value; }
            }

            [XmlIgnore]
            [Category("Arrow"), NotifyParentProperty(true)]
            public Color ArrowColor
            {
                get
                {
                    return (Color)_ArrowColor;
                }
                set
                {
                    _ArrowColor = (SerializableColor)value;
                }
            }
            private SerializableColor _ArrowColor;

            [Browsable(false)]
            public SerializableColor ArrowBorderColorEx
            {
                get { return _ArrowBorderColor; }
                set { _ArrowBorderColor = value; }
            }

            [XmlIgnore]
            [Category("Arrow"), NotifyParentProperty(true)]
            public Color ArrowBorderColor
            {
                get
                {
                    return (Color)_ArrowBorderColor;
                }
                set
                {
                    _ArrowBorderColor = (SerializableColor)value;
                }
            }
            private SerializableColor _ArrowBorderColor;

            [Category("Arrow"), NotifyParentProperty(true)]
            public bool DynamicArrawColor { get; set; }

            /// <summary>
            /// Defaults to 4.0.
            /// </summary>
            [Category("Numbers"), NotifyParentProperty(true)]
            public double NumbersToShapeSpacing { get; set; }

            internal SerializableFont CreateDefaultNumbersFont()
            {
                return new SerializableFont(new Font("Arial", 8.25f, FontStyle.Bold, GraphicsUnit.Point));
            }

            [Browsable(false)]
            public SerializableFont NumbersFontEx
            {
                // Uses the same lazy default as the value fonts, so the numbers font is Arial 8.25
                // bold until it is set.
                get { return _NumbersFont ?? (_NumbersFont = CreateDefaultNumbersFont()); }
                set { _NumbersFont = value; }
            }

            [XmlIgnore]
            [Category("Numbers"), NotifyParentProperty(true)]
            public Font NumbersFont
            {
                get
                {
                    return (Font)(_NumbersFont ?? (_NumbersFont = CreateDefaultNumbersFont()));
                }
                set
                {
                    _NumbersFont = (SerializableFont)value;
                }
            }
            private SerializableFont _NumbersFont;

            [Browsable(false)]
            public SerializableColor NumbersColorEx
            {
                get { return _NumbersColor; }
                set { _NumbersColor = value; }
            }

            [XmlIgnore]
            [Category("Numbers"), NotifyParentProperty(true)]
            public Color NumbersColor
            {
                get
                {
                    return (Color)_NumbersColor;
                }
                set
                {
                    _NumbersColor = (SerializableColor)value;
                }
            }
            private SerializableColor _NumbersColor;

            public event EventHandler CollectionChanged;
            #endregion

            #endregion


            #region Constructor, Clone

            /// <summary>
            /// Assigns every color field through its Color property, so a fresh instance never
            /// casts an unset wrapper in a Color getter. These defaults also act as the fallback
            /// for any property that Clone's copy step leaves untouched.
            /// </summary>
            public LinearGaugeOptions() : base()
            {
                BarsColor = Color.Gray;
                SubBarsColor = Color.Gray;

                BackColor = Color.White;
                DefaultBackColor = Color.Yellow;
                OverHiThBackColor = Color.Red;
                UnderLoThBackColor = Color.Green;

                NumbersColor = Color.Black;

                ArrowColor = Color.Gray;
                ArrowBorderColor = Color.LightGray;

                Margin = new Padding(22, 1, 22, 1);
                NumBars = 23;
                NumSubBars = 24;
                LeftRightBorderSize = 2.0;

                BarsSize = 2.0;
                SubBarsSize = 3.0;
                LoThValue = 5.0f;
                HiThValue = 6.0f;
                NumbersToShapeSpacing = 4.0;
                SubBarsLength = 5.0;

                ArrowWidth = 5.0;
                ArrowEdgeWidth = 4.0;
                ArrowHeight = 4.0;
                ArrowRightMargin = 4.0;

                NdThValueLo = 7.0f;
                NdThValueHi = 8.0f;
                NdText = "";
                NdEnabled = false;
                ArrowBorderSize = 2.0;
                ArrowFullLine = false;

                DynamicArrawColor = false;

                // Converts the new wrapper to a Font, and the setter wraps it again, so the field
                // ends up holding a wrapper built from that Font. The same round trip applies to
                // ValueFont and BottomValueFont below.
                NumbersFont = (Font)CreateDefaultNumbersFont();
                ValueFont = (Font)CreateDefaultValueFont();
                ValueColor = Color.Black;

                ValueShowInArrow = false;
                ValueRightMargin = 0.0;

                BottomValueVisible = false;
                BottomValueHeight = 6.0;
                BottomValueRightMargin = 4.0;
                BottomValueBackColor = Color.White;
                BottomValueColor = Color.Black;
                BottomValueFont = (Font)CreateDefaultBottomValueFont();
                BottomValueSeparatorHeight = 2.0;
                BottomValueSeparatorColor = Color.White;

                // The last default. The lazily created fonts are already filled by the explicit
                // assignments above.
                GaugeMargin = new PaddingF(7.0);
            }

            /// <summary>
            /// Creates a default-initialized instance first and then copies this instance's
            /// properties over it. Anything the copy does not reach keeps its constructor default
            /// rather than being left unset.
            /// </summary>
            public object Clone()
            {
                LinearGaugeOptions clone = new LinearGaugeOptions();

                Reflection.CopyProperties(this, clone, null);

                return clone;

            }
            #endregion
        }

        #region "CurrentLinearGaugeOptions"

        /// <summary>
        /// Lazily creates default options on first read. Assigning null is allowed, and the next
        /// read then replaces it with a fresh default instance, so callers never receive null.
        /// </summary>
        public LinearGaugeOptions CurrentLinearGaugeOptions
        {
            get
            {
                if (_CurrentLinearGaugeOptions == null)
                {
                    _CurrentLinearGaugeOptions = new LinearGaugeOptions();
                }

                return _CurrentLinearGaugeOptions;
            }
            set
            {
                _CurrentLinearGaugeOptions = value;
            }
        }
        /// <summary>
        /// Backing field for CurrentLinearGaugeOptions. It stays null after the parameterless
        /// constructor until the property is first read or set.
        /// </summary>
        private LinearGaugeOptions _CurrentLinearGaugeOptions;

        #endregion

        #endregion

        #region Constructor & Clone

        /// <summary>
        /// Parameterless constructor, as XmlSerializer needs to create the object during
        /// deserialization. The options are filled in later by the serializer or by the lazy
        /// getter.
        /// </summary>
        public FormConfigLinearGauge() : base() { }

        /// <summary>
        /// Passes the identifiers and container width to the base class, then sets the default
        /// title and a default options object.
        /// </summary>
        public FormConfigLinearGauge(int form_id, string page_key, int p_container_width)
            : base(form_id, page_key, p_container_width)
        {
            Title = _DEFAULT_TITLE;

            CurrentLinearGaugeOptions = new LinearGaugeOptions();
        }

        /// <summary>
        /// Static menu entry labeled with the default title. _DEFAULT_TITLE is a compile-time
        /// constant, so its value is available here even though it is declared after this field.
        /// </summary>
        public static MenuInfo MyMenuInfo =
            new MenuInfo(_DEFAULT_TITLE);

        protected const string _DEFAULT_TITLE =
            "Linear Gauge";

        /// <summary>
        /// base.Clone produces the copy of the base state. The options object is then replaced with
        /// its own clone, so editing the copy's gauge options does not change this instance's
        /// options object.
        /// </summary>
        public override object Clone()
        {
            FormConfigLinearGauge result = (FormConfigLinearGauge)base.Clone();

            result.CurrentLinearGaugeOptions = (LinearGaugeOptions)CurrentLinearGaugeOptions.Clone();

            return result;
        }

        #endregion
    }
}
