/*
 * Stores the settings for an LED-display form: display and background colors, shape, text styling,
 * and a collection of physical values that each carry a display color, blink time and optional
 * background image. FormConfigLedDisplay creates its LedDisplayOptions on first access and gives
 * each clone its own options object. Each Color, Font and Bitmap property has a twin ending in Ex
 * that XML serialization writes, while the property grid shows the plain one and hides the twin.
 * PhysValueCollection shows each item as its own property, named by the item's Value.
 * PhysValueCollectionEditor raises the options' CollectionChanged when OK is clicked in the
 * collection dialog.
 */
using System;
using System.Linq;
using System.Text;
using M48Lib;
using CommonLib;
using System.Xml.Serialization;
using System.Windows.Forms;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Reflection;
using System.Drawing;

namespace MyApp
{
    namespace FormConfig
    {
        /// <summary>
        /// Form configuration for one LED display; all of its display settings live in
        /// CurrentLedDisplayOptions.
        /// </summary>
        [Serializable()]
        public class FormConfigLedDisplay : FormConfigBase
        {

            // Variable to hold property values
            private LedDisplayOptions _CurrentLedDisplayOptions;

            /// <summary>
            /// The title text is looked up once, when the class is first initialized, and is shared
            /// by every instance.
            /// </summary>
            public static MenuInfo MyMenuInfo = new MenuInfo(
                MyLang.GetString("MenuInfoFormConfigLedDisplayTitle"));

            /// <summary>
            /// Never returns null: a read after the field is unset or set to null creates fresh
            /// default options, so callers need no null check.
            /// </summary>
            public LedDisplayOptions CurrentLedDisplayOptions
            {
                get
                {
                    if (_CurrentLedDisplayOptions == null)
                    {
                        _CurrentLedDisplayOptions = new LedDisplayOptions();
                    }
                    return _CurrentLedDisplayOptions;
                }
                set { _CurrentLedDisplayOptions = value; }
            }

            protected const string _DEFAULT_TITLE = "Led Display";

            /// <summary>
            /// Parameterless constructor for XmlSerializer, which needs one; the options are then
            /// created on first access or filled in by deserialization.
            /// </summary>
            public FormConfigLedDisplay()
            {
            }

            public FormConfigLedDisplay(int form_id, string page_key, int p_container_width)
                : base(form_id, page_key, p_container_width)
            {
                // Uses the same resource key as MyMenuInfo, so the form title matches the menu
                // entry.
                this.Title = MyLang.GetString("MenuInfoFormConfigLedDisplayTitle");
                this.CurrentLedDisplayOptions = new LedDisplayOptions();
            }

            // Clone deep copy
            public override object Clone()
            {
                // The clone's options are replaced with the object returned by
                // LedDisplayOptions.Clone, a separate instance. Without this, the clone and the
                // original could share one options object, so edits to one would change the other.
                FormConfigLedDisplay clone = (FormConfigLedDisplay)base.Clone();
                clone.CurrentLedDisplayOptions = (LedDisplayOptions)this.CurrentLedDisplayOptions.Clone();
                return clone;
            }

            /// <summary>
            /// The display settings in a form that both XmlSerializer and the property grid can
            /// handle.
            /// </summary>
            [Serializable()]
            public class LedDisplayOptions : ICloneable, IFormConfigOptions
            {
                /// <summary>
                /// Hidden from the property grid, but written to XML because it has no XmlIgnore.
                /// </summary>
                [Category("Options")]
                [Browsable(false)]
                [NotifyParentProperty(true)]
                public int UpgradeValue { get; set; }

                // Variable to hold property values

                private PhysValueCollection _PhysValues;
                /// <summary>
                /// The converter shows the collection in the grid as its items' Values joined by
                /// commas.
                /// </summary>
                [TypeConverter(typeof(PhysValueCollectionListConverter))]
                public PhysValueCollection PhysValues
                {
                    get { return _PhysValues; }
                    set { _PhysValues = value; }
                }

