/*
 * Holds the settings of a button page whose options carry a ValueToSend string, in a form suited
 * to both property-grid editing and XML storage. In ButtonParameterOptions each colour and the
 * font sit in a serializable wrapper field. A grid-only Color or Font property and a hidden
 * XML-only ...Ex property both read and write that field. Background bitmaps go to and from XML as
 * Base64 PNG text, and decoding copies the bitmap so no stream has to stay open. The form config
 * owns one lazily created options object, and Clone gives each clone its own copy.
 */
using System;
using System.ComponentModel;
using System.Xml.Serialization;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;

using CommonLib;
using MyApp.Properties;

namespace MyApp.FormConfig
{
    [Serializable()]
    public class FormConfigButtonParameter : FormConfigBase
    {

        /// <summary>
        /// This constant is both the page title and the MyMenuInfo caption.
        /// </summary>
        protected const string _DEFAULT_TITLE = "Button Parameter";
        

        /// <summary>
        /// These are the options shown as one expandable entry in the property grid.
        /// NotifyParentProperty(true) makes the grid refresh that entry when a member changes.
        /// </summary>
        [Serializable()]
        public class ButtonParameterOptions : System.ICloneable, IFormConfigOptions
        {

            #region 成员属性

            /// <summary>
            /// It is hidden from the grid but written to XML because it is public. It defaults to
            /// 0.
            /// </summary>
            [Category("Options"), Browsable(false), NotifyParentProperty(true)]
            public Int32 UpgradeValue { get; set; }

            /// <summary>
            /// ForeColorEx, for XML, and ForeColor, for the grid, share this field. The implicit
            /// SerializableColor/Color conversions let the two types be assigned to each other.
            /// </summary>
            SerializableColor _ForeColor;
            [Browsable(false)]
            public SerializableColor ForeColorEx
            {
                get { return _ForeColor; }
                set { _ForeColor = value; }
            }
            /// <summary>
            /// XmlIgnore keeps the raw Color out of the XML so the value is stored only once.
            /// </summary>
            [Category("General"), NotifyParentProperty(true), XmlIgnore]
            public Color ForeColor
            {
                get
                {
                    return _ForeColor;
                }
                set
                {
                    _ForeColor = value;
                }
            }

            /// <summary>
            /// The background colour defaults to White and is paired the same way.
            /// </summary>
            SerializableColor _BackColor;
            [Browsable(false)]
            public SerializableColor BackColorEx
            {
                get { return _BackColor; }
                set { _BackColor = value; }
            }
            [Category("General"), NotifyParentProperty(true), XmlIgnore]
            public Color BackColor
            {
                get
                {
                    return _BackColor;
                }
                set
                {
                    _BackColor = value;
                }
            }

            /// <summary>
            /// Paired the same way, this colour defaults to GhostWhite.
            /// </summary>
            SerializableColor _BackColorOnMouseDown;
            [Browsable(false)]
            public SerializableColor BackColorOnMouseDownEx
            {
                get { return _BackColorOnMouseDown; }
                set { _BackColorOnMouseDown = value; }
            }
            [Category("General"), NotifyParentProperty(true), XmlIgnore]
            public Color BackColorOnMouseDown
            {
                get
                {
                    return _BackColorOnMouseDown;
                }
                set
                {
                    _BackColorOnMouseDown = value;
                }
            }

            /// <summary>
            /// The wrapper field can be set to null, but the getters below replace a null with the
            /// default font.
            /// </summary>
            SerializableFont _Font;
            /// <summary>
            /// The default is 18 in pixel units, so its size does not follow a DPI-scaled point
            /// size.
            /// </summary>
            internal SerializableFont newFont()
            {
                return new SerializableFont(new Font("微软雅黑", 18, FontStyle.Regular, GraphicsUnit.Pixel));
            }
            [Browsable(false)]
            public SerializableFont FontEx
            {
                // A null field is replaced and stored on read, so XML output always contains a
                // font.
                get { return _Font ?? (_Font = newFont()); }
                set { _Font = value; }
            }
            /// <summary>
            /// This is the Font view for the grid over the same field. The setter converts
            /// implicitly to SerializableFont.
            /// </summary>
            [Category("General"), NotifyParentProperty(true), XmlIgnore]
            public Font Font
            {
                get
                {
                    return _Font ?? (_Font = newFont());
                }
                set
                {
                    _Font = value;
                }
            }


            /// <summary>
            /// The constructor starts this at the empty string, not null.
            /// </summary>
            [Category("General"), NotifyParentProperty(true)]
            public String ValueToSend { get; set; }

            /// <summary>
            /// The default text contains \r\n, giving a two-line caption.
            /// </summary>
            [Category("General"), NotifyParentProperty(true)]
            public String Text { get; set; }

            [Category("General"), NotifyParentProperty(true)]
            public ContentAlignment TextAlign { get; set; }


            /// <summary>
            /// These double settings default to 0 and 1. This class does no range checking on them.
            /// </summary>
            [Category("General"), NotifyParentProperty(true)]
            public Double SimpleMargin { get; set; }

            [Category("General"), NotifyParentProperty(true)]
            public Double RoundCornerRadius { get; set; }

