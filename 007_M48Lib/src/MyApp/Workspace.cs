using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using System.Xml.Serialization;
using CommonLib;
using CommonLib.Memory;
using MyApp.FormConfig;
using MyApp.Interfaces;

namespace MyApp
{
    /// <summary>
    /// The workspace file: its A2L text, the forms and page titles, the worker and its
    /// communication settings, and the memory maps. It is kept as XML, zipped with the workspace
    /// password when the save options ask for it.
    /// </summary>
    public class Workspace : IPubnubPart
    {
        public string ASAP2FileName { get; set; } = "";
        public DateTime ASAP2FileDateUTC { get; set; }
        public string ASAP2Text { get; set; } = "";
        public string MainModuleName { get; set; } = "";
        public FormConfigCollection Configs { get; set; } = new FormConfigCollection();
        public List<string> PageTitles { get; set; }
        public PanelOptions WorkspacePanelOptions { get; set; } = new PanelOptions();
        public ushort Revision { get; set; } = 1;
        public string ExpectedFirmwareVersion { get; set; } = "";
        public ushort FirmwareVersionMaxLength { get; set; }

        public string WorkerType { get; set; } = "";
        public MapCollection MemoryMaps { get; set; } = new MapCollection();
        public bool LeastSignificantByteFirst { get; set; }
        public bool FourByteAddressFlag { get; set; }
        public string UnlockString { get; set; } = "";
        public string PGM_UnlockString { get; set; } = "";
        public bool UnlockStringIsHexValues { get; set; }
        public string IdMessageHexValues { get; set; } = "";
        public int DefaultBaudRate { get; set; }
        public int MaxBaudRate { get; set; }
        public bool ChangeBaudRateFlag { get; set; }
        public int MaxSerialReadErrors { get; set; } = 3;
        public int ReadBufferMaxLength { get; set; }
        public int ReadMultiBufferMaxLength { get; set; }
        public int WriteBufferMaxLength { get; set; }
        public max_Comm.EVSABEX_ChecksumType ChecksumType { get; set; }
        public ushort CCP_CRO { get; set; }
        public ushort CCP_DTO { get; set; }
        public ushort CCP_StationId { get; set; }
        public ushort CCP_StationIdBoot { get; set; }
        public int CCP_Baudrate_ComboBoxIndex { get; set; }
        public bool CCP_ResetInterfaceOnConnect { get; set; }

        /// <summary>For the XML reader, which adds the saved page titles itself.</summary>
        public Workspace() : this(false) { }

        /// <summary>A new workspace has one empty title per page.</summary>
        public Workspace(bool empty_pages)
        {
            PageTitles = empty_pages ? Enumerable.Repeat("", MyApp.Utils.PageUtilities.MAX_PAGE_END).ToList() : new List<string>();
        }

        public string GetRevString()
        {
            return "Rev. " + Revision;
        }

        /// <summary>The unlock text as the hex key string the drivers take.</summary>
        public static string UnlockToKeyString(string unlock, bool is_hex_values)
        {
            if (is_hex_values) return unlock.Replace(" ", "");
            return BitConverter.ToString(Encoding.ASCII.GetBytes(unlock)).Replace("-", "");
        }

        /// <summary>
        /// Opens file_name; with no name, a dialog asks for one and file_name becomes the choice.
        /// Null when cancelled or unreadable.
        /// </summary>
        public static Workspace Open(ref string file_name, bool show_xml)
        {
            if (string.IsNullOrEmpty(file_name))
            {
                OpenFileDialog d = new OpenFileDialog();
                d.Filter = "Workspace (*" + StringLookup.Get(17973) + ")|*" + StringLookup.Get(17973) + (show_xml ? "|XML (*.xml)|*.xml" : "") + "|*.*|*.*";
                if (d.ShowDialog() != DialogResult.OK) return null;
                file_name = d.FileName;
            }
            return OpenCx(file_name, true);
        }

        /// <summary>Reads a workspace from a file (is_file) or from its own text.</summary>
        public static Workspace OpenCx(string name, bool is_file)
        {
            try
            {
                if (!is_file) return FromXml(name);
                try
                {
                    return FromXml(File.ReadAllText(name));
                }
                catch (InvalidOperationException)
                {
                    return FromXml(CustomLib.ZipHelper.UnzipText(name, StringLookup.Get(21235)));
                }
            }
            catch (Exception)
            {
                return null;
            }
        }

        public static bool Save(string file_name, Workspace ws, bool zipped)
        {
            try
            {
                string xml = ws.ToPubnubString();
                if (zipped)
                    CustomLib.ZipHelper.ZipBinary(file_name, StringLookup.Get(21235), Encoding.UTF8.GetBytes(xml), Path.GetFileNameWithoutExtension(file_name) + ".xml");
                else
                    File.WriteAllText(file_name, xml);
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        static Workspace FromXml(string xml)
        {
            using (StringReader reader = new StringReader(xml))
            {
                return (Workspace)new XmlSerializer(typeof(Workspace)).Deserialize(reader);
            }
        }

        public string ToPubnubString()
        {
            using (StringWriter writer = new StringWriter())
            {
                new XmlSerializer(typeof(Workspace)).Serialize(writer, this);
                return writer.ToString();
            }
        }

        public object FromPubnubString(string t)
        {
            return FromXml(t);
        }

        /// <summary>Look of the home and page panels; coordinates are stored relative to the panel width.</summary>
        public class PanelOptions
        {
            [XmlIgnore] public Color BackColor { get; set; } = SystemColors.Control;
            [XmlIgnore] public Bitmap BackgroundImage { get; set; }
            public ImageLayout BackgroundImageLayout { get; set; } = ImageLayout.Zoom;
            public bool DrawBackgroundImageInHomePanel { get; set; }
            public double ButtonsMarginLeft { get; set; }
            public double ButtonsMarginTop { get; set; }
            public double ButtonsHorizontalSpacing { get; set; }
            public double ButtonsVerticalSpacing { get; set; }
            public double ButtonsBorderSize { get; set; }
            [XmlIgnore] public Font ButtonsKeyFont { get; set; } = SystemFonts.DefaultFont;
            [XmlIgnore] public Font ButtonsTitleFont { get; set; } = SystemFonts.DefaultFont;
            public int UpgradeValue { get; set; }

            [Browsable(false), XmlElement("BackColor")]
            public SerializableColor BackColorXml { get { return BackColor; } set { BackColor = value; } }
            [Browsable(false), XmlElement("BackgroundImage")]
            public SerializableBitmap BackgroundImageXml { get { return BackgroundImage; } set { BackgroundImage = value; } }
            [Browsable(false), XmlElement("ButtonsKeyFont")]
            public SerializableFont ButtonsKeyFontXml { get { return ButtonsKeyFont; } set { ButtonsKeyFont = value; } }
            [Browsable(false), XmlElement("ButtonsTitleFont")]
            public SerializableFont ButtonsTitleFontXml { get { return ButtonsTitleFont; } set { ButtonsTitleFont = value; } }
        }
    }
}
