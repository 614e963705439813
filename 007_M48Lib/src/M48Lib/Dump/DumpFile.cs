/*
 * Stores a memory dump and its metadata as XML inside a password-protected zip. Save first renders
 * the memory blocks as Motorola S19 text into Data, because Blocks is not written to XML, and then
 * serializes and zips the object. Open reverses this: it unzips, rewrites known firmware version
 * strings in the XML, deserializes, and rebuilds Blocks from Data. Both report errors through
 * AppContext.ShowError instead of throwing.
 */
using System;
using System.Xml.Serialization;
using System.IO;

using ASAP2Lib;
using ASAP2Lib.Sections;

using CommonLib;
using CommonLib.Memory;

using CustomLib;

using M48Lib.Communication.Data;

namespace M48Lib.Dump
{
	[Serializable]
	public class DumpFile
	{
		public byte OptionByte0 = 0x00;
		public byte OptionByte1 = 0x00;
		public byte OptionByte2 = 0x00;
		public byte OptionByte3 = 0x00;

		public DateTime SaveTime = DateTime.Now;
		public string FirmwareVersion = "";
		public string Name = "";

		/// <summary>
		/// Not written to XML; Open and Save keep it in step with Data, so a change to Blocks
		/// reaches the file only through Save.
		/// </summary>
		[XmlIgnore]
		public BlockCollection Blocks = new BlockCollection();

		public string Data = "";

		/// <summary>
		/// The FirmwareVersion match needs only the opening tag plus the old value, so any trailing
		/// text survives. For example, "&lt;FirmwareVersion&gt;X_Application_V29_Or_Newer..." gains
		/// the "BS12." prefix. The ProgramFirmwareVersion match needs the whole element.
		/// </summary>
		private static string Replace(string text, string old_version, string new_version)
		{
			string old_xml;
			string new_xml;

			old_xml = "<FirmwareVersion>" + old_version;
			new_xml = "<FirmwareVersion>" + new_version;

			text = text.Replace(old_xml, new_xml);

			old_xml = "<ProgramFirmwareVersion>" + old_version + "</ProgramFirmwareVersion>";
			new_xml = "<ProgramFirmwareVersion>" + new_version + "</ProgramFirmwareVersion>";

			text = text.Replace(old_xml, new_xml);

			return (text);
		}

		public static DumpFile Open(string p_filename, string p_password)
		{
			try
			{
				string text = ZipHelper.UnzipText(p_filename, p_password);

				text = Replace(text, "X_BootLoader_V28_Or_Older", "BS12.X_BootLoader_V28_Or_Older");
				text = Replace(text, "X_Application_V29_Or_Newer", "BS12.X_Application_V29_Or_Newer");

				XmlSerializer xmlSerializer = new XmlSerializer(typeof(DumpFile));
				StringReader stringReader = new StringReader(text);
				DumpFile p_DUMP_FILE = (DumpFile)xmlSerializer.Deserialize(stringReader);
				// The serializer skips Blocks, so it must be rebuilt from the S19 text in Data
				// after deserializing.
				p_DUMP_FILE.Blocks = new FileFormatMotorolaS19(CommonLib.Utils.Convert.GetBytes(p_DUMP_FILE.Data)).MemoryBlocks();
				stringReader.Close();

				return (p_DUMP_FILE);
			}
			catch (Exception ex)
			{
				// Any failure in unzipping, rewriting or parsing ends here, and the caller gets
				// null.
				AppContext.ShowError(ex.Message);
			}

			return null;
		}

		public static bool Save(string p_filename, string p_password, DumpFile o)
		{
			try
			{
				// Must run before serializing, or the XML carries stale or empty Data.
				o.Data = new BinaryConverterMotorolaS19(o.Blocks).Text;

				MemoryStream memoryStream = new MemoryStream();
				XmlSerializer xmlSerializer = new XmlSerializer(typeof(DumpFile));
				xmlSerializer.Serialize(memoryStream, o);
				ZipHelper.ZipBinary(p_filename, p_password, memoryStream.ToArray(), p_filename);

				return (true);
			}
			catch (Exception ex)
			{
				AppContext.ShowError(ex.Message);
			}

			return (false);
		}
	}
}
