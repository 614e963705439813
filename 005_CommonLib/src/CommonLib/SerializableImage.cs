/*
 * Makes a Bitmap storable by XmlSerializer. The bitmap property itself is ignored, and a
 * byte-array element named BitmapValue carries the image encoded as BMP, which XmlSerializer
 * writes as base64. BitmapXmlConverter performs both conversions and returns null, not an
 * exception, on a null or unreadable input.
 */
using System;
using System.Linq;
using System.Xml.Serialization;
using System.Drawing;
using System.IO;

namespace CommonLib
{
    [Serializable]
    public class SerializableBitmap
    {
        public SerializableBitmap()
        {
            this.BitmapValue = null;
        }
        public SerializableBitmap(Bitmap bmp)
        {
            this.BitmapValue = bmp;
        }
        [XmlIgnore]
        public Bitmap BitmapValue { get; set; }

        [XmlElement("BitmapValue")]
        public byte[] SerializeBitmapAttribute
        {
            get { return BitmapXmlConverter.ConvertToBytes(BitmapValue); }
            set { BitmapValue = BitmapXmlConverter.ConvertToBitmap(value); }
        }
        public static implicit operator Bitmap(SerializableBitmap serializeableBitmap)
        {
            // A null wrapper converts to a null bitmap.
            if (serializeableBitmap == null) return null;
            return serializeableBitmap.BitmapValue;
        }
        public static implicit operator SerializableBitmap(Bitmap bmp)
        {
            return new SerializableBitmap(bmp);
        }
    }

    public static class BitmapXmlConverter
    {
        public static byte[] ConvertToBytes(Bitmap bmp)
        {
            try
            {
                if (bmp != null)
                {
                    using (MemoryStream ms = new MemoryStream())
                    {
                        // The image is saved as BMP whatever its source format, and an exception
                        // while saving leads to the null return below.
                        bmp.Save(ms, System.Drawing.Imaging.ImageFormat.Bmp);
                        return ms.ToArray();
                    }
                }
                return null;
            }
            catch
            {

            }
            return null;
        }
        public static Bitmap ConvertToBitmap(byte[] b)
        {
            try
            {
                // A null array makes the MemoryStream constructor throw, which is caught, so the
                // result is null.
                using (MemoryStream ms = new MemoryStream(b))
                using (Bitmap tmp = new Bitmap(ms))
                {
                    // Copying into a new Bitmap detaches the result from the stream, which GDI+
                    // needs to stay open for a bitmap loaded from it, so both the stream and tmp
                    // can be disposed here.
                    return new Bitmap(tmp);
                }

            }
            catch
            {
            }
            return null;
        }
    }

}
