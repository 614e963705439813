using System.Drawing;
using System.Drawing.Drawing2D;

namespace CommonLib
{
    public static class ImageExtensionMethods
    {
        /// <summary>
        /// Rotates an image about its center by rotationAngle degree. A new
        /// Image is returned (please free in reference).
        /// </summary>
        public static Image Rotate(this Image img, float rotationAngle)
        {
            Bitmap rotatedImage = new Bitmap(img.Width, img.Height);
            Graphics gfx = Graphics.FromImage(rotatedImage);
            
                // Set the rotation point to the center in the matrix
            gfx.TranslateTransform(rotatedImage.Width / 2f, rotatedImage.Height / 2f);

                // Rotate
            gfx.RotateTransform(rotationAngle);

                // Restore rotation point in the matrix
            gfx.TranslateTransform(- (float) rotatedImage.Width / 2, - (float)rotatedImage.Height / 2);
            gfx.InterpolationMode = InterpolationMode.HighQualityBicubic;
                // Draw the image on the bitmap
            gfx.DrawImage(img, new Point(0, 0));
            gfx.Dispose();
            return rotatedImage;
        }
    }
}