            /// <summary>
            /// This Bitmap is excluded from XML. BgImageEx carries it instead.
            /// </summary>
            [Category("General"), NotifyParentProperty(true), XmlIgnore]
            public Bitmap BgImage { get; set; }
            /// <summary>
            /// This property exists only for XML and stays invisible to the grid and the editor.
            /// </summary>
            [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
            public string BgImageEx
            {
                get
                {
                    // A null image round-trips as the empty string.
                    if (BgImage == null)
                        return "";

                    using (var stream = new MemoryStream())
                    {
                        // The image is stored as PNG whatever its source format. For example, a
                        // 300-byte PNG becomes 400 Base64 characters.
                        BgImage.Save(stream, ImageFormat.Png);
                        return Convert.ToBase64String(stream.ToArray());
                    }
                }

                set
                {
                    // Only exactly "" clears the image. Other text must decode as Base64 and as an
                    // image, or Convert.FromBase64String or the Bitmap constructor throws.
                    if (value == "")
                    {
                        BgImage = null;
                        return;
                    }
                    // A Bitmap built on a stream needs that stream open for its whole life.
                    // Copying it into a second Bitmap gives BgImage its own pixel data, so both
                    // the stream and the temporary bitmap can be disposed here.
                    using (System.IO.MemoryStream ms = new System.IO.MemoryStream(Convert.FromBase64String(value)))
                    {
                        using (System.Drawing.Bitmap loaded = new System.Drawing.Bitmap(ms))
                            BgImage = new System.Drawing.Bitmap(loaded);
                    }
                }
            }

            [Category("General"), NotifyParentProperty(true), XmlIgnore]
            public Bitmap BgImageOnMouseDown { get; set; }
            /// <summary>
            /// This pairs BgImageOnMouseDown with a Base64 PNG string, with the same empty-string
            /// rule as BgImageEx.
            /// </summary>
            [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
            public string BgImageOnMouseDownEx
            {
                get
                {
                    if (BgImageOnMouseDown == null)
                        return "";

                    using (var stream = new MemoryStream())
                    {
                        BgImageOnMouseDown.Save(stream, ImageFormat.Png);
                        return Convert.ToBase64String(stream.ToArray());
                    }
                }

                set
                {
                    if (value == "")
                    {
                        BgImageOnMouseDown = null;
                        return;
                    }
                    // This uses the same decode-then-copy as BgImageEx, so no stream outlives the
                    // setter.
                    using (System.IO.MemoryStream ms = new System.IO.MemoryStream(Convert.FromBase64String(value)))
                    {
                        using (System.Drawing.Bitmap loaded = new System.Drawing.Bitmap(ms))
                            BgImageOnMouseDown = new System.Drawing.Bitmap(loaded);
                    }
                }
            }
            #endregion

            #region 事件

            public event EventHandler CollectionChanged;

            #endregion

            #region 构造函数

            /// <summary>
            /// Explicit defaults give new and deserialized objects, and the base object for Clone,
            /// one known starting state.
            /// </summary>
            public ButtonParameterOptions()
            {

                _ForeColor = Color.Black;
                _BackColor = Color.White;
                _BackColorOnMouseDown = Color.GhostWhite;
                _Font = newFont();
                ValueToSend = "";
                Text = "Hello CommDog ! \r\nThis is a default button.";
                TextAlign = ContentAlignment.MiddleCenter;
                SimpleMargin = 0;
                RoundCornerRadius = 1;
                BgImage = null;
                BgImageOnMouseDown = null;

            }
            #endregion

            #region ICloneable 成员

            /// <summary>
            /// Clone builds a default instance, then Reflection.CopyProperties copies this object's
            /// values over it. Properties that call does not copy keep constructor defaults.
            /// </summary>
            public object Clone()
            {
                ButtonParameterOptions new_opt = new ButtonParameterOptions();
                Reflection.CopyProperties(this, new_opt);
                return new_opt;
            }

            #endregion
        }

        #region defines
        /// <summary>
        /// The getter fills this lazily, so it never returns null.
        /// </summary>
        ButtonParameterOptions _CurrentButtonParameterOptions;
        public ButtonParameterOptions CurrentButtonParameterOptions
        {
            get
            {
                return _CurrentButtonParameterOptions ?? (_CurrentButtonParameterOptions = new ButtonParameterOptions());
            }
            set { _CurrentButtonParameterOptions = value; }
        }
        #endregion

        #region  构造虚类

        public FormConfigButtonParameter()
            : base()
        {
        }

        /// <summary>
        /// This constructor is for a new page. It sets the default title and replaces any options
        /// with fresh defaults.
        /// </summary>
        public FormConfigButtonParameter(int form_id, string page_key, int p_container_width)
            : base(form_id, page_key, p_container_width)
        {
            this.Title = _DEFAULT_TITLE;

            CurrentButtonParameterOptions = new ButtonParameterOptions();
        }

        /// <summary>
        /// After base.Clone, the copy receives its own options object, so the two form configs do
        /// not share one options instance.
        /// </summary>
        public override object Clone()
        {
            FormConfigButtonParameter new_fm = (FormConfigButtonParameter)base.Clone();

            new_fm.CurrentButtonParameterOptions = (ButtonParameterOptions)CurrentButtonParameterOptions.Clone();

            return new_fm;
        }

        #endregion

        /// <summary>
        /// Built once at type initialisation, this entry pairs the title with the fc resource
        /// bitmap.
        /// </summary>
        public static MenuInfo MyMenuInfo = new MenuInfo(_DEFAULT_TITLE, MyApp.Properties.Resources.fc);
    }
}