                /// <summary>
                /// A single field backs both DefaultDisplayColorEx and DefaultDisplayColor,
                /// converting between SerializableColor and Color on each read and write, so both
                /// properties always hold the same color.
                /// </summary>
                private SerializableColor _DefaultDisplayColor;
                [Browsable(false)]
                public SerializableColor DefaultDisplayColorEx
                {
                    get { return _DefaultDisplayColor; }
                    set { _DefaultDisplayColor = value; }
                }
                /// <summary>
                /// XmlIgnore keeps this Color out of the XML; the value is written once, through
                /// DefaultDisplayColorEx.
                /// </summary>
                [XmlIgnore]
                public Color DefaultDisplayColor
                {
                    get { return _DefaultDisplayColor; }
                    set { _DefaultDisplayColor = value; }
                }

                /// <summary>
                /// A single field backs both BackColorEx and BackColor, in the same way as the
                /// default display color.
                /// </summary>
                private SerializableColor _BackColor;
                [Browsable(false)]
                public SerializableColor BackColorEx
                {
                    get { return _BackColor; }
                    set { _BackColor = value; }
                }
                [XmlIgnore]
                public Color BackColor
                {
                    get { return _BackColor; }
                    set { _BackColor = value; }
                }

                public ShapeType Shape { get; set; }
                public bool ShowPhysValue { get; set; }

                /// <summary>
                /// Shared by PhysValueFontEx and PhysValueFont; both getters fill it with the
                /// default font when it is null.
                /// </summary>
                private SerializableFont _PhysValueFont;

                /// <summary>
                /// Builds a new 9-pixel Tahoma regular font on each call; sizing in pixels rather
                /// than points keeps it independent of the screen DPI.
                /// </summary>
                internal SerializableFont CreateDefaultPhysValueFont()
                {
                    return new SerializableFont(new Font("Tahoma", 9, FontStyle.Regular, GraphicsUnit.Pixel));
                }

                [Browsable(false)]
                public SerializableFont PhysValueFontEx
                {
                    // Reading never yields null: setting null here makes the next read return a
                    // fresh default font.
                    get
                    {
                        if (_PhysValueFont == null)
                            _PhysValueFont = CreateDefaultPhysValueFont();
                        return _PhysValueFont;
                    }
                    set
                    {
                        _PhysValueFont = value;
                    }
                }
                [XmlIgnore]
                public Font PhysValueFont
                {
                    // Same lazy default as PhysValueFontEx, so the grid always has a font to show.
                    get
                    {
                        if (_PhysValueFont == null)
                            _PhysValueFont = CreateDefaultPhysValueFont();
                        return _PhysValueFont;
                    }
                    set
                    {
                        _PhysValueFont = value;
                    }
                }
                public ContentAlignment PhysValueTextAlign { get; set; }

                private SerializableColor _PhysValueForeColor;
                [Browsable(false)]
                public SerializableColor PhysValueForeColorEx
                {
                    get { return _PhysValueForeColor; }
                    set { _PhysValueForeColor = value; }
                }
                [XmlIgnore]
                public Color PhysValueForeColor
                {
                    get { return _PhysValueForeColor; }
                    set { _PhysValueForeColor = value; }
                }

                private SerializableColor _PhysValueBackColor;
                [Browsable(false)]
                public SerializableColor PhysValueBackColorEx
                {
                    get { return _PhysValueBackColor; }
                    set { _PhysValueBackColor = value; }
                }
                [XmlIgnore]
                public Color PhysValueBackColor
                {
                    get { return _PhysValueBackColor; }
                    set { _PhysValueBackColor = value; }
                }

                public double ShapeMargin { get; set; }
                public double RoundCornerRadius { get; set; }

                public enum ShapeType { ROUND, SQUARE, FILL }

                /// <summary>
                /// Raised by PhysValueCollectionEditor when the user confirms the collection dialog
                /// with OK.
                /// </summary>
                public event EventHandler CollectionChanged;

