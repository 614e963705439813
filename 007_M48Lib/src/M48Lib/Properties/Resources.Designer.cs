using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Globalization;
using System.Resources;

namespace M48Lib.Properties
{
    [DebuggerNonUserCode, GeneratedCode("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0")]
    internal class Resources
    {
		private static ResourceManager resourceManager;

		private static CultureInfo resourceCulture;

		[EditorBrowsable(EditorBrowsableState.Advanced)]
		internal static ResourceManager ResourceManagerInstance
		{
			get
			{
				if (resourceManager == null)
				{
					resourceManager = new ResourceManager("M48Lib.Properties.Resources", typeof(Resources).Assembly);
				}
				return resourceManager;
			}
		}

		[EditorBrowsable(EditorBrowsableState.Advanced)]
		internal static CultureInfo Culture
		{
			get
			{
				return resourceCulture;
			}
			set
			{
				resourceCulture = value;
			}
		}

		internal static Bitmap BitmapResource1 => (Bitmap)ResourceManagerInstance.GetObject("pbSourceDialog", resourceCulture);

		internal static Bitmap BitmapResource2 => (Bitmap)ResourceManagerInstance.GetObject("pbTargetDialog", resourceCulture);

		internal static Bitmap BitmapResource3 => (Bitmap)ResourceManagerInstance.GetObject("pbInitialValues", resourceCulture);

		internal static string StringResource1 => ResourceManagerInstance.GetString("tab_M48_LOG_TextChanged", resourceCulture);

		internal static string StringResource2 => ResourceManagerInstance.GetString("editAliasFile", resourceCulture);

		internal static byte[] ByteArrayResource1 => (byte[])ResourceManagerInstance.GetObject("GMRAM", resourceCulture);

		internal static byte[] ByteArrayResource2 => (byte[])ResourceManagerInstance.GetObject("Header_OLD", resourceCulture);

		internal static Bitmap BitmapResource4 => (Bitmap)ResourceManagerInstance.GetObject("header_on", resourceCulture);

		internal static Bitmap BitmapResource5 => (Bitmap)ResourceManagerInstance.GetObject("header_off", resourceCulture);

		internal static string StringResource3 => ResourceManagerInstance.GetString("tab_ERLOG_TextChanged", resourceCulture);

		internal static string StringResource4 => ResourceManagerInstance.GetString("get_ERLOG_ordered", resourceCulture);

		internal static string StringResource5 => ResourceManagerInstance.GetString("pbWarnings", resourceCulture);

		internal static Bitmap BitmapResource6 => (Bitmap)ResourceManagerInstance.GetObject("pbSourceDialogOff", resourceCulture);

		internal static Bitmap BitmapResource7 => (Bitmap)ResourceManagerInstance.GetObject("pbTargetDialogOff", resourceCulture);

		internal static string last_calibration_filename => ResourceManagerInstance.GetString("last_calibration_filename", resourceCulture);

		internal static Bitmap BitmapResource8 => (Bitmap)ResourceManagerInstance.GetObject("pbInitialValuesOff", resourceCulture);

		internal Resources()
		{
		}
	}
}
