/*
 * Holds a translation table filled from JSON and resolves labels, comments and document properties
 * for the selected language. Translate finds an id in a LangItem list and uses reflection to read
 * the property named by the lowercased SelectedLangId, falling back to the trimmed id. The LANG
 * descriptors drive language checks, flag lookup and the language menu. SetImages must run before
 * GetLangFlagFromId or BuildDropDownMenuLang can return flags. The lists stay null until something
 * sets them, and each lookup treats null as nothing found.
 */
using MyApp;
using MyApp.Interfaces;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Reflection;
using System.Text;
using System.Windows.Forms;

namespace M48Lib.Utils
{
	public class Translator : ITranslator
	{
		private List<LangItem> labels;
		private List<LangItem> comments;
		private List<LangDescriptor> languages;
		private List<LangProp> docInfo;
		public const string DEFAULT_LANG_ID = "ENG";
		private string selectedLangId;
		/// <summary>
		/// Read from the short JSON key LBL; LANG and DOC_INFO carry no attribute, so Json.NET
		/// matches them by property name.
		/// </summary>
		[JsonProperty("LBL")]
		public List<LangItem> Labels
		{
			get
			{
				return labels;
			}
			set
			{
				labels = value;
			}
		}
		[JsonProperty("COM")]
		public List<LangItem> Comments
		{
			get
			{
				return comments;
			}
			set
			{
				comments = value;
			}
		}
		public List<LangDescriptor> LANG
		{
			get
			{
				return languages;
			}
			set
			{
				languages = value;
			}
		}
		public List<LangProp> DOC_INFO
		{
			get
			{
				return docInfo;
			}
			set
			{
				docInfo = value;
			}
		}
		/// <summary>
		/// Only DOC_INFO is checked, so a table that has DOC_INFO but no labels or languages still
		/// counts as set.
		/// </summary>
		public bool IsSet()
		{
			return DOC_INFO != null;
		}
		/// <summary>
		/// If no public property with this name exists, GetProperty returns null and GetValue then
		/// throws; Translate catches that.
		/// </summary>
		private static object GetPropertyValue(object obj, string propertyName)
		{
			PropertyInfo property = obj.GetType().GetProperty(propertyName);
			return property.GetValue(obj, null);
		}
		/// <summary>
		/// Applies three text replacements in order to the whole string; each later replacement
		/// also sees text produced by the earlier ones, so changing their order can change the
		/// result.
		/// </summary>
		public static string SanitizeReceivedJson(string uglyJson)
		{
			StringBuilder stringBuilder = new StringBuilder(uglyJson);
			stringBuilder.Replace(StringLookup.bxn(22468), StringLookup.bxn(22489));
			stringBuilder.Replace(StringLookup.bxn(22491), StringLookup.bxn(22492));
			stringBuilder.Replace(StringLookup.bxn(22494), StringLookup.bxn(22483));
			return stringBuilder.ToString();
		}
		/// <summary>
		/// Returns the selected-language text of the first item whose id equals the trimmed input.
		/// For example, with SelectedLangId "ENG" the property eng is read. If that value is null,
		/// or no property matches the id (the exception path), the trimmed input is returned
		/// unchanged. A null input throws from Trim before the try.
		/// </summary>
		private string Translate(List<LangItem> items, string stringToTranslate)
		{
			stringToTranslate = stringToTranslate.Trim();
			if (items != null)
			{
				foreach (LangItem current in items)
				{
					if (current.id == stringToTranslate)
					{
						try
						{
							// Property lookup is case-sensitive, so LangItem property names must
							// equal the lowercased language ids; adding a language means adding a
							// matching property.
							object propertyValue = Translator.GetPropertyValue(current, SelectedLangId.ToLower());
							if (propertyValue != null)
							{
								return (string)propertyValue;
							}
							return stringToTranslate;
						}
						catch (Exception)
						{
							return stringToTranslate;
						}
					}
				}
			}
			return stringToTranslate;
		}
		public string GetLBL(string id)
		{
			return this.Translate(Labels, id);
		}
		/// <summary>
		/// Comments have no fallback text. For id " X " with no match, Translate returns "X", which
		/// equals id.Trim(), so the result is "". A real translation identical to its id is dropped
		/// the same way.
		/// </summary>
		public string GetCOM(string id)
		{
			string translated = this.Translate(Comments, id);
			if (translated == id.Trim())
			{
				return "";
			}
			return translated;
		}
		/// <summary>
		/// Matches the id exactly, without trimming as GetLBL does, and returns the first match's
		/// value or an empty string.
		/// </summary>
		public string GetINFO(string id)
		{
			if (DOC_INFO != null)
			{
				foreach (LangProp current in DOC_INFO)
				{
					if (current.id == id)
					{
						return current.value;
					}
				}
			}
			return "";
		}
		/// <summary>
		/// Joins a translated label, a fixed lookup string and a DOC_INFO value; a missing entry
		/// leaves the result ending with the lookup string.
		/// </summary>
		public string GetInfoRevString()
		{
			string text = "";
			text += GetLBL(StringLookup.bxn(22485));
			text += StringLookup.bxn(22523);
			return text + GetINFO(StringLookup.bxn(22524));
		}
		public bool IsValidLangId(string lang_id)
		{
			if (LANG != null)
			{
				foreach (LangDescriptor current in LANG)
				{
					if (current.id == lang_id)
					{
						return true;
					}
				}
			}
			return false;
		}
		public Image GetLangFlagFromId(string lang_id)
		{
			if (LANG != null)
			{
				foreach (LangDescriptor current in LANG)
				{
					if (current.id == lang_id)
					{
						return current.FlagImage;
					}
				}
			}
			return null;
		}
		/// <summary>
		/// Compares the trimmed name case-insensitively and returns the first matching id or an
		/// empty string; a descriptor with a null name throws here.
		/// </summary>
		public string GetLangIdFromName(string lang_name)
		{
			string text = lang_name.Trim().ToLower();
			if (LANG != null)
			{
				foreach (LangDescriptor current in LANG)
				{
					if (current.name.ToLower() == text)
					{
						return current.id;
					}
				}
			}
			return "";
		}
		/// <summary>
		/// Translate reads this on every lookup, so changing it switches all later translations
		/// without reloading the table.
		/// </summary>
		public string SelectedLangId
		{
			get
			{
				return selectedLangId;
			}
			set
			{
				selectedLangId = value;
			}
		}
		/// <summary>
		/// Starts with the language id from the lookup table; until LANG is loaded, IsValidLangId
		/// cannot confirm that id.
		/// </summary>
		public Translator()
		{
			SelectedLangId = StringLookup.bxn(22512);
		}
		/// <summary>
		/// Sets each descriptor's flag image by looking up its flag key in image_list; it does
		/// nothing when either image_list or LANG is null.
		/// </summary>
		public void SetImages(ImageList image_list)
		{
			if (image_list != null && this.LANG != null)
			{
				foreach (LangDescriptor current in this.LANG)
				{
					current.FlagImage = image_list.Images[current.flag];
				}
			}
		}
		/// <summary>
		/// Adds one item per descriptor whose enabled string equals a lookup value, in LANG order,
		/// and every item shares on_click. The item text is the language name, so a handler can map
		/// it back with GetLangIdFromName. Returns an empty menu when LANG is null.
		/// </summary>
		public ToolStripDropDownMenu BuildDropDownMenuLang(EventHandler on_click)
		{
			ToolStripDropDownMenu toolStripDropDownMenu = new ToolStripDropDownMenu();
			if (LANG != null)
			{
				foreach (LangDescriptor current in LANG)
				{
					if (current.enabled == StringLookup.bxn(17224))
					{
						ToolStripMenuItem toolStripMenuItem = new ToolStripMenuItem(current.name, current.FlagImage, on_click);
						toolStripMenuItem.CheckOnClick = false;
						toolStripMenuItem.ImageScaling = ToolStripItemImageScaling.None;
						toolStripMenuItem.Visible = true;
						toolStripDropDownMenu.Items.Add(toolStripMenuItem);
					}
				}
			}
			return toolStripDropDownMenu;
		}
		/// <summary>
		/// One translation row: id is the lookup key, and each lowercase language property holds
		/// that language's text, read by name through reflection.
		/// </summary>
		public class LangItem
		{
			public string id
			{
				get;
				set;
			}
			public string desc
			{
				get;
				set;
			}
			public string ser
			{
				get;
				set;
			}
			public string cze
			{
				get;
				set;
			}
			public string deu
			{
				get;
				set;
			}
			public string eng
			{
				get;
				set;
			}
			public string esp
			{
				get;
				set;
			}
			public string fra
			{
				get;
				set;
			}
			public string ita
			{
				get;
				set;
			}
			public string mag
			{
				get;
				set;
			}
			public string ned
			{
				get;
				set;
			}
			public string pol
			{
				get;
				set;
			}
			public string por
			{
				get;
				set;
			}
			public string pyc
			{
				get;
				set;
			}
			public string rom
			{
				get;
				set;
			}
			public string tur
			{
				get;
				set;
			}
			public string chi
			{
				get;
				set;
			}
			public string bul
			{
				get;
				set;
			}
		}
		/// <summary>
		/// Describes one selectable language; FlagImage is assigned by SetImages from the flag key.
		/// </summary>
		public class LangDescriptor
		{
			public string id
			{
				get;
				set;
			}
			public string comment
			{
				get;
				set;
			}
			public string name
			{
				get;
				set;
			}
			public string flag
			{
				get;
				set;
			}
			public string enabled
			{
				get;
				set;
			}
			public Image FlagImage
			{
				get;
				set;
			}
		}
		/// <summary>
		/// Plain id/value pair searched by GetINFO.
		/// </summary>
		public class LangProp
		{
			public string id
			{
				get;
				set;
			}
			public string value
			{
				get;
				set;
			}
		}
	}
}