                /// <summary>
                /// Every new instance, including those made by Clone and by deserialization, starts
                /// from these defaults. The physical-value collection starts empty. The font is
                /// assigned to the field directly.
                /// </summary>
                public LedDisplayOptions()
                {
                    _PhysValues = new PhysValueCollection();
                    this.DefaultDisplayColor = Color.Gray;
                    this.BackColor = Color.White;
                    this.Shape = ShapeType.FILL;
                    this.ShapeMargin = 0;
                    this.RoundCornerRadius = 0;

                    this.ShowPhysValue = true;
                    this._PhysValueFont = CreateDefaultPhysValueFont();
                    this.PhysValueTextAlign = ContentAlignment.MiddleCenter;
                    this.PhysValueForeColor = Color.Black;
                    this.PhysValueBackColor = Color.Transparent;
                }

                /// <summary>
                /// Starts from a default-initialized instance, then copies this instance's
                /// properties onto it with Reflection.CopyProperties. Whether nested objects such
                /// as PhysValues end up shared or duplicated depends on that helper.
                /// </summary>
                public object Clone()
                {
                    LedDisplayOptions clone = new LedDisplayOptions();
                    Reflection.CopyProperties(this, clone, null);
                    return clone;
                }

                /// <summary>
                /// Used for a single PhysValue in the grid: its collapsed text comes from
                /// PhysValue.ToString, for example "0 - Color [Gray]", and it can still be expanded
                /// to edit its fields.
                /// </summary>
                internal class PhysValueConverter : ExpandableObjectConverter
                {
                    public override object ConvertTo(ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value, Type destType)
                    {
                        if ((destType == typeof(string)) && (value is PhysValue))
                        {
                            return ((PhysValue)value).ToString();
                        }
                        return base.ConvertTo(context, culture, value, destType);
                    }
                }

                internal class PhysValueCollectionListConverter : ExpandableObjectConverter
                {
                    /// <summary>
                    /// Joins the Value of each item with commas. Items "0", "1" and "5" give
                    /// "0,1,5"; an empty collection gives an empty string.
                    /// </summary>
                    public override object ConvertTo(ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value, Type destType)
                    {
                        if ((destType == typeof(string)) && (value is PhysValueCollection))
                        {
                            string list = "";
                            foreach (PhysValue item in (PhysValueCollection)value)
                            {
                                // Adds a comma only after something is already in the list, so
                                // there is no leading or trailing comma.
                                if (list != "")
                                    list += ",";
                                list += item.Value;
                            }
                            return list;
                        }
                        return base.ConvertTo(context, culture, value, destType);
                    }
                }

                /// <summary>
                /// One mapping from a physical value to how the LED looks when that value is shown.
                /// </summary>
                [Serializable()]
                [TypeConverter(typeof(PhysValueConverter))]
                public class PhysValue
                {
                    [Category("Phys Value")]
                    [NotifyParentProperty(true)]
                    public string Value { get; set; }

                    /// <summary>
                    /// Backs both DisplayColorEx and DisplayColor, in the same way as the option
                    /// colors.
                    /// </summary>
                    private SerializableColor _DisplayColor;
                    [Browsable(false)]
                    public SerializableColor DisplayColorEx
                    {
                        get { return _DisplayColor; }
                        set { _DisplayColor = value; }
                    }
                    [Category("Phys Value")]
                    [NotifyParentProperty(true)]
                    [XmlIgnore]
                    public Color DisplayColor
                    {
                        get { return _DisplayColor; }
                        set { _DisplayColor = value; }
                    }

                    [Category("Phys Value")]
                    [NotifyParentProperty(true)]
                    public int BlinkTime { get; set; }

