/*
 * Holds the settings of a button form page and makes them both editable in a property grid and
 * storable as XML. ButtonCalibrationOptions keeps its colours and font in serializable wrapper
 * fields. Each wrapper is exposed twice: as a Color or Font property the grid shows but
 * XmlSerializer skips, and as a hidden ...Ex property over the same field that XmlSerializer
 * writes. Bitmaps go through ...Ex string properties as Base64 PNG text. The outer form config
 * owns one options object, created lazily or by the full constructor, and Clone gives a cloned
 * form config its own options instance.
 */
using System;
using System.ComponentModel;
using System.Xml.Serialization;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using MyApp.Properties;

using CommonLib;

namespace MyApp.FormConfig
{
    /// <summary>
    /// XmlSerializer needs the public parameterless constructor below, which is why that
    /// constructor does nothing itself.
    /// </summary>
    [Serializable()]
    public class FormConfigButtonCalibration : FormConfigBase
    {

        /// <summary>
        /// This one constant is both the page title set by the full constructor and the caption of
        /// MyMenuInfo, so changing it renames both.
        /// </summary>
        protected const string _DEFAULT_TITLE = "Button Calibration";

        /// <summary>
        /// These are the options edited in the property grid. NotifyParentProperty(true) on its
        /// properties makes the grid refresh the parent entry when one of them changes.
        /// </summary>
        [Serializable()]
        public class ButtonCalibrationOptions : System.ICloneable, IFormConfigOptions
        {

            #region 成员属性

            /// <summary>
            /// Browsable(false) hides it from the grid, but it stays public, so XmlSerializer still
            /// writes it. The constructor leaves it at 0.
            /// </summary>
            [Category("Options"), Browsable(false), NotifyParentProperty(true)]
            public Int32 UpgradeValue { get; set; }

            /// <summary>
            /// ForeColorEx and ForeColor share this backing field. SerializableColor converts
            /// implicitly to and from Color, as the constructor's plain Color assignments require.
            /// </summary>
            SerializableColor _ForeColor;
            [Browsable(false)]
            public SerializableColor ForeColorEx
            {
                get { return _ForeColor; }
                set { _ForeColor = value; }
            }
            /// <summary>
            /// XmlIgnore keeps this Color out of the XML, so the colour is stored once, through
            /// ForeColorEx, while the grid edits it here.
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
            /// The background colour uses the same Ex/plain pairing over one field, and the
            /// constructor defaults it to White.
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
            /// This colour is paired the same way, and the constructor defaults it to GhostWhite.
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
            /// The font backing field can become null through either setter. Both getters then
            /// rebuild the default font instead of returning null.
            /// </summary>
            SerializableFont _Font;
            /// <summary>
            /// The default font is 18 in GraphicsUnit.Pixel, so its size is a fixed 18 pixels
            /// rather than a point size that scales with screen DPI.
            /// </summary>
            internal SerializableFont newFont()
            {
                return new SerializableFont(new Font("微软雅黑", 18, FontStyle.Regular, GraphicsUnit.Pixel));
            }
            [Browsable(false)]
            public SerializableFont FontEx
            {
                // Reading FontEx after a null was assigned stores and returns a new default font,
                // so the XML never carries a null font.
                get { return _Font ?? (_Font = newFont()); }
                set { _Font = value; }
            }
            /// <summary>
            /// This Font property for the grid works over the same field. Assigning a Font relies
            /// on an implicit conversion to SerializableFont.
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
            /// Plain string settings are serialized directly. The constructor sets FileName and
            /// ConfirmMessage to empty strings, not null.
            /// </summary>
            [Category("General"), NotifyParentProperty(true)]
            public string FileName { get; set; }

            [Category("General"), NotifyParentProperty(true)]
            public String ConfirmMessage { get; set; }

            [Category("General"), NotifyParentProperty(true)]
            public String Text { get; set; }

            /// <summary>
            /// Defaults to MiddleCenter.
            /// </summary>
            [Category("General"), NotifyParentProperty(true)]
            public ContentAlignment TextAlign { get; set; }


            /// <summary>
            /// SimpleMargin defaults to 0 and RoundCornerRadius to 1. This class checks no range on
            /// either.
            /// </summary>
            [Category("General"), NotifyParentProperty(true)]
            public Double SimpleMargin { get; set; }

            [Category("General"), NotifyParentProperty(true)]
            public Double RoundCornerRadius { get; set; }

