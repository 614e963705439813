/*
 * Holds the layout and styling settings for a configurable custom panel form and exposes them both
 * to a Windows Forms property grid and to XML serialization. FormConfigCustomPanel owns one
 * CustomPanelOptions. That object carries panel-wide colours, a background image and grid and
 * margin values, plus a PanelItemCollection of PanelItem entries; each entry is tied to a tree
 * node and holds text and data control positions, sizes, fonts and colours. Colors and fonts are
 * exposed twice over one backing field: an XmlIgnore property for the grid and a hidden Ex twin
 * for serialization. The background image is turned into base64 text for the same purpose. Cloning
 * runs from the form config to its options and then to every item, so a copy gets new option and
 * item objects.
 */
using System;
using System.Text;
using System.Drawing;
using System.Windows.Forms;
using System.Xml.Serialization;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.IO;
using System.Drawing.Design;

using CommonLib;

namespace MyApp.FormConfig
{
    /// <summary>
    /// Serializable configuration for the custom panel form. The default title and a fresh options
    /// object are set only by the three-argument constructor; the parameterless one leaves both to
    /// the base class and to the lazy getter below.
    /// </summary>
    [Serializable()]
    public class FormConfigCustomPanel : FormConfigBase
    {
        private CustomPanelOptions _CurrentCustomPanelOptions;

        /// <summary>
        /// One menu entry shared by every instance of this class; the field is public, static and
        /// not readonly, so any code can reassign it.
        /// </summary>
        public static MenuInfo MyMenuInfo = new MenuInfo("Custom Panel");
        protected const String _DEFAULT_TITLE = "Custom Panel";

        public CustomPanelOptions CurrentCustomPanelOptions
        {
            get
            {
                // Lazy creation means readers never get null here, even on an object built by the
                // parameterless constructor before any options were assigned. Assigning null
                // through the setter just makes the next read build fresh defaults.
                if (_CurrentCustomPanelOptions == null) _CurrentCustomPanelOptions = new CustomPanelOptions();

                return _CurrentCustomPanelOptions;
            }
            set { _CurrentCustomPanelOptions = value; }
        }
        /// <summary>
        /// Gives serializers and reflection a parameterless way to build the object. It sets no
        /// title and leaves the options field null, relying on the lazy getter.
        /// </summary>
        public FormConfigCustomPanel()
        {
        }
        public FormConfigCustomPanel(int form_id, string page_key, int p_container_width)
            : base(form_id, page_key, p_container_width)
        {
            // The default title is applied only on this path; objects built with the parameterless
            // constructor keep whatever title the base class gives them.
            Title = _DEFAULT_TITLE;
            CurrentCustomPanelOptions = new CustomPanelOptions();
        }

        public override object Clone()
        {
            FormConfigCustomPanel result = (FormConfigCustomPanel)base.Clone();
            // Whatever base.Clone did with the options reference, the copy is then given its own
            // cloned CustomPanelOptions. Adding or removing panel items on the copy therefore does
            // not change the original's collection.
            result.CurrentCustomPanelOptions = (CustomPanelOptions)this.CurrentCustomPanelOptions.Clone();
            return result;
        }
        /// <summary>
        /// Panel-wide settings shown in the property grid under their Category groups, together
        /// with the item collection. The constructor gives every property a starting value, and
        /// Clone depends on that before it copies values over.
        /// </summary>
        [Serializable()]
        public class CustomPanelOptions : ICloneable, IFormConfigOptions
        {
            /// <summary>
            /// Starts as an empty collection from the constructor; the setter stores whatever it is
            /// given, null included.
            /// </summary>
            PanelItemCollection _PanelItems;
            /// <summary>
            /// PanelItemCollectionExpandable makes the grid show the collection as one
            /// comma-separated line of node labels. That line expands into one row per item through
            /// the collection's custom type descriptor.
            /// </summary>
            [Category("General")]
            [TypeConverter(typeof(PanelItemCollectionExpandable))]
            public PanelItemCollection PanelItems
            {
                get { return _PanelItems; }
                set { _PanelItems = value; }
            }

