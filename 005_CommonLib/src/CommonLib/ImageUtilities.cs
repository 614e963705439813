using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.Drawing.Drawing2D;

namespace CommonLib
{
	public static class ImageUtilities
	{
		static Dictionary<string, ImageCodecInfo> encoders;

		/// <summary>
		/// A quick lookup for getting image encoders
		/// </summary>
		public static Dictionary<string, ImageCodecInfo> Encoders
		{
			// Filled once on first use, keyed by lower-case MIME type.
			get
			{
				if (encoders == null)
				{
					encoders = new Dictionary<string, ImageCodecInfo>();
				}

				// Add throws on a repeated key, so two encoders with the same MIME type would make
				// this getter throw.
				if (encoders.Count == 0)
				{
					// get all the codecs
					foreach (ImageCodecInfo codec in ImageCodecInfo.GetImageEncoders())
					{
						encoders.Add(codec.MimeType.ToLower(), codec);
					}
				}

				return encoders;
			}
		}
		
		/// <summary>
		/// Resize the image to the specified width and height.
		/// </summary>
		/// <param name="image">The image to resize.</param>
		/// <param name="width">The width to resize to.</param>
		/// <param name="height">The height to resize to.</param>
		/// <returns>The resized image.</returns>
		public static Bitmap ResizeImage(Image image, Int32 width, Int32 height)
		{
			var destImage = new Bitmap(width, height);

			// Copies the source DPI so the result keeps the same physical size.
			destImage.SetResolution(image.HorizontalResolution, image.VerticalResolution);

			using (var graphics = Graphics.FromImage(destImage))
			{
				graphics.CompositingQuality = CompositingQuality.HighQuality;
				graphics.InterpolationMode = InterpolationMode.HighQualityBicubic;
				graphics.SmoothingMode = SmoothingMode.HighQuality;
				// Stretches to the exact size given; aspect ratio is not kept.
				graphics.DrawImage(image, 0, 0, destImage.Width, destImage.Height);
			}

			return destImage;
		}

		/// <summary>
		/// Returns the image codec with the given mime type
		/// </summary>
		public static ImageCodecInfo GetEncoderInfo(String mimeType)
		{
			// Lower-cased to match the keys; a null mimeType throws here. Unknown types return
			// null.
			var t = mimeType.ToLower();
			ImageCodecInfo encoder = null;
			if (Encoders.ContainsKey(t)) encoder = Encoders[t];
			return encoder;
		}

		/// <summary>
		/// Saves an image as a jpeg image, with the given quality
		/// </summary>
		public static void SaveJpeg(String path, Image image, int quality)
		{
			// Quality is the JPEG encoder's 0 to 100 scale; other values are rejected before
			// encoding.
			if (quality < 0 || quality > 100)
				throw new ArgumentOutOfRangeException(String.Format("Jpeg image quality must be between 0 and 100, with 100 being the highest quality. A value of {0} was specified.", quality));

			// Encoder parameter for image quality
			var qualityParam = new EncoderParameter(System.Drawing.Imaging.Encoder.Quality, (long)quality);

			var jpegCodec = GetEncoderInfo("image/jpeg");

			// Create a collection of all parameters that we will pass to the encoder
			var encoderParams = new EncoderParameters(1);
			encoderParams.Param[0] = qualityParam;

			// Save the image using the codec and the parameters
			image.Save(path, jpegCodec, encoderParams);
		}
	}
}