                    /// <summary>
                    /// A Bitmap cannot be XML-serialized directly, so it is skipped here and stored
                    /// through BgImageEx.
                    /// </summary>
                    [Category("Phys Value")]
                    [NotifyParentProperty(true)]
                    [XmlIgnore]
                    public Bitmap BgImage { get; set; }
                    [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
                    public string BgImageEx
                    {
                        // Each read encodes the current image again as PNG and returns it as
                        // Base64. No image gives an empty string, which the setter turns back into
                        // null.
                        get
                        {
                            if (BgImage == null)
                                return "";

                            using (var ms = new System.IO.MemoryStream())
                            {
                                BgImage.Save(ms, System.Drawing.Imaging.ImageFormat.Png);
                                return Convert.ToBase64String(ms.ToArray());
                            }
                        }
                        set
                        {
                            // An empty string is how a missing image is written to XML, so it maps
                            // back to no image.
                            if (value == "")
                                BgImage = null;
                            else
                            {
                                // The stream is disposed right after the Bitmap is built. GDI+ may
                                // need the source stream to stay open for the image's lifetime, so
                                // the decoded image is copied into a Bitmap that does not use it.
                                using (var ms = new System.IO.MemoryStream(Convert.FromBase64String(value)))
                                using (var decoded = new Bitmap(ms))
                                {
                                    BgImage = new Bitmap(decoded);
                                }
                            }
                        }
                    }

                    /// <summary>
                    /// Defaults for a new entry, including one added in the collection dialog:
                    /// value "0", gray, no blinking, no image.
                    /// </summary>
                    public PhysValue()
                    {
                        Value = "0";
                        DisplayColor = Color.Gray;
                        BlinkTime = 0;
                        BgImage = null;
                    }

                    /// <summary>
                    /// Gives "Value - Color" text, for example "5 - Color [Red]". It is used as the
                    /// collapsed grid text and as the descriptor name in
                    /// PhysValueCollectionPropertyDescriptor.
                    /// </summary>
                    public override string ToString()
                    {
                        StringBuilder desc = new StringBuilder();
                        desc.Append(Value);
                        desc.Append(" - ");
                        desc.Append(DisplayColor.ToString());
                        return desc.ToString();
                    }
                }

                /// <summary>
                /// Collection dialog for PhysValueCollection that also tells the owning options
                /// object when the user confirms with OK.
                /// </summary>
                public class PhysValueCollectionEditor : CollectionEditor
                {
                    public PhysValueCollectionEditor(Type type) : base(type)
                    {
                    }

                    protected override CollectionForm CreateCollectionForm()
                    {
                        // Finds the OK button by position in the standard dialog's layout: the
                        // first control of the form, then its seventh child, then that panel's
                        // first button. If any step is not the expected type, the cast gives null,
                        // no handler is attached, and the dialog still works without raising
                        // CollectionChanged.
                        CollectionForm collectionForm = base.CreateCollectionForm();
                        TableLayoutPanel panelCollection = collectionForm.Controls[0] as TableLayoutPanel;
                        if (panelCollection != null)
                        {
                            // OK / Cancel buttons
                            TableLayoutPanel panelOkCancelBtns = panelCollection.Controls[6] as TableLayoutPanel;
                            if (panelOkCancelBtns != null)
                            {
                                // Requires at least two controls, OK and Cancel, before treating
                                // the first one as OK.
                                if (panelOkCancelBtns.Controls.Count > 1)
                                {
                                    Button but = panelOkCancelBtns.Controls[0] as Button;
                                    if (but != null)
                                    {
                                        but.Click += new EventHandler(OkButton_Clicked);
                                    }
                                }
                            }
                        }

                        return collectionForm;
                    }

                    private void OkButton_Clicked(object sender, EventArgs e)
                    {
                        // Assumes the property being edited belongs to a LedDisplayOptions; if
                        // Context.Instance is another type, the cast throws. The event is raised
                        // with the editor as sender.
                        LedDisplayOptions display_options = (LedDisplayOptions)this.Context.Instance;
                        // With no subscribers the event field is null, so nothing is raised.
                        if (display_options.CollectionChanged != null)
                            display_options.CollectionChanged(this, new EventArgs());
                    }
                }

