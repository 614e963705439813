/*
 * Wraps a System.Drawing.Color so XmlSerializer can store it as two attributes, an HTML colour
 * string and an alpha byte, with implicit conversions to and from Color. Alpha is written only
 * when it is below 255. The Web and Alpha setters each keep the other's part, so either attribute
 * order rebuilds the same colour.
 */
using System;
using System.Drawing;
using System.Xml.Serialization;
namespace CommonLib
{
    [Serializable]
    public class SerializableColor
    {
        private Color _color = Color.Black;

        public SerializableColor()
        {
        }
        public SerializableColor(Color c)
        {
            _color = c;
        }

        public System.Drawing.Color ToColor()
        {
            return _color;
        }

        public void FromColor(Color c)
        {
            _color = c;
        }

        public static implicit operator Color(SerializableColor x)
        {
            return x.ToColor();
        }

        public static implicit operator SerializableColor(Color c)
        {
            return new SerializableColor(c);
        }

        [XmlAttribute()]
        public string Web
        {
            set
            {
                try
                {
                    // When the current alpha is 255, the FromHtml result is used as it is.
                    // Otherwise the parsed RGB is combined with the stored alpha, and text that
                    // fails to parse gives opaque black.
                    if (this.Alpha == 255)
                    {
                        _color = System.Drawing.ColorTranslator.FromHtml(value);
                    }
                    else
                    {
                        _color = System.Drawing.Color.FromArgb(Alpha, System.Drawing.ColorTranslator.FromHtml(value));
                    }
                }
                catch (Exception)
                {
                    _color = Color.Black;
                }
            }
            get
            {
                // ToHtml gives a colour name or #RRGGBB and leaves out alpha, which is why Alpha
                // is a separate attribute.
                return System.Drawing.ColorTranslator.ToHtml(_color);
            }
        }

        [XmlAttribute()]
        public byte Alpha
        {
            get
            {
                return _color.A;
            }
            set
            {
                if (value != _color.A)
                {
                    // FromArgb keeps the RGB values and replaces only alpha, and an equal value
                    // leaves the colour untouched.
                    _color = System.Drawing.Color.FromArgb(value, _color);
                }
            }
        }

        /// <summary>
        /// XmlSerializer consults this method, so opaque colours omit the attribute. On reading,
        /// the default black's alpha of 255 then remains.
        /// </summary>
        public bool ShouldSerializeAlpha()
        {
            return Alpha < 255;
        }

    }
}