            /// <summary>
            /// The Bitmap itself is XmlIgnore; XML stores it only through the BgImageEx string.
            /// </summary>
            [Category("General"), NotifyParentProperty(true), XmlIgnore]
            public Bitmap BgImage { get; set; }
            /// <summary>
            /// Hidden from the grid and from IntelliSense, this property only carries BgImage
            /// through XML as Base64 PNG text.
            /// </summary>
            [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
            public string BgImageEx
            {
                get
                {
                    // A missing image is written as the empty string, which the setter maps back
                    // to null.
                    if (BgImage == null)
                        return "";

                    using (var stream = new MemoryStream())
                    {
                        // Re-encoding as PNG stores the pixels losslessly, whatever format the
                        // image was loaded from. For example, 100 PNG bytes become 136 Base64
                        // characters (4 per 3 bytes, rounded up: 4 × 34).
                        BgImage.Save(stream, ImageFormat.Png);
                        return Convert.ToBase64String(stream.ToArray());
                    }
                }

                set
                {
                    // Only the empty string clears the image. Any other text must be valid Base64
                    // of an image GDI+ can decode, or Convert.FromBase64String or the Bitmap
                    // constructor throws.
                    if (value == "")
                    {
                        BgImage = null;
                        return;
                    }
                    // The stream is left open after the Bitmap is built, since GDI+ may still
                    // need it for the image.
                    System.IO.MemoryStream ms = new System.IO.MemoryStream(Convert.FromBase64String(value));
                    BgImage = new System.Drawing.Bitmap(ms);
                }
            }

            [Category("General"), NotifyParentProperty(true), XmlIgnore]
            public Bitmap BgImageOnMouseDown { get; set; }
            /// <summary>
            /// This is the counterpart of BgImageEx for BgImageOnMouseDown, with the same
            /// empty-string and Base64 PNG rules.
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
                    System.IO.MemoryStream ms = new System.IO.MemoryStream(Convert.FromBase64String(value));
                    BgImageOnMouseDown = new System.Drawing.Bitmap(ms);
                }
            }
            #endregion

            #region 事件

            public event EventHandler CollectionChanged;

            #endregion

            #region 构造函数

            /// <summary>
            /// Every default is set here, so a fresh object and one about to be filled by
            /// XmlSerializer start from the same values. Clone also starts from this state.
            /// </summary>
            public ButtonCalibrationOptions()
            {

                _ForeColor = Color.Black;
                _BackColor = Color.White;
                _BackColorOnMouseDown = Color.GhostWhite;
                _Font = newFont();
                FileName = "";
                ConfirmMessage = "";
                // The default caption spans two lines through the \r\n.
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
            /// Clone starts from a default-initialised instance and lets Reflection.CopyProperties
            /// overwrite it from this one. Any property that call leaves untouched keeps its
            /// constructor default.
            /// </summary>
            public object Clone()
            {
                ButtonCalibrationOptions new_opt = new ButtonCalibrationOptions();
                Reflection.CopyProperties(this, new_opt);
                return new_opt;
            }

            #endregion
        }

        #region defines
        /// <summary>
        /// The getter creates this field lazily and never returns null, so callers and Clone can
        /// use the options without a null check.
        /// </summary>
        ButtonCalibrationOptions _CurrentButtonCalibrationOptions;
        public ButtonCalibrationOptions CurrentButtonCalibrationOptions
        {
            get
            {
                return _CurrentButtonCalibrationOptions ?? (_CurrentButtonCalibrationOptions = new ButtonCalibrationOptions());
            }
            set { _CurrentButtonCalibrationOptions = value; }
        }
        #endregion

        #region  构造虚类

        public FormConfigButtonCalibration()
            : base()
        {
        }

        /// <summary>
        /// This constructor is for a new page. It forwards the identifiers to FormConfigBase, then
        /// sets the title and a fresh default options object.
        /// </summary>
        public FormConfigButtonCalibration(int form_id, string page_key, int p_container_width)
            : base(form_id, page_key, p_container_width)
        {
            this.Title = _DEFAULT_TITLE;

            CurrentButtonCalibrationOptions = new ButtonCalibrationOptions();
        }

        /// <summary>
        /// Clone copies the FormConfigBase state through base.Clone, then gives the result a
        /// separate options object from ButtonCalibrationOptions.Clone. The two form configs
        /// therefore never hold the same options instance.
        /// </summary>
        public override object Clone()
        {
            FormConfigButtonCalibration new_fm = (FormConfigButtonCalibration)base.Clone();

            new_fm.CurrentButtonCalibrationOptions = (ButtonCalibrationOptions)CurrentButtonCalibrationOptions.Clone();

            return new_fm;
        }

        #endregion

        /// <summary>
        /// This menu entry pairs the default title with the fc resource bitmap. It is built once,
        /// when the type is initialised.
        /// </summary>
        public static MenuInfo MyMenuInfo = new MenuInfo(_DEFAULT_TITLE, MyApp.Properties.Resources.fc);
    }
}
