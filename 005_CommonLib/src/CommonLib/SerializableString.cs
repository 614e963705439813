/*
 * Makes a Font storable by XmlSerializer as a single text element named FontValue, produced and
 * parsed by the Font TypeConverter from TypeDescriptor. FontXmlConverter returns null for a null
 * font and for any text the converter can't parse. A bad element therefore leaves FontValue null
 * rather than throwing.
 */
using System;
using System.Xml.Serialization;
using System.Drawing;
using System.ComponentModel;

namespace CommonLib
{
    [Serializable]
    public class SerializableFont
    {
        public SerializableFont()
        {
            this.FontValue = null;
        }
        public SerializableFont(Font font)
        {
            this.FontValue = font;
        }
        [XmlIgnore]
        public Font FontValue { get; set; }

        [XmlElement("FontValue")]
        public string SerializeFontAttribute
        {
            get { return FontXmlConverter.ConvertToString(FontValue); }
            set { FontValue = FontXmlConverter.ConvertToFont(value); }
        }
        public static implicit operator Font(SerializableFont serializeableFont)
        {
            // A null wrapper converts to a null font.
            if (serializeableFont == null) return null;
            return serializeableFont.FontValue;
        }
        public static implicit operator SerializableFont(Font font)
        {
            return new SerializableFont(font);
        }
    }

    public static class FontXmlConverter
    {
        public static string ConvertToString(Font font)
        {
            try
            {
                if (font != null)
                {
                    // ConvertToString without a culture argument uses the current culture, so the
                    // stored text is read back correctly only under a culture with the same
                    // separators.
                    System.ComponentModel.TypeConverter converter = System.ComponentModel.TypeDescriptor.GetConverter(typeof(Font));
                    return converter.ConvertToString(font);

                }
                return null;
            }
            catch
            {

            }
            return null;
        }
        public static Font ConvertToFont(string fontString)
        {
            try
            {
                System.ComponentModel.TypeConverter converter = System.ComponentModel.TypeDescriptor.GetConverter(typeof(Font));
                // ConvertFromString also uses the current culture, and parse and cast failures
                // both end in the null return below.
                return (Font)converter.ConvertFromString(fontString);
            }
            catch
            {
            }
            return null;
        }
    }

}
