/*
 * Holds the appearance settings of an advanced gauge as a plain options object that a PropertyGrid
 * edits and XmlSerializer saves and loads. Most colors live in one private SerializableColor field
 * that is exposed twice: a hidden ...Ex property that the serializer writes, and an XmlIgnore
 * Color property that the grid shows, so both views read and write the same value. Fonts use the
 * same pairing with SerializableFont, and each getter creates a 9-pixel Segoe UI default whenever
 * its field is null at read time. XmlSerializer runs the parameterless constructor before it
 * copies in the elements it finds, so any setting missing from a saved file keeps its constructor
 * value. No setter checks ranges or raises change events.
 */
using System.Windows.Forms;
using System.Drawing;
using CommonLib;
using CommonLib.MaxMeters2;
using System.ComponentModel;
using System.Xml.Serialization;


namespace MyApp.FormConfig
    {
    /// <summary>
    /// Public, with a public parameterless constructor and public read-write properties, which is
    /// what XmlSerializer needs to create and fill it. Category and Browsable only decide where,
    /// and whether, a PropertyGrid lists each member. NotifyParentProperty(true) tells the grid
    /// that a change to a member also changes the parent property when this object is shown nested.
    /// </summary>
    public class _AdvGaugeOptions
        {
        /// <summary>
        /// The constructor never sets this, so a new object starts at 0. Browsable(false) hides it
        /// from the grid, but XmlSerializer still writes it because it has no XmlIgnore.
        /// </summary>
        private int _UpgradeValue;
        [Category("Options")]
        [Browsable(false)]
        [NotifyParentProperty(true)]
        public int UpgradeValue
            {
            get { return _UpgradeValue; }
            set { _UpgradeValue = value; }
            }

        /// <summary>
        /// Hidden from the grid but still serialized. The constructor starts the flag at false and
        /// the threshold below at 1.0f, and neither setter limits its value.
        /// </summary>
        private bool _EnableChangeBackColor;
        [Browsable(false)]
        public bool EnableChangeBackColor
            {
            get { return _EnableChangeBackColor; }
            set { _EnableChangeBackColor = value; }
            }

        /// <summary>
        /// Any float, including a negative value or NaN, is stored exactly as given.
        /// </summary>
        private float _ThChangeBackColor;
        [Browsable(false)]
        public float ThChangeBackColor
            {
            get { return _ThChangeBackColor; }
            set { _ThChangeBackColor = value; }
            }

        /// <summary>
        /// Hidden, serialized flag that the constructor leaves false.
        /// </summary>
        private bool _StoreMax;
        [Browsable(false)]
        public bool StoreMax
            {
            get { return _StoreMax; }
            set { _StoreMax = value; }
            }

        #region Color and Font Properties

        /// <summary>
        /// Unlike most colors here, this one and the next two have only the hidden
        /// SerializableColor property and no Color twin. They are saved and loaded, but the grid
        /// cannot edit them, and code that reads them gets a SerializableColor.
        /// </summary>
        private SerializableColor _TextColorEx;
        [Browsable(false)]
        public SerializableColor TextColorEx
            {
            get { return _TextColorEx; }
            set { _TextColorEx = value; }
            }

        private SerializableColor _ForeColorEx;
        [Browsable(false)]
        public SerializableColor ForeColorEx
            {
            get { return _ForeColorEx; }
            set { _ForeColorEx = value; }
            }

        private SerializableColor _BackColor_OverThEx;
        [Browsable(false)]
        public SerializableColor BackColor_OverThEx
            {
            get { return _BackColor_OverThEx; }
            set { _BackColor_OverThEx = value; }
            }

        /// <summary>
        /// A WinForms Padding struct that the constructor never sets, so it starts as
        /// default(Padding) with every side at 0. It is hidden from the grid.
        /// </summary>
        private Padding _Margin;
        [Browsable(false)]
        public Padding Margin
            {
            get { return _Margin; }
            set { _Margin = value; }
            }

        /// <summary>
        /// Storage half of a color pair. XmlSerializer names the XML element after this property,
        /// and Browsable(false) keeps it out of the grid. The Color property after it shares the
        /// same field, so a value set through either one is read back through both.
        /// </summary>
        private SerializableColor _GaugeBackColorEx;
        [Browsable(false)]
        public SerializableColor GaugeBackColorEx
            {
            get { return _GaugeBackColorEx; }
            set { _GaugeBackColorEx = value; }
            }

        /// <summary>
        /// Editing half of the pair. XmlIgnore keeps it out of saved XML so the color is not
        /// written twice. The getter and setter rely on implicit conversions between Color and
        /// SerializableColor. The grid lists it under Back.
        /// </summary>
        [XmlIgnore]
        [Category("Back")]
        [NotifyParentProperty(true)]
        public Color GaugeBackColor
            {
            get { return _GaugeBackColorEx; }
            set { _GaugeBackColorEx = value; }
            }

        private SerializableColor _GaugeBackColor2ndEx;
        [Browsable(false)]
        public SerializableColor GaugeBackColor2ndEx
            {
            get { return _GaugeBackColor2ndEx; }
            set { _GaugeBackColor2ndEx = value; }
            }

        [XmlIgnore]
        [Category("Back")]
        [NotifyParentProperty(true)]
        public Color GaugeBackColor2nd
            {
            get { return _GaugeBackColor2ndEx; }
            set { _GaugeBackColor2ndEx = value; }
            }

        /// <summary>
        /// A plain double that is serialized directly. The constructor gives it the float literal
        /// 6.5f, which widens to exactly 6.5.
        /// </summary>
        private double _GaugeExtension;
        [Category("Back")]
        [NotifyParentProperty(true)]
        public double GaugeExtension
            {
            get { return _GaugeExtension; }
            set { _GaugeExtension = value; }
            }

        /// <summary>
        /// Control back color pair in the Back group. The constructor starts it at Gainsboro.
        /// </summary>
        private SerializableColor _BackColorEx;
        [Browsable(false)]
        public SerializableColor BackColorEx
            {
            get { return _BackColorEx; }
            set { _BackColorEx = value; }
            }

        [XmlIgnore]
        [Category("Back")]
        [NotifyParentProperty(true)]
        public Color BackColor
            {
            get { return _BackColorEx; }
            set { _BackColorEx = value; }
            }

        /// <summary>
        /// The over-threshold and under-threshold gauge colors come as main and 2nd pairs, like
        /// GaugeBackColor. The constructor sets all four to Red.
        /// </summary>
        private SerializableColor _OverThGaugeBackColorEx;
        [Browsable(false)]
        public SerializableColor OverThGaugeBackColorEx
            {
            get { return _OverThGaugeBackColorEx; }
            set { _OverThGaugeBackColorEx = value; }
            }

        [XmlIgnore]
        [Category("Back")]
        [NotifyParentProperty(true)]
        public Color OverThGaugeBackColor
            {
            get { return _OverThGaugeBackColorEx; }
            set { _OverThGaugeBackColorEx = value; }
            }

        private SerializableColor _OverThGaugeBackColor2ndEx;
        [Browsable(false)]
        public SerializableColor OverThGaugeBackColor2ndEx
            {
            get { return _OverThGaugeBackColor2ndEx; }
            set { _OverThGaugeBackColor2ndEx = value; }
            }

        [XmlIgnore]
        [Category("Back")]
        [NotifyParentProperty(true)]
        public Color OverThGaugeBackColor2nd
            {
            get { return _OverThGaugeBackColor2ndEx; }
            set { _OverThGaugeBackColor2ndEx = value; }
            }

        private SerializableColor _UnderThGaugeBackColorEx;
        [Browsable(false)]
        public SerializableColor UnderThGaugeBackColorEx
            {
            get { return _UnderThGaugeBackColorEx; }
            set { _UnderThGaugeBackColorEx = value; }
            }

        [XmlIgnore]
        [Category("Back")]
        [NotifyParentProperty(true)]
        public Color UnderThGaugeBackColor
            {
            get { return _UnderThGaugeBackColorEx; }
            set { _UnderThGaugeBackColorEx = value; }
            }

        private SerializableColor _UnderThGaugeBackColor2ndEx;
        [Browsable(false)]
        public SerializableColor UnderThGaugeBackColor2ndEx
            {
            get { return _UnderThGaugeBackColor2ndEx; }
            set { _UnderThGaugeBackColor2ndEx = value; }
            }

        [XmlIgnore]
        [Category("Back")]
        [NotifyParentProperty(true)]
        public Color UnderThGaugeBackColor2nd
            {
            get { return _UnderThGaugeBackColor2ndEx; }
            set { _UnderThGaugeBackColor2ndEx = value; }
            }

        private SerializableColor _OverThBackColorEx;
        [Browsable(false)]
        public SerializableColor OverThBackColorEx
            {
            get { return _OverThBackColorEx; }
            set { _OverThBackColorEx = value; }
            }

        /// <summary>
        /// Shown in the grid under the old category and still saved through its Ex twin. The
        /// constructor starts it at Red.
        /// </summary>
        [XmlIgnore]
        [Category("old")]
        [NotifyParentProperty(true)]
        public Color OverThBackColor
            {
            get { return _OverThBackColorEx; }
            set { _OverThBackColorEx = value; }
            }

        private SerializableColor _UnderThBackColorEx;
        [Browsable(false)]
        public SerializableColor UnderThBackColorEx
            {
            get { return _UnderThBackColorEx; }
            set { _UnderThBackColorEx = value; }
            }

        [XmlIgnore]
        [Category("old")]
        [NotifyParentProperty(true)]
        public Color UnderThBackColor
            {
            get { return _UnderThBackColorEx; }
            set { _UnderThBackColorEx = value; }
            }

        /// <summary>
        /// Hidden storage for the max-value arrow color. Its Color twin appears in the old
        /// category, and it starts at DarkRed.
        /// </summary>
        private SerializableColor _MaxValueArrowColorEx;
        [Browsable(false)]
        public SerializableColor MaxValueArrowColorEx
            {
            get { return _MaxValueArrowColorEx; }
            set { _MaxValueArrowColorEx = value; }
            }

        [XmlIgnore]
        [Category("old")]
        [NotifyParentProperty(true)]
        public Color MaxValueArrowColor
            {
            get { return _MaxValueArrowColorEx; }
            set { _MaxValueArrowColorEx = value; }
            }

        private SerializableColor _ValueColorEx;
        [Browsable(false)]
        public SerializableColor ValueColorEx
            {
            get { return _ValueColorEx; }
            set { _ValueColorEx = value; }
            }

        [XmlIgnore]
        [Category("Texts")]
        [NotifyParentProperty(true)]
        public Color ValueColor
            {
            get { return _ValueColorEx; }
            set { _ValueColorEx = value; }
            }

        private SerializableColor _BarNumbersColorEx;
        [Browsable(false)]
        public SerializableColor BarNumbersColorEx
            {
            get { return _BarNumbersColorEx; }
            set { _BarNumbersColorEx = value; }
            }

        [XmlIgnore]
        [Category("Texts")]
        [NotifyParentProperty(true)]
        public Color BarNumbersColor
            {
            get { return _BarNumbersColorEx; }
            set { _BarNumbersColorEx = value; }
            }

        /// <summary>
        /// Storage half of the bar-number font. XmlSerializer writes this SerializableFont, while
        /// Browsable(false) hides it from the grid.
        /// </summary>
        private SerializableFont _BarNumbersFontEx;
        [Browsable(false)]
        public SerializableFont BarNumbersFontEx
            {
            get
                {
                // Lazy default: if the field is null when read, for example after null was stored
                // through the setter, the getter builds a 9-pixel regular Segoe UI font and keeps
                // it in the field. Later reads then reuse that same object. GraphicsUnit.Pixel
                // makes the 9 a size in pixels rather than in points.
                if (_BarNumbersFontEx == null) _BarNumbersFontEx = (SerializableFont)new Font("Segoe UI", 9.0F, FontStyle.Regular, GraphicsUnit.Pixel);
                return _BarNumbersFontEx;
                }
            set { _BarNumbersFontEx = value; }
            }

        [XmlIgnore]
        [Category("Texts")]
        [NotifyParentProperty(true)]
        public Font BarNumbersFont
            {
            get
                {
                // Shares the field and the same null fallback as BarNumbersFontEx. It then returns
                // the SerializableFont as a Font through an implicit conversion, so the grid shows
                // a standard font editor.
                if (_BarNumbersFontEx == null) _BarNumbersFontEx = (SerializableFont)new Font("Segoe UI", 9.0F, FontStyle.Regular, GraphicsUnit.Pixel);
                return _BarNumbersFontEx;
                }
            // The explicit Font-to-SerializableFont cast runs before storing, so a font picked in
            // the grid lands in the field that BarNumbersFontEx serializes.
            set { _BarNumbersFontEx = (SerializableFont)value; }
            }

        private SerializableFont _ValueFontEx;
        [Browsable(false)]
        public SerializableFont ValueFontEx
            {
            get
                {
                if (_ValueFontEx == null) _ValueFontEx = (SerializableFont)new Font("Segoe UI", 9.0F, FontStyle.Regular, GraphicsUnit.Pixel);
                return _ValueFontEx;
                }
            set { _ValueFontEx = value; }
            }

        [XmlIgnore]
        [Category("Texts")]
        [NotifyParentProperty(true)]
        public Font ValueFont
            {
            get
                {
                if (_ValueFontEx == null) _ValueFontEx = (SerializableFont)new Font("Segoe UI", 9.0F, FontStyle.Regular, GraphicsUnit.Pixel);
                return _ValueFontEx;
                }
            set { _ValueFontEx = (SerializableFont)value; }
            }

        /// <summary>
        /// A double in the Texts group with no bounds. The constructor starts it at 8.5.
        /// </summary>
        private double _ValueToCenterMargin;
        [Category("Texts")]
        [NotifyParentProperty(true)]
        public double ValueToCenterMargin
            {
            get { return _ValueToCenterMargin; }
            set { _ValueToCenterMargin = value; }
            }

        /// <summary>
        /// Enum nested in BaseMeterAdv. XmlSerializer stores enums by member name, so renaming a
        /// DisplayValueModes member changes what saved files must contain. It starts at Max.
        /// </summary>
        private BaseMeterAdv.DisplayValueModes _DisplayValueMode;
        [Category("Texts")]
        [NotifyParentProperty(true)]
        public BaseMeterAdv.DisplayValueModes DisplayValueMode
            {
            get { return _DisplayValueMode; }
            set { _DisplayValueMode = value; }
            }

        #endregion
        #region MeterAdv Visual Properties

        /// <summary>
        /// With Browsable(false) the old category has no visible effect, because the grid does not
        /// list this member. The value is still serialized and starts false.
        /// </summary>
        private bool _EnableBackColorChanges;
        [Category("old")]
        [NotifyParentProperty(true)]
        [Browsable(false)]
        public bool EnableBackColorChanges
            {
            get { return _EnableBackColorChanges; }
            set { _EnableBackColorChanges = value; }
            }

        /// <summary>
        /// The high and low thresholds are both hidden, serialized, and start at 1.0f. Nothing
        /// enforces an order between them, so equal or reversed values are stored as given.
        /// </summary>
        private float _HiThValue;
        [Category("old")]
        [NotifyParentProperty(true)]
        [Browsable(false)]
        public float HiThValue
            {
            get { return _HiThValue; }
            set { _HiThValue = value; }
            }

        private float _LoThValue;
        [Category("old")]
        [NotifyParentProperty(true)]
        [Browsable(false)]
        public float LoThValue
            {
            get { return _LoThValue; }
            set { _LoThValue = value; }
            }

        private bool _EnableMaxValueArrow;
        [Category("old")]
        [NotifyParentProperty(true)]
        [Browsable(false)]
        public bool EnableMaxValueArrow
            {
            get { return _EnableMaxValueArrow; }
            set { _EnableMaxValueArrow = value; ; }
            }

        /// <summary>
        /// Hidden, serialized int with no range check. It starts at 200.
        /// </summary>
        private int _MaxValueReturnDelay;
        [Category("old")]
        [NotifyParentProperty(true)]
        [Browsable(false)]
        public int MaxValueReturnDelay
            {
            get { return _MaxValueReturnDelay; }
            set { _MaxValueReturnDelay = value; }
            }
        #endregion
        #region Arrow Options

        /// <summary>
        /// Needle geometry is kept in doubles with no range or order checks. The constructor starts
        /// the two base widths at 8.5 and 1.5 and the two distances at 3.0 and 9.0.
        /// </summary>
        private double _ArrowNeedleBeginBaseWidth;
        [Category("Arrow")]
        [NotifyParentProperty(true)]
        public double ArrowNeedleBeginBaseWidth
            {
            get { return _ArrowNeedleBeginBaseWidth; }
            set { _ArrowNeedleBeginBaseWidth = value; }
            }

        private double _ArrowNeedleEndBaseWidth;
        [Category("Arrow")]
        [NotifyParentProperty(true)]
        public double ArrowNeedleEndBaseWidth
            {
            get { return _ArrowNeedleEndBaseWidth; }
            set { _ArrowNeedleEndBaseWidth = value; }
            }

        private double _ArrowNeedleBeginToCenterDistance;
        [Category("Arrow")]
        [NotifyParentProperty(true)]
        public double ArrowNeedleBeginToCenterDistance
            {
            get { return _ArrowNeedleBeginToCenterDistance; }
            set { _ArrowNeedleBeginToCenterDistance = value; }
            }

        private double _ArrowNeedleEndToBorderDistance;
        [Category("Arrow")]
        [NotifyParentProperty(true)]
        public double ArrowNeedleEndToBorderDistance
            {
            get { return _ArrowNeedleEndToBorderDistance; }
            set { _ArrowNeedleEndToBorderDistance = value; }
            }

        /// <summary>
        /// The border size here and the center-dot sizes below are set in the constructor from
        /// float literals (1.5f and 6.5f), which widen to these doubles exactly.
        /// </summary>
        private double _ArrowNeedleBorderSize;
        [Category("Arrow")]
        [NotifyParentProperty(true)]
        public double ArrowNeedleBorderSize
            {
            get { return _ArrowNeedleBorderSize; }
            set { _ArrowNeedleBorderSize = value; }
            }

        private double _ArrowCenterDotRadius;
        [Category("Arrow")]
        [NotifyParentProperty(true)]
        public double ArrowCenterDotRadius
            {
            get { return _ArrowCenterDotRadius; }
            set { _ArrowCenterDotRadius = value; }
            }

        private double _ArrowCenterDotBorderSize;
        [Category("Arrow")]
        [NotifyParentProperty(true)]
        public double ArrowCenterDotBorderSize
            {
            get { return _ArrowCenterDotBorderSize; }
            set { _ArrowCenterDotBorderSize = value; }
            }

        private SerializableColor _ArrowNeedleColorEx;
        [Browsable(false)]
        public SerializableColor ArrowNeedleColorEx
            {
            get { return _ArrowNeedleColorEx; }
            set { _ArrowNeedleColorEx = value; }
            }

        [XmlIgnore]
        [Category("Arrow")]
        [NotifyParentProperty(true)]
        public Color ArrowNeedleColor
            {
            get { return _ArrowNeedleColorEx; }
            set { _ArrowNeedleColorEx = value; }
            }

        private SerializableColor _ArrowNeedleBorderColorEx;
        [Browsable(false)]
        public SerializableColor ArrowNeedleBorderColorEx
            {
            get { return _ArrowNeedleBorderColorEx; }
            set { _ArrowNeedleBorderColorEx = value; }
            }

        [XmlIgnore]
        [Category("Arrow")]
        [NotifyParentProperty(true)]
        public Color ArrowNeedleBorderColor
            {
            get { return _ArrowNeedleBorderColorEx; }
            set { _ArrowNeedleBorderColorEx = value; }
            }

        /// <summary>
        /// The field and the serialized property read ArrowCenterDor, while the grid property reads
        /// ArrowCenterDotColor. XmlSerializer names the element after this Ex property, so renaming
        /// it would leave values saved under the old name unread. The same holds for the border
        /// color pair below.
        /// </summary>
        private SerializableColor _ArrowCenterDorColorEx;
        [Browsable(false)]
        public SerializableColor ArrowCenterDorColorEx
            {
            get { return _ArrowCenterDorColorEx; }
            set { _ArrowCenterDorColorEx = value; }
            }

        [XmlIgnore]
        [Category("Arrow")]
        [NotifyParentProperty(true)]
        public Color ArrowCenterDotColor
            {
            get { return _ArrowCenterDorColorEx; }
            set { _ArrowCenterDorColorEx = value; }
            }

        private SerializableColor _ArrowCenterDorBorderColorEx;
        [Browsable(false)]
        public SerializableColor ArrowCenterDorBorderColorEx
            {
            get { return _ArrowCenterDorBorderColorEx; }
            set { _ArrowCenterDorBorderColorEx = value; }
            }

        [XmlIgnore]
        [Category("Arrow")]
        [NotifyParentProperty(true)]
        public Color ArrowCenterDotBorderColor
            {
            get { return _ArrowCenterDorBorderColorEx; }
            set { _ArrowCenterDorBorderColorEx = value; }
            }

        #endregion
        #region Border options

        private SerializableColor _BorderColorEx;
        [Browsable(false)]
        public SerializableColor BorderColorEx
            {
            get { return _BorderColorEx; }
            set { _BorderColorEx = value; }
            }

        [XmlIgnore]
        [Category("Border")]
        [NotifyParentProperty(true)]
        public Color BorderColor
            {
            get { return _BorderColorEx; }
            set { _BorderColorEx = value; }
            }

        /// <summary>
        /// Border width as a double. It starts at 1.5, with RoundedBorder true and
        /// BorderInnerMargin 0.0.
        /// </summary>
        private double _BorderSize;
        [Category("Border")]
        [NotifyParentProperty(true)]
        public double BorderSize
            {
            get { return _BorderSize; }
            set { _BorderSize = value; }
            }

        private bool _RoundedBorder;
        [Category("Border")]
        [NotifyParentProperty(true)]
        public bool RoundedBorder
            {
            get { return _RoundedBorder; }
            set { _RoundedBorder = value; }
            }

        private double _BorderInnerMargin;
        [Category("Border")]
        [NotifyParentProperty(true)]
        public double BorderInnerMargin
            {
            get { return _BorderInnerMargin; }
            set { _BorderInnerMargin = value; }
            }
        #endregion
        #region Bars Options

        /// <summary>
        /// Main bar color pair, grouped under _Bars in the grid. It starts at White.
        /// </summary>
        private SerializableColor _BarsColorEx;
        [Browsable(false)]
        public SerializableColor BarsColorEx
            {
            get { return _BarsColorEx; }
            set { _BarsColorEx = value; }
            }

        [XmlIgnore]
        [Category("_Bars")]
        [NotifyParentProperty(true)]
        public Color BarsColor
            {
            get { return _BarsColorEx; }
            set { _BarsColorEx = value; }
            }

        /// <summary>
        /// Bar count as an int with no check, so zero or negative counts are stored as given. It
        /// starts at 10.
        /// </summary>
        private int _NumBars;
        [Category("_Bars")]
        [NotifyParentProperty(true)]
        public int NumBars
            {
            get { return _NumBars; }
            set { _NumBars = value; }
            }

        private double _BarsSize;
        [Category("_Bars")]
        [NotifyParentProperty(true)]
        public double BarsSize
            {
            get { return _BarsSize; }
            set { _BarsSize = value; }
            }

        private double _BarsLength;
        [Category("_Bars")]
        [NotifyParentProperty(true)]
        public double BarsLength
            {
            get { return _BarsLength; }
            set { _BarsLength = value; }
            }

        private double _BarsInnerMargin;
        [Category("_Bars")]
        [NotifyParentProperty(true)]
        public double BarsInnerMargin
            {
            get { return _BarsInnerMargin; }
            set { _BarsInnerMargin = value; }
            }


        /// <summary>
        /// Sub-bar color pair, grouped under _SubBars. It starts at White.
        /// </summary>
        private SerializableColor _SubBarsColorEx;
        [Browsable(false)]
        public SerializableColor SubBarsColorEx
            {
            get { return _SubBarsColorEx; }
            set { _SubBarsColorEx = value; }
            }

        [XmlIgnore]
        [Category("_SubBars")]
        [NotifyParentProperty(true)]
        public Color SubBarsColor
            {
            get { return _SubBarsColorEx; }
            set { _SubBarsColorEx = value; }
            }

        /// <summary>
        /// Sub-bar count, kept apart from NumBars and also unchecked. It starts at 50.
        /// </summary>
        private int _NumSubBars;
        [Category("_SubBars")]
        [NotifyParentProperty(true)]
        public int NumSubBars
            {
            get { return _NumSubBars; }
            set { _NumSubBars = value; }
            }

        private double _SubBarsSize;
        [Category("_SubBars")]
        [NotifyParentProperty(true)]
        public double SubBarsSize
            {
            get { return _SubBarsSize; }
            set { _SubBarsSize = value; }
            }

        private double _SubBarsLength;
        [Category("_SubBars")]
        [NotifyParentProperty(true)]
        public double SubBarsLength
            {
            get { return _SubBarsLength; }
            set { _SubBarsLength = value; }
            }
        #endregion
        #region Gauge Options

        /// <summary>
        /// Start and stop angles are whole ints. Nothing here normalizes them into a 0 to 360 range
        /// or checks that the start exceeds the stop.
        /// </summary>
        private int _StartAngle;
        [Category("General")]
        [NotifyParentProperty(true)]
        public int StartAngle
            {
            get { return _StartAngle; }
            set { _StartAngle = value; }
            }

        private int _StopAngle;
        [Category("General")]
        [NotifyParentProperty(true)]
        public int StopAngle
            {
            get { return _StopAngle; }
            set { _StopAngle = value; }
            }

        /// <summary>
        /// The grid edits this PaddingF through the PaddingFConverter named by TypeConverter. The
        /// constructor creates it from the single value 4.5.
        /// </summary>
        private PaddingF _GaugeMargin;
        [Category("General")]
        [NotifyParentProperty(true)]
        [TypeConverter(typeof(PaddingFConverter))]
        public PaddingF GaugeMargin
            {
            get { return _GaugeMargin; }
            set { _GaugeMargin = value; }
            }

        /// <summary>
        /// Enum from BaseMeterAdv, serialized by member name. It starts at All.
        /// </summary>
        private BaseMeterAdv.GaugeQuadrant _VisibleQuadrant;
        [Category("General")]
        [NotifyParentProperty(true)]
        public BaseMeterAdv.GaugeQuadrant VisibleQuadrant
            {
            get { return _VisibleQuadrant; }
            set { _VisibleQuadrant = value; }
            }
        #endregion
        #region BottomValue Options

        /// <summary>
        /// The bottom value block starts hidden. Its height of 5 and right margin of 3 come from
        /// int literals that widen to double.
        /// </summary>
        private bool _BottomValueVisible;
        [Category("Value")]
        [NotifyParentProperty(true)]
        public bool BottomValueVisible
            {
            get { return _BottomValueVisible; }
            set { _BottomValueVisible = value; }
            }

        private double _BottomValueHeight;
        [Category("Value")]
        [NotifyParentProperty(true)]
        public double BottomValueHeight
            {
            get { return _BottomValueHeight; }
            set { _BottomValueHeight = value; }
            }

        private double _BottomValueRightMargin;
        [Category("Value")]
        [NotifyParentProperty(true)]
        public double BottomValueRightMargin
            {
            get { return _BottomValueRightMargin; }
            set { _BottomValueRightMargin = value; }
            }

        /// <summary>
        /// Back color and text color pairs for the bottom value. They start at White and Black.
        /// </summary>
        private SerializableColor _BottomValueBackColorEx;
        [Browsable(false)]
        public SerializableColor BottomValueBackColorEx
            {
            get { return _BottomValueBackColorEx; }
            set { _BottomValueBackColorEx = value; }
            }

        [XmlIgnore]
        [Category("Value")]
        [NotifyParentProperty(true)]
        public Color BottomValueBackColor
            {
            get { return _BottomValueBackColorEx; }
            set { _BottomValueBackColorEx = value; }
            }

        private SerializableColor _BottomValueColorEx;
        [Browsable(false)]
        public SerializableColor BottomValueColorEx
            {
            get { return _BottomValueColorEx; }
            set { _BottomValueColorEx = value; }
            }

        [XmlIgnore]
        [Category("Value")]
        [NotifyParentProperty(true)]
        public Color BottomValueColor
            {
            get { return _BottomValueColorEx; }
            set { _BottomValueColorEx = value; }
            }

        private SerializableFont _BottomValueFontEx;
        [Browsable(false)]
        public SerializableFont BottomValueFontEx
            {
            get
                {
                // Same lazy 9-pixel Segoe UI fallback as the other fonts. The constructor already
                // fills this field through BottomValueFont, so the fallback only matters after
                // null is stored later.
                if (_BottomValueFontEx == null) _BottomValueFontEx = (SerializableFont)new Font("Segoe UI", 9.0F, FontStyle.Regular, GraphicsUnit.Pixel);
                return _BottomValueFontEx;
                }
            set { _BottomValueFontEx = value; }
            }

        [XmlIgnore]
        [Category("Value")]
        [NotifyParentProperty(true)]
        public Font BottomValueFont
            {
            get
                {
                if (_BottomValueFontEx == null) _BottomValueFontEx = (SerializableFont)new Font("Segoe UI", 9.0F, FontStyle.Regular, GraphicsUnit.Pixel);
                return _BottomValueFontEx;
                }
            // The explicit cast here is how the plain Font that the constructor passes in becomes
            // the serializable field value.
            set { _BottomValueFontEx = (SerializableFont)value; }
            }

        private double _BottomValueSeparatorHeight;
        [Category("Value")]
        [NotifyParentProperty(true)]
        public double BottomValueSeparatorHeight
            {
            get { return _BottomValueSeparatorHeight; }
            set { _BottomValueSeparatorHeight = value; }
            }

        /// <summary>
        /// Separator color pair for the bottom value. It starts at White, and the separator height
        /// starts at 1.5.
        /// </summary>
        private SerializableColor _BottomValueSeparatorColorEx;
        [Browsable(false)]
        public SerializableColor BottomValueSeparatorColorEx
            {
            get { return _BottomValueSeparatorColorEx; }
            set { _BottomValueSeparatorColorEx = value; }
            }

        [XmlIgnore]
        [Category("Value")]
        [NotifyParentProperty(true)]
        public Color BottomValueSeparatorColor
            {
            get { return _BottomValueSeparatorColorEx; }
            set { _BottomValueSeparatorColorEx = value; }
            }
        #endregion

        /// <summary>
        /// Sets the starting values. XmlSerializer calls this before reading a file, so these
        /// values remain for any element the file lacks. UpgradeValue and Margin are not set and
        /// stay at their type defaults. Some colors are assigned through the Ex properties and
        /// others through the Color twins, and both paths write the same fields.
        /// </summary>
        public _AdvGaugeOptions()
            {
            // The quadrant is set first, then the hidden threshold settings, which start disabled
            // or at 1.0f.
            VisibleQuadrant = BaseMeterAdv.GaugeQuadrant.All;

            EnableChangeBackColor = false;
            ThChangeBackColor = 1.0f;
            HiThValue = 1.0f;
            LoThValue = 1.0f;

            StoreMax = false;

            // The default sweep spans 270 degrees: 225 - (-45) = 270.
            StartAngle = 225;
            StopAngle = -45;

            // Assigning a Color directly to an Ex property uses the same implicit
            // Color-to-SerializableColor conversion that the Color setters use.
            TextColorEx = Color.Black;
            ForeColorEx = Color.Black;
            BackColor_OverThEx = Color.Black;
            MaxValueArrowColorEx = Color.DarkRed;
            OverThGaugeBackColorEx = Color.Red;
            UnderThGaugeBackColorEx = Color.Red;
            OverThGaugeBackColor2ndEx = Color.Red;
            UnderThGaugeBackColor2ndEx = Color.Red;
            BackColorEx = Color.Gainsboro;
            OverThBackColorEx = Color.Red;
            UnderThBackColorEx = Color.Red;
            ValueColorEx = Color.Black;
            BarNumbersColorEx = Color.Black;
            // These fonts use the same Segoe UI, 9-pixel, regular settings as the getters'
            // fallback. A fresh object and one whose font field was later set to null therefore
            // hold fonts with the same settings.
            BarNumbersFontEx = (SerializableFont)new Font("Segoe UI", 9.0F, FontStyle.Regular, GraphicsUnit.Pixel);
            ValueFontEx = (SerializableFont)new Font("Segoe UI", 9.0F, FontStyle.Regular, GraphicsUnit.Pixel);

            EnableBackColorChanges = false;
            EnableMaxValueArrow = false;
            MaxValueReturnDelay = 200;

            GaugeMargin = new PaddingF(4.5);

            // Float literals such as 2.5f, 1.5f and 6.5f are exact in binary, so the double
            // properties receive exactly 2.5, 1.5 and 6.5.
            BarsSize = 2.5f;
            BarsColor = Color.White;
            NumBars = 10;
            BarsInnerMargin = 6.5;
            BarsLength = 6.5;

            SubBarsSize = 1.5f;
            SubBarsLength = 7.5;
            SubBarsColor = Color.White;
            NumSubBars = 50;

            BorderSize = 1.5;
            BorderColor = Color.White;
            RoundedBorder = true;
            BorderInnerMargin = 0.0;

            // The gauge fill pair starts at DarkRed and Maroon, set through the Color properties.
            GaugeBackColor = Color.DarkRed;
            GaugeBackColor2nd = Color.Maroon;

            GaugeExtension = 6.5f;


            // Arrow defaults: the base widths are 8.5 and 1.5, the distances 3.0 and 9.0, and the
            // border and center-dot sizes widen from float literals. All values are stored
            // unchanged.
            ArrowNeedleBeginBaseWidth = 8.5;
            ArrowNeedleEndBaseWidth = 1.5;
            ArrowNeedleBeginToCenterDistance = 3.0;
            ArrowNeedleEndToBorderDistance = 9.0;
            ArrowNeedleBorderSize = 1.5f;
            ArrowNeedleBorderColor = Color.Maroon;
            ArrowCenterDotColor = Color.Black;
            ArrowCenterDotRadius = 6.5f;
            ArrowNeedleColor = Color.Red;
            ArrowCenterDotBorderSize = 1.5f;
            ArrowCenterDotBorderColor = Color.DimGray;
            ValueToCenterMargin = 8.5;
            // DisplayValueMode starts at Max, and StoreMax is assigned false again here, so it
            // stays false.
            DisplayValueMode = BaseMeterAdv.DisplayValueModes.Max;
            StoreMax = false;
            BottomValueVisible = false;
            BottomValueHeight = 5;
            BottomValueRightMargin = 3;
            BottomValueBackColor = Color.White;
            BottomValueColor = Color.Black;
            // A plain Font goes through the BottomValueFont setter, whose explicit cast turns it
            // into the SerializableFont kept in the field.
            BottomValueFont = new Font("Segoe UI", 9.0F, FontStyle.Regular, GraphicsUnit.Pixel);
            BottomValueSeparatorHeight = 1.5f;
            BottomValueSeparatorColor = Color.White;
            }
        }
    }