                /// <summary>
                /// RefreshProperties.All makes the grid read all properties again after a change,
                /// so the item list under the collection updates. The Editor attribute attaches
                /// PhysValueCollectionEditor.
                /// </summary>
                [RefreshProperties(RefreshProperties.All)]
                [Serializable()]
                [Editor(typeof(LedDisplayOptions.PhysValueCollectionEditor), typeof(System.Drawing.Design.UITypeEditor))]
                public class PhysValueCollection : System.Collections.ObjectModel.Collection<PhysValue>, ICustomTypeDescriptor
                {
                    #region ICustomTypeDescriptor Members

                    /// <summary>
                    /// These members forward to TypeDescriptor with noCustomTypeDesc set to true,
                    /// so the lookup does not call back into this type's own ICustomTypeDescriptor
                    /// and loop forever.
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
                    /// Every descriptor reads from the collection itself, so the collection is
                    /// returned as the owner.
                    /// </summary>
                    public object GetPropertyOwner(PropertyDescriptor pd)
                    {
                        return this;
                    }

                    /// <summary>
                    /// The attribute filter is ignored; each item is listed whatever the grid asks
                    /// for.
                    /// </summary>
                    public PropertyDescriptorCollection GetProperties(Attribute[] attributes)
                    {
                        return GetProperties();
                    }

                    /// <summary>
                    /// Builds one descriptor per item, in collection order, each time the grid
                    /// asks. An empty collection therefore shows no sub-entries, and a new list is
                    /// built after every change.
                    /// </summary>
                    public PropertyDescriptorCollection GetProperties()
                    {
                        // Create a collection object to hold property descriptors
                        PropertyDescriptorCollection pds = new PropertyDescriptorCollection(null);

                        // Iterate the list
                        for (int i = 0; i < this.Count; i++)
                        {
                            // Create a property descriptor for the item and add to the property descriptor collection
                            PhysValueCollectionPropertyDescriptor pd = new PhysValueCollectionPropertyDescriptor(this, base[i]);
                            pds.Add(pd);
                        }

                        // return the property descriptor collection
                        return pds;
                    }

                    #endregion
                }

                /// <summary>
                /// Makes one collection item look like a property of the collection, so the grid
                /// can list and expand items one by one.
                /// </summary>
                public class PhysValueCollectionPropertyDescriptor : PropertyDescriptor
                {
                    private PhysValueCollection collection = null;

                    private PhysValue item = null;

                    /// <summary>
                    /// The base descriptor name is taken from p_item.ToString once, at
                    /// construction; Name and DisplayName below read the item again each time.
                    /// </summary>
                    public PhysValueCollectionPropertyDescriptor(PhysValueCollection p_coll,
                        PhysValue p_item) : base(p_item.ToString(), null)
                    {
                        this.collection = p_coll;
                        this.item = p_item;
                    }

                    public override AttributeCollection Attributes
                    {
                        get
                        {
                            // Returns an empty attribute set, so no category, description or
                            // browsability attributes affect how items are shown.
                            return new AttributeCollection(null);
                        }
                    }

                    public override bool CanResetValue(object component)
                    {
                        return true;
                    }

                    public override Type ComponentType
                    {
                        get
                        {
                            return this.collection.GetType();
                        }
                    }

                    /// <summary>
                    /// The grid labels each item with its Value alone, without the color part of
                    /// ToString.
                    /// </summary>
                    public override string DisplayName
                    {
                        get
                        {
                            return this.item.Value;
                        }
                    }

                    public override string Description
                    {
                        get
                        {
                            return "";
                        }
                    }

                    /// <summary>
                    /// Returns the live item rather than a copy, so edits made in the expanded
                    /// entry change the object stored in the collection.
                    /// </summary>
                    public override object GetValue(object component)
                    {
                        return this.item;
                    }

                    public override bool IsReadOnly
                    {
                        get
                        {
                            return false;
                        }
                    }

                    public override string Name
                    {
                        get { return this.item.ToString(); }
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

                    /// <summary>
                    /// Replacing an item as a whole has no effect here; changes reach the
                    /// collection only through the expanded item's own properties, via the live
                    /// object from GetValue.
                    /// </summary>
                    public override void SetValue(object component, object value)
                    {
                    }
                }
            }
        }
    }
}