            /// <summary>
            /// Excluded from XML; PanelBackgroundImageEx carries the image instead, and
            /// NotifyParentProperty lets the grid refresh the parent row when it changes.
            /// </summary>
            [XmlIgnore()]
            [Category("General"), NotifyParentProperty(true)]
            public Bitmap PanelBackgroundImage { get; set; }
            /// <summary>
            /// Hidden, serialized form of the background image: the image encoded as PNG and then
            /// as base64 text. The getter turns a null image into the empty string, and the setter
            /// turns the empty string back into null.
            /// </summary>
            [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
            public string PanelBackgroundImageEx
            {
                get 
                {
                    if (PanelBackgroundImage == null) return "";

                    string result;
                    using (MemoryStream stream = new MemoryStream())
                    {
                        // The image is re-encoded as PNG whatever format it was loaded from, so
                        // the stored text is PNG data after any round trip.
                        PanelBackgroundImage.Save(stream, System.Drawing.Imaging.ImageFormat.Png);
                        result = Convert.ToBase64String(stream.ToArray()); 
                    }
                    return result;
                }
                set
                {
                    // Only the exact empty string clears the image. Any other value, null
                    // included, goes to Convert.FromBase64String, and that call or the Bitmap
                    // constructor throws if the text is not valid base64 of an image.
                    if (value == "")
                        PanelBackgroundImage = null;
                    else
                        using (MemoryStream stream = new MemoryStream(Convert.FromBase64String(value)))
                        using (Bitmap loaded = new Bitmap(stream))
                        {
                            // Copying into a new Bitmap detaches the result from the memory
                            // stream. A Bitmap read from a stream needs that stream kept open, and
                            // here both the stream and the loaded bitmap are disposed when the
                            // using blocks end.
                            PanelBackgroundImage = new Bitmap(loaded);
                        }
                }
            }

            [Category("General"), NotifyParentProperty(true)]
            public ImageLayout PanelBackgroundImageLayout { get; set; }

            /// <summary>
            /// One backing field serves both PanelBackColorEx and PanelBackColor. Plain Color
            /// values are assigned to it and read from it, which relies on conversions that
            /// SerializableColor provides.
            /// </summary>
            SerializableColor _PanelBackColor;
            /// <summary>
            /// Serialized but hidden from the grid, while PanelBackColor is shown in the grid and
            /// skipped by XML serialization. Both read and write the same field, so they always
            /// agree.
            /// </summary>
            [Browsable(false)]
            public SerializableColor PanelBackColorEx
            {
                get { return _PanelBackColor; }
                set { _PanelBackColor = value; }
            }
            [Category("General")]
            [XmlIgnore()]
            public Color PanelBackColor
            {
                get { return _PanelBackColor; }
                set { _PanelBackColor = value; }
            }

            [Category("General")]
            public double AnchorValue { get; set; }        

            [Category("General")]
            public bool AlignToGrid { get; set; }
            [Category("General")]
            public double GridValue { get; set; }

            [Category("Panel Paddings")]
            public double PanelPaddingLeft { get; set; }
            [Category("Panel Paddings")]
            public double PanelPaddingTop { get; set; }

            [Category("Data Controls Margins")]
            public double DataControlsMarginLeft { get; set; }
            [Category("Data Controls Margins")]
            public double DataControlsMarginTop { get; set; }

            [Category("Text Controls Margins")]
            public double TextControlsMarginLeft { get; set; }
            [Category("Text Controls Margins")]
            public double TextControlsMarginTop { get; set; }

            [Category("Options"), Browsable(false), NotifyParentProperty(true)]
            public int UpgradeValue { get; set; }

            #region Constructors - Events - Methods

            /// <summary>
            /// Raised only by the handler that PanelItemCollectionEditor attaches in its dialog.
            /// That handler finds this options object through the editor's context.
            /// </summary>
            public event EventHandler CollectionChanged;
            public CustomPanelOptions()
            {
                _PanelItems = new PanelItemCollection();
                _PanelBackColor = Color.Azure;
                PanelBackgroundImage = null;
                PanelBackgroundImageLayout = ImageLayout.None;
                AlignToGrid = true;
                GridValue = 4;
                AnchorValue = 32;
                PanelPaddingLeft = 4;
                PanelPaddingTop = 4;
                DataControlsMarginLeft = 0;
                DataControlsMarginTop = 0;
                TextControlsMarginLeft = 7;
                TextControlsMarginTop = 7; 
                UpgradeValue = 0;
            }

            #endregion

            #region ICloneable Members
            public object Clone()
            {
                // Starts from a default-built object; Reflection.CopyProperties then copies this
                // object's properties onto it, skipping PanelItems by name because that collection
                // is rebuilt below.
                CustomPanelOptions result = new CustomPanelOptions();
                Reflection.CopyProperties(this, result, new string[] { "PanelItems" });

                // Builds a new collection of cloned items. With three items, the copy holds three
                // new PanelItem objects in the same order, and adding or removing items on either
                // side leaves the other collection alone.
                result.PanelItems = new PanelItemCollection();

                foreach (PanelItem item in this.PanelItems)
                {
                    PanelItem copy_item = (PanelItem)item.Clone();
                    result.PanelItems.Add(copy_item);
                }

                return result;
            }

            #endregion


            /// <summary>
            /// Converter for a single PanelItem. Its collapsed grid text is the item's ToString:
            /// the node label, or the empty string when Node is null. All other conversions and the
            /// expandable child rows come from ExpandableObjectConverter.
            /// </summary>
            internal class PanelItemExpandable : ExpandableObjectConverter
            {
                public override object ConvertTo(ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value, Type destType)
                {
                    if (((destType == typeof(string)) && (value is PanelItem)))
                    {
                        return (((PanelItem)value).ToString());
                    }
                    return base.ConvertTo(context, culture, value, destType);
                }
            }

            internal class PanelItemCollectionExpandable : ExpandableObjectConverter
            {
                public override object ConvertTo(ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value, Type destType)
                {
                    // Joins the node labels of all items with a comma and a space. Items labelled
                    // A, B and C give "A, B, C", and an empty collection gives the empty string.
                    if ((destType == typeof(string)) && (value is PanelItemCollection))
                    {
                        String result = "";

                        foreach (PanelItem item in ((PanelItemCollection)value))
                        {
                            // The separator is added only when result already holds text, so there
                            // is never a leading comma. If the first label is empty, result stays
                            // empty and the next label also gets no separator.
                            if (result != "") result += ", ";
                            result += item.Node.Label;
                        }

                        return result;
                    }
                    return base.ConvertTo(context, culture, value, destType);
                }
            }

            /// <summary>
            /// One entry on the panel, tied to a tree node. Equality compares node labels only.
            /// Positions and sizes are plain doubles, and styling for the text control and for the
            /// numeric, label, combo and check box data controls is grouped by Category for the
            /// grid.
            /// </summary>
            [TypeConverter(typeof(PanelItemExpandable))]
            [Serializable()]
            public class PanelItem : System.IEquatable<PanelItem>, IFormConfigOptions, System.ICloneable
            {
                /// <summary>
                /// ReadOnly only stops the grid from editing the node; code can still assign it
                /// through the public setter.
                /// </summary>
                [Category("General")]
                [NotifyParentProperty(true), ReadOnly(true)]
                public ASAP2Lib.ASAP2_SectionsForm.TreeNode Node { get; set; }

                [Category("General")]
                [NotifyParentProperty(true)]
                public string Note { get; set; }

                [Category("General")]
                [NotifyParentProperty(true)]
                public bool Hexadecimal { get; set; }

                [Category("Text Control _Location")]
                [NotifyParentProperty(true)]
                public double TextLocationX { get; set; }
                [Category("Text Control _Location")]
                [NotifyParentProperty(true)]
                public double TextLocationY { get; set; }

                [Category("Data Control _Location")]
                [NotifyParentProperty(true)]
                public double DataLocationX { get; set; }
                [Category("Data Control _Location")]
                [NotifyParentProperty(true)]
                public double DataLocationY { get; set; }

                [Category("Data Control _Size")]
                [NotifyParentProperty(true)]
                public double DataWidth { get; set; }
                [Category("Data Control _Size")]
                [NotifyParentProperty(true)]
                public double DataHeight { get; set; }

                public void SetTextLocation(PointF p)
                {
                    TextLocationX = p.X;
                    TextLocationY = p.Y;
                }
                public void SetDataLocation(PointF p)
                {
                    DataLocationX = p.X;
                    DataLocationY = p.Y;
                }
                public void SetDataSize(SizeF s)
                {
                    DataWidth = s.Width;
                    DataHeight = s.Height;
                }
                /// <summary>
                /// All the Set helpers copy float PointF and SizeF values into double properties.
                /// SetDataRectangle does what SetDataLocation and SetDataSize do together, in one
                /// call.
                /// </summary>
                public void SetDataRectangle(PointF p, SizeF s)
                {
                    DataLocationX = p.X;
                    DataLocationY = p.Y;
                    DataWidth = s.Width;
                    DataHeight = s.Height;
                }

                /// <summary>
                /// Lazily defaulted: both TextFontEx and TextFont fall back to DEFAULT_TEXT_FONT
                /// when the field is null. Assigning null therefore means the next read returns a
                /// new default font instead of null.
                /// </summary>
                SerializableFont _TextFont;
                [Browsable(false)]
                public SerializableFont TextFontEx
                {
                    get { if (_TextFont == null) _TextFont = DEFAULT_TEXT_FONT(); return _TextFont; }
                    set { _TextFont = value; }
                }
                [XmlIgnore()]
                [Category("Text Control"), NotifyParentProperty(true)]
                public Font TextFont
                {
                    // Hands out the stored SerializableFont as a Font and stores an assigned Font
                    // as a SerializableFont, relying on conversions between the two types.
                    get { if (_TextFont == null) _TextFont = DEFAULT_TEXT_FONT(); return _TextFont; }
                    set { _TextFont = value; }
                }

                /// <summary>
                /// Unlike the fonts, the colour backing fields have no lazy default. Their starting
                /// values come from Init_DefaultSizes, which both constructors call.
                /// </summary>
                SerializableColor _TextBackColor;
                [Browsable(false)]
                public SerializableColor TextBackColorEx
                {
                    get { return _TextBackColor; }
                    set { _TextBackColor = value; }
                }
                [XmlIgnore()]
                [Category("Text Control"), NotifyParentProperty(true)]
                public Color TextBackColor
                {
                    get { return _TextBackColor; }
                    set { _TextBackColor = value; }
                }

                SerializableColor _TextForeColor;
                [Browsable(false)]
                public SerializableColor TextForeColorEx
                {
                    get { return _TextForeColor; }
                    set { _TextForeColor = value; }

                }
                [XmlIgnore()]
                [Category("Text Control"), NotifyParentProperty(true)]
                public Color TextForeColor
                {
                    get { return _TextForeColor; }
                    set { _TextForeColor = value; }
                }

                /// <summary>
                /// PaddingFConverter controls how this padding is shown and edited in the grid;
                /// Init_DefaultSizes gives it PaddingF(7, 2, 7, 7).
                /// </summary>
                [Category("Text Control"), NotifyParentProperty(true)]
                [TypeConverter(typeof(PaddingFConverter))]
                public PaddingF TextPadding { get; set; }

                [Category("Text Control"), NotifyParentProperty(true)]
                public double TextHelpSpace { get; set; }

                SerializableFont _DataFont;
                [Browsable(false)]
                public SerializableFont DataFontEx
                {
                    get { if (_DataFont == null) _DataFont = DEFAULT_DATA_FONT(); return _DataFont; }
                    set { _DataFont = value; }
                }
                [XmlIgnore()]
                [Category("Data Control"), NotifyParentProperty(true)]
                public Font DataFont
                {
                    get { if (_DataFont == null) _DataFont = DEFAULT_DATA_FONT(); return _DataFont; }
                    set { _DataFont = value; }
                }

                SerializableColor _DataBackColor;
                [Browsable(false)]
                public SerializableColor DataBackColorEx
                {
                    get { return _DataBackColor; }
                    set { _DataBackColor = value; }
                }
                [XmlIgnore()]
                [Category("Data Control"), NotifyParentProperty(true)]
                public Color DataBackColor
                {
                    get { return _DataBackColor; }
                    set { _DataBackColor = value; }
                }

                SerializableColor _DataForeColor;
                [Browsable(false)]
                public SerializableColor DataForeColorEx
                {
                    get { return _DataForeColor; }
                    set { _DataForeColor = value; }
                }
                [XmlIgnore()]
                [Category("Data Control"), NotifyParentProperty(true)]
                public Color DataForeColor
                {
                    get { return _DataForeColor; }
                    set { _DataForeColor = value; }
                }

                [Category("Data Control Numeric"), NotifyParentProperty(true)]
                public HorizontalAlignment NumericUpDownAlignment { get; set; }
                [Category("Data Control Numeric"), NotifyParentProperty(true)]
                public BorderStyle NumericUpDownBorderStyle { get; set; }

                [Category("Data Control Label"), NotifyParentProperty(true)]
                public ContentAlignment LabelAlignment { get; set; }

                SerializableColor _LabelBorderColor;
                [Browsable(false)]
                public SerializableColor LabelBorderColorEx
                {
                    get { return _LabelBorderColor; }
                    set { _LabelBorderColor = value; }
                }
                [XmlIgnore()]
                [Category("Data Control Label"), NotifyParentProperty(true)]
                public Color LabelBorderColor
                {
                    get { return _LabelBorderColor; }
                    set { _LabelBorderColor = value; }
                }

                [Category("Data Control Label"), NotifyParentProperty(true)]
                public float LabelBorderSize { get; set; }

                /// <summary>
                /// Hidden from the grid, unlike the other label border settings; it starts at
                /// DEFAULT_LABEL_BORDER_RADIUS, which is 0.
                /// </summary>
                [Browsable(false)]
                public int LabelBorderRadius { get; set; }

                [Category("Data Control Combo"), NotifyParentProperty(true)]
                public FlatStyle ComboBoxFlatStyle { get; set; }

                [Category("Data Control Check"), NotifyParentProperty(true)]
                public bool CheckBoxFillBackColor { get; set; }

                SerializableColor _CheckBoxBackColorOnDisable;
                [Browsable(false)]
                public SerializableColor CheckBoxBackColorOnDisableEx
                {
                    get { return _CheckBoxBackColorOnDisable; }
                    set { _CheckBoxBackColorOnDisable = value; }
                }
                [XmlIgnore()]
                [Category("Data Control Check"), NotifyParentProperty(true)]
                public Color CheckBoxBackColorOnDisable
                {
                    get { return _CheckBoxBackColorOnDisable; }
                    set { _CheckBoxBackColorOnDisable = value; }
                }

                SerializableColor _CheckBoxBackColorOnFalse;
                [Browsable(false)]
                public SerializableColor CheckBoxBackColorOnFalseEx
                {
                    get { return _CheckBoxBackColorOnFalse; }
                    set { _CheckBoxBackColorOnFalse = value; }
                }
                [XmlIgnore()]
                [Category("Data Control Check"), NotifyParentProperty(true)]
                public Color CheckBoxBackColorOnFalse
                {
                    get { return _CheckBoxBackColorOnFalse; }
                    set { _CheckBoxBackColorOnFalse = value; }
                }

                SerializableColor _CheckBoxBackColorOnTrue;
                [Browsable(false)]
                public SerializableColor CheckBoxBackColorOnTrueEx
                {
                    get { return _CheckBoxBackColorOnTrue; }
                    set { _CheckBoxBackColorOnTrue = value; }
                }
                [XmlIgnore()]
                [Category("Data Control Check"), NotifyParentProperty(true)]
                public Color CheckBoxBackColorOnTrue
                {
                    get { return _CheckBoxBackColorOnTrue; }
                    set { _CheckBoxBackColorOnTrue = value; }
                }


                SerializableColor _CheckBoxBorderColor;
                [Browsable(false)]
                public SerializableColor CheckBoxBorderColorEx
                {
                    get { return _CheckBoxBorderColor; }
                    set { _CheckBoxBorderColor = value; }
                }
                [XmlIgnore()]
                [Category("Data Control Check"), NotifyParentProperty(true)]
                public Color CheckBoxBorderColor
                {
                    get { return _CheckBoxBorderColor; }
                    set { _CheckBoxBorderColor = value; }
                }
                [Category("Data Control Check"), NotifyParentProperty(true)]
                public float CheckBoxBorderSize { get; set; }

                [Category("Data Control Check Msg"), NotifyParentProperty(true)]
                public string CheckBoxWarningMessageOnFalse { get; set; }
                [Category("Data Control Check Msg"), NotifyParentProperty(true)]
                public string CheckBoxWarningMessageOnTrue { get; set; }


                /// <summary>
                /// Default fonts are Arial Bold measured in millimetres, 10 for text and 11 for
                /// data. Each call builds a new Font, so every item gets its own instance.
                /// </summary>
                public static SerializableFont DEFAULT_TEXT_FONT() { return new SerializableFont(new Font("Arial", 10, FontStyle.Bold, GraphicsUnit.Millimeter)); }
                public static SerializableFont DEFAULT_DATA_FONT() { return new SerializableFont(new Font("Arial", 11, FontStyle.Bold, GraphicsUnit.Millimeter)); }

                public static Size DEFAULT_TEXT_SIZE() { return new Size(34, 35); }
                public static Size DEFAULT_DATA_SIZE() { return new Size(28, 35); }

                /// <summary>
                /// Colour defaults used by Init_DefaultSizes: the text control gets a transparent
                /// background with black text, and the data control gets white with black.
                /// </summary>
                public static Color DEFAULT_DATA_BACK_COLOR() { return Color.White; }
                public static Color DEFAULT_DATA_FORE_COLOR() { return Color.Black; }
                public static Color DEFAULT_TEXT_BACK_COLOR() { return Color.Transparent; }
                public static Color DEFAULT_TEXT_FORE_COLOR() { return Color.Black; }


                public static HorizontalAlignment DEFAULT_NUMUPDOWN_ALIGNMENT() { return HorizontalAlignment.Right; }
                public static BorderStyle DEFAULT_NUMUPDOWN_BORDERSTYLE() { return BorderStyle.FixedSingle; }

                public static ContentAlignment DEFAULT_LABEL_ALIGNMENT() { return ContentAlignment.MiddleCenter; }
                public static Color DEFAULT_LABEL_BORDER_COLOR() { return Color.Black; }
                public static float DEFAULT_LABEL_BORDER_SIZE() { return 1f; }
                public static int DEFAULT_LABEL_BORDER_RADIUS() { return 0; }

                public static FlatStyle DEFAULT_COMBOBOX_FLATSTYLE() { return FlatStyle.System; }

                public event EventHandler CollectionChanged;

                /// <summary>
                /// Used by Clone and by anything that builds items without arguments. It gives no
                /// node and an empty note, puts the text control at (35, 1) and the data control at
                /// (1, 1), and sizes the data control 34 by 44.
                /// </summary>
                public PanelItem()
                {
                    Node = null;
                    Note = "";
                    Init_DefaultSizes(new Point(35, 1), new Point(1, 1), new Size(34, 44));
                }
                /// <summary>
                /// Note starts as the node's label and can be edited separately later. The node
                /// must not be null, because its Label is read here.
                /// </summary>
                public PanelItem(ASAP2Lib.ASAP2_SectionsForm.TreeNode node, Point text_location, Point data_location, Size data_size)
                {
                    Node = node;
                    Note = node.Label;
                    Init_DefaultSizes(text_location, data_location, data_size);
                }
                /// <summary>
                /// Sets every property except Node and Note, placing the controls from the
                /// arguments; integer Point and Size values widen into the double properties. Fonts
                /// and colours are written straight to the backing fields, so the lazy font getters
                /// are never involved. The check box colours and border start at fixed values.
                /// </summary>
                private void Init_DefaultSizes(Point text_location, Point data_location, Size data_size)
                {
                    _TextFont = DEFAULT_TEXT_FONT();
                    _DataFont = DEFAULT_DATA_FONT();
                    _TextBackColor = DEFAULT_TEXT_BACK_COLOR();
                    _TextForeColor = DEFAULT_TEXT_FORE_COLOR();
                    _DataBackColor = DEFAULT_DATA_BACK_COLOR();
                    _DataForeColor = DEFAULT_DATA_FORE_COLOR();
                    TextPadding = new PaddingF(7, 2, 7, 7);
                    TextHelpSpace = 14;
                    Hexadecimal = false;
                    TextLocationX = text_location.X;
                    TextLocationY = text_location.Y;
                    DataLocationX = data_location.X;
                    DataLocationY = data_location.Y;
                    DataWidth = data_size.Width;
                    DataHeight = data_size.Height;
                    NumericUpDownAlignment = DEFAULT_NUMUPDOWN_ALIGNMENT();
                    NumericUpDownBorderStyle = DEFAULT_NUMUPDOWN_BORDERSTYLE();
                    LabelAlignment = DEFAULT_LABEL_ALIGNMENT();
                    LabelBorderColor = DEFAULT_LABEL_BORDER_COLOR();
                    LabelBorderSize = DEFAULT_LABEL_BORDER_SIZE();
                    LabelBorderRadius = DEFAULT_LABEL_BORDER_RADIUS();
                    ComboBoxFlatStyle = DEFAULT_COMBOBOX_FLATSTYLE();
                    CheckBoxFillBackColor = true;
                    CheckBoxBackColorOnDisable = Color.LightGray;
                    CheckBoxBackColorOnFalse = Color.FromArgb(165, 34, 34);
                    CheckBoxBackColorOnTrue = Color.FromArgb(58, 168, 58);
                    CheckBoxBorderColor = Color.DarkGray;
                    CheckBoxBorderSize = 1f;
                    CheckBoxWarningMessageOnFalse = "";
                    CheckBoxWarningMessageOnTrue = "";
                }

                #region IEquatable<PanelItem> Members

                /// <summary>
                /// Two items are equal when their nodes have the same label, whatever their
                /// positions or styling. Collection.Contains and Collection.IndexOf(PanelItem) use
                /// this through the default equality comparer, so both items need a non-null Node.
                /// </summary>
                public bool Equals(PanelItem other)
                {
                    if (other == null) return false;
                    return this.Node.Label == other.Node.Label;
                }

                #endregion 

                #region ICloneable Members

                public object Clone()
                {
                    // Starts from a default-built item; Reflection.CopyProperties then copies this
                    // item's properties onto it, passing no exclusion list.
                    PanelItem result = new PanelItem();

                    Reflection.CopyProperties(this, result, null);

                    return result;
                }

                #endregion


                /// <summary>
                /// Gives the node label, or the empty string when there is no node. This text is
                /// the collapsed grid text and also the name of the item's property descriptor.
                /// </summary>
                public override string ToString()
                {
                    if (Node == null) return "";

                    StringBuilder result = new StringBuilder();
                    result.Append(Node.Label);
                    return result.ToString();
                }
            }

            /// <summary>
            /// Collection editor opened for PanelItemCollection through its Editor attribute. It
            /// changes the standard dialog by reaching into its controls by position.
            /// </summary>
            public class PanelItemCollectionEditor : CollectionEditor
            {
                public PanelItemCollectionEditor(Type type) : base(type)
                {
                }

                protected override CollectionForm CreateCollectionForm()
                {
                    CollectionForm frm = base.CreateCollectionForm(); 
                    
                    // The dialog's nested layout is reached by index. The as casts and null checks
                    // skip a step whenever the control at a position is not the expected type.
                    TableLayoutPanel tableLayoutPanel1 = frm.Controls[0] as TableLayoutPanel;
                    if (tableLayoutPanel1 != null)
                    {
                        TableLayoutPanel tableLayoutPanel2 = tableLayoutPanel1.Controls[1] as TableLayoutPanel;
                        if (tableLayoutPanel2 != null)
                        {
                            // Hides the first two buttons of the second nested table, but only
                            // when that table holds more than one control.
                            if (tableLayoutPanel2.Controls.Count > 1)
                            {
                                Button BT = tableLayoutPanel2.Controls[0] as Button;
                                if (BT != null) BT.Visible = false;
                                BT = tableLayoutPanel2.Controls[1] as Button;
                                if (BT != null) BT.Visible = false;
                            }
                        }

                        // The count check stops the lookup at index 22 from throwing when the
                        // outer table has fewer controls. If a table is found there, Add_Click is
                        // attached to its first button.
                        tableLayoutPanel2 = tableLayoutPanel1.Controls.Count > 22 ? tableLayoutPanel1.Controls[22] as TableLayoutPanel : null;
                        if (tableLayoutPanel2 != null)
                        {
                            if (tableLayoutPanel2.Controls.Count > 1)
                            {
                                Button BT = tableLayoutPanel2.Controls[0] as Button;
                                if (BT != null)
                                {
                                    BT.Click += new EventHandler(Add_Click);
                                }
                            }
                        }
                    }
                    return frm;
                }
                /// <summary>
                /// Raises CollectionChanged on the CustomPanelOptions being edited, which it finds
                /// through Context.Instance. The cast throws if this editor serves a property on
                /// another type, and the null-conditional call skips raising when there are no
                /// subscribers.
                /// </summary>
                void Add_Click(object sender, EventArgs e)
                {
                    ((CustomPanelOptions)Context.Instance).CollectionChanged?.Invoke(this, new EventArgs());
                }
            }

            /// <summary>
            /// RefreshProperties.All makes the grid query all properties again after a change, so
            /// the per-item rows from GetProperties are rebuilt. The Editor attribute opens
            /// PanelItemCollectionEditor for this collection.
            /// </summary>
            [Serializable()]
            [RefreshProperties(RefreshProperties.All)]
            [Editor(typeof(PanelItemCollectionEditor), typeof(UITypeEditor))]
            public class PanelItemCollection : Collection<PanelItem>, ICustomTypeDescriptor
            {
                public PanelItemCollection()
                    : base()
                {
                }
                /// <summary>
                /// Matches by node label only. It builds a throwaway item for the node and lets
                /// Contains compare it with Equals, so a different node object with the same label
                /// counts as present. The node must be non-null.
                /// </summary>
                public bool ContainsNode(ASAP2Lib.ASAP2_SectionsForm.TreeNode node)
                {
                    PanelItem item = new PanelItem(node, new Point(0, 0), new Point(0, 0), new Size(0, 0));
                    return base.Contains(item);
                }
                /// <summary>
                /// Removes only the first item whose node label matches, and does nothing when no
                /// item matches. Every item checked before the match needs a non-null Node.
                /// </summary>
                public void RemoveByLabel(String p_label)
                {
                    for (int i = 0; i < this.Count; i++)
                    {
                        if (base[i].Node.Label == p_label)
                        {
                            RemoveAt(i);
                            break;
                        }
                    }
                }
                /// <summary>
                /// Label lookup that returns the first matching index, or -1. It is an overload
                /// next to Collection.IndexOf(PanelItem), so a string argument picks this version.
                /// </summary>
                public int IndexOf(string p_label)
                {
                    for (int i = 0; i < this.Count; i++)
                    {
                        if (base[i].Node.Label == p_label)
                        {
                            return i;
                        }
                    }
                    return -1;
                }

                #region ICustomTypeDescriptor Members
                /// <summary>
                /// Each TypeDescriptor call here passes true for noCustomTypeDesc. That makes it
                /// read the type's own metadata instead of calling back into this implementation,
                /// which would otherwise recurse.
                /// </summary>
                public string GetClassName()
                {
                    return TypeDescriptor.GetClassName(this, true);
                }

                public AttributeCollection GetAttributes()
                {
                    return TypeDescriptor.GetAttributes(this, true);
                }

                public string GetComponentName()
                {
                    return TypeDescriptor.GetComponentName(this, true);
                }

                public TypeConverter GetConverter()
                {
                    return TypeDescriptor.GetConverter(this, true);
                }

                public EventDescriptor GetDefaultEvent()
                {
                    return TypeDescriptor.GetDefaultEvent(this, true);
                }

                public PropertyDescriptor GetDefaultProperty()
                {
                    return TypeDescriptor.GetDefaultProperty(this, true);
                }

                public object GetEditor(Type editorBaseType)
                {
                    return TypeDescriptor.GetEditor(this, editorBaseType, true);
                }

                public EventDescriptorCollection GetEvents(Attribute[] attributes)
                {
                    return TypeDescriptor.GetEvents(this, attributes, true);
                }

                public EventDescriptorCollection GetEvents()
                {
                    return TypeDescriptor.GetEvents(this, true);
                }

                /// <summary>
                /// The collection itself owns every per-item descriptor that GetProperties returns.
                /// </summary>
                public object GetPropertyOwner(PropertyDescriptor pd)
                {
                    return this;
                }

                /// <summary>
                /// When the caller passes an attribute filter, this returns the same per-item
                /// entries built by the overload without parameters.
                /// </summary>
                public PropertyDescriptorCollection GetProperties(Attribute[] attributes)
                {
                    return GetProperties();
                }

                /// <summary>
                /// Builds one descriptor per item at call time, so the grid shows each item as its
                /// own row, and an empty collection gives an empty set. For example, two items
                /// whose nodes are labelled X and Y give descriptors named X and Y, each shown with
                /// that item's Note.
                /// </summary>
                public PropertyDescriptorCollection GetProperties()
                {
                    PropertyDescriptorCollection pdc = new PropertyDescriptorCollection(null);
                    for (int i = 0; i < Count; i++)
                    {
                        PanelItemCollectionPropertyDescriptor pd = new PanelItemCollectionPropertyDescriptor(this, this[i]);
                        pdc.Add(pd);
                    }
                    return pdc;
                }
                #endregion
            }

            /// <summary>
            /// Stands for one item in the grid. GetValue returns the item it was built with,
            /// whatever component is passed, while SetValue and ResetValue do nothing. Edits
            /// therefore reach the item only through its own expanded properties.
            /// </summary>
            public class PanelItemCollectionPropertyDescriptor : PropertyDescriptor
            {
                private PanelItemCollection collection = null;
                private PanelItem item = null;

                /// <summary>
                /// p_item must be non-null, because its ToString supplies the base descriptor name
                /// here.
                /// </summary>
                public PanelItemCollectionPropertyDescriptor(PanelItemCollection p_coll, PanelItem p_item)
                    : base(p_item.ToString(), null)
                {
                    this.collection = p_coll;
                    this.item = p_item;
                }

                public override AttributeCollection Attributes
                {
                    // A new, empty attribute collection on every call, so the row itself carries
                    // no category, description or other metadata.
                    get { return new AttributeCollection(null); }
                }

                public override bool CanResetValue(object component)
                {
                    return true;
                }

                public override Type ComponentType
                {
                    get { return this.collection.GetType(); }
                }

                /// <summary>
                /// The row is labelled with Note, which starts as the node label but can be edited.
                /// Name still comes from ToString, so it stays tied to the node label.
                /// </summary>
                public override string DisplayName
                {
                    get { return this.item.Note; }
                }

                public override string Description
                {
                    get { return ""; }
                }

                public override object GetValue(object component)
                {
                    return this.item;
                }

                public override bool IsReadOnly
                {
                    get { return false; }
                }

                public override string Name
                {
                    get { return item.ToString(); }
                }

                public override Type PropertyType
                {
                    get { return this.item.GetType(); }
                }

                public override void ResetValue(object component)
                {
                }

                public override bool ShouldSerializeValue(object component)
                {
                    return true;
                }

                public override void SetValue(object component, object value)
                {
                }
            }
        }
    }
}
