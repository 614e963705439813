using System.CodeDom.Compiler;

namespace M48Lib.Properties
{
    [GeneratedCode("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "15.8.0.0")]
    internal sealed class Settings : System.Configuration.ApplicationSettingsBase
    {
		private static Settings defaultInstance = (Settings)Synchronized(new Settings());

		public static Settings Instance => defaultInstance;

		public Settings()
		{
		}
	}
}
