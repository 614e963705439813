/*
 * Splits an object's string form into LZMA-compressed chunks and reassembles it, and keeps a list
 * of ConnectInfo entries. PartCollection<T> builds Parts of at most 8192 bytes that share one
 * random Id and carry their Index and the Total count. BuildObject sorts the parts by Index, joins
 * and decompresses them, and lets a new T parse the string. ConnectInfoCollection keeps one entry
 * per ProgramSelector, FirmwareVersion and SoftwareCode, refreshes its receive time when that
 * entry is seen again, and drops entries unseen for over a second.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Text;

namespace M48Lib.PubnubHelper
{
	/// <summary>
	/// BuildObject creates T through Activator and casts it to IPubnubPart, so T needs that
	/// interface as well as a parameterless constructor.
	/// </summary>
	public class PartCollection<T> : List<Part> where T : new ()
	{
		private const int MAX_PART_LENGTH = 8192;
		private string encoded_object = "";

		public PartCollection()
		{
		}

		public PartCollection(MyApp.Interfaces.IPubnubPart pubnub_part)
		{
			// Every part of one object gets this same Id, which tells objects apart.
			int id = new Random().Next();
			encoded_object = pubnub_part.ToPubnubString();

			byte[] bytes = SevenZip.Compression.LZMA.SevenZipHelper.Compress(Encoding.UTF8.GetBytes(encoded_object));
			// Ceiling division: 20000 compressed bytes give 20000/8192 = 2, and since 2*8192 =
			// 16384 < 20000 the total becomes 3.
			int total = (bytes.Length / MAX_PART_LENGTH);
			if (total * MAX_PART_LENGTH < bytes.Length) { total += 1; }

			for (int index = 0; index < total; index += 1)
			{
				Part p = new Part();
				p.Id = id;
				p.Index = index;
				p.Total = total;

				int length;
				// The last part takes the remainder, 20000 - 2*8192 = 3616 bytes in the example
				// above; every other part is full.
				if (index == (total - 1)) { length = (bytes.Length - MAX_PART_LENGTH * index); }
				else { length = MAX_PART_LENGTH; }

				p.Bytes = new byte[length];

				Array.Copy(bytes, MAX_PART_LENGTH * index, p.Bytes, 0, length);

				this.Add(p);
			}
		}

		public object BuildObject()
		{
			// Sorting uses Part's CompareTo, so parts may be added in any order. Id and Total are
			// not checked here, so the collection must hold the parts of only one object.
			this.Sort();

			List<byte> list = new List<byte>();
			for (int index = 0; index < this.Count; index += 1) { list.AddRange(this[index].Bytes); }

			byte[] bytes = SevenZip.Compression.LZMA.SevenZipHelper.Decompress(list.ToArray());
			String ss = Encoding.UTF8.GetString(bytes);

			// Returns whatever FromPubnubString returns, which need not be the created T itself.
			return (((MyApp.Interfaces.IPubnubPart)Activator.CreateInstance<T>()).FromPubnubString(ss));
		}
	}

	public class Part : IComparable<Part>
	{
		private int _id;
		private int _index;
		private int _total;
		private byte[] _bytes;

		public int Id { get { return (_id); } set { _id = value; } }
		public int Index { get { return (_index); } set { _index = value; } }
		public int Total { get { return (_total); } set { _total = value; } }
		public byte[] Bytes { get { return (_bytes); } set { _bytes = value; } }

		/// <summary>
		/// Orders parts by Index alone.
		/// </summary>
		int IComparable<Part>.CompareTo(Part o) { return (this.Index.CompareTo(o.Index)); }
	}

	public class ConnectInfo : IEquatable<ConnectInfo>, IComparable<ConnectInfo>
	{
		private string _program_selector;
		private string _firmware_version;
		private string _software_code;
		private int _counter = 0;
		private DateTime _receive_time = DateTime.Now;
		private int _base_code = 0;

		public string ProgramSelector { get { return (_program_selector); } set { _program_selector = value; } }
		public string FirmwareVersion { get { return (_firmware_version); } set { _firmware_version = value; } }
		public string SoftwareCode { get { return (_software_code); } set { _software_code = value; } }
		public int MessageCounter { get { return (_counter); } set { _counter = value; } }
		public DateTime ReceiveTime { get { return (_receive_time); } }
		public int BaseCode { get { return (_base_code); } set { _base_code = value; } }

		/// <summary>
		/// True once more than one second has passed since construction or the last
		/// UpdateReceiveTime.
		/// </summary>
		public bool IsOld { get { return (DateTime.Now.Subtract(this._receive_time).TotalSeconds > 1); } }

		public void UpdateReceiveTime()
		{
			_receive_time = DateTime.Now;
		}

		public string GetMenuText()
		{
			string str = "";

			// The base code is zero-padded to eight digits, e.g. 42 gives "00000042, cS : ..., Fw
			// : ...". SearchFromMenuText depends on this exact text.
			str += BaseCode.ToString("D8");
			str += ", ";
			str += "cS : ";
			str += this.SoftwareCode;
			str += ", ";
			str += "Fw : ";
			str += this.FirmwareVersion;

			return (str);
		}

		/// <summary>
		/// Equality ignores MessageCounter, ReceiveTime and BaseCode, so an entry with a new
		/// counter matches the stored one.
		/// </summary>
		public bool Equals(ConnectInfo other)
		{
			if (this.ProgramSelector != other.ProgramSelector) { return (false); }
			if (this.FirmwareVersion != other.FirmwareVersion) { return (false); }
			if (this.SoftwareCode != other.SoftwareCode) { return (false); }

			return (true);
		}

		/// <summary>
		/// Orders by ProgramSelector, then SoftwareCode, then FirmwareVersion.
		/// </summary>
		public int CompareTo(ConnectInfo o)
		{
			if (this.ProgramSelector != o.ProgramSelector) { return (this.ProgramSelector.CompareTo(o.ProgramSelector)); }
			if (this.SoftwareCode != o.SoftwareCode) { return (this.SoftwareCode.CompareTo(o.SoftwareCode)); }
			return (this.FirmwareVersion.CompareTo(o.FirmwareVersion));
		}
	}

	public class AliveMessage
	{
		private string _alive_message;
		private string _current_pagekey;

		public string Message { get { return (_alive_message); } set { _alive_message = value; } }
		public string CurrentPageKey { get { return (_current_pagekey); } set { _current_pagekey = value; } }

		public AliveMessage(string msg) { this.Message = msg; this.CurrentPageKey = ""; }
	}

	public class ConnectInfoCollection : Collection<ConnectInfo>
	{
		public ConnectInfoCollection() { }

		/// <summary>
		/// Rescans from the start after each removal, because RemoveAt shifts the later indexes.
		/// Returns true if anything was removed.
		/// </summary>
		public bool RemoveOld()
		{
			bool removed = false;
			while (true)
			{
				int index;
				for (index = 0; index < this.Count; index++) { if (this[index].IsOld) { break; } }
				if (index >= this.Count) { break; }

				this.RemoveAt(index);
				removed = true;
			}

			return (removed);
		}

		public ConnectInfo SearchFromMenuText(string menu_text)
		{
			for (int index = 0; index < this.Count; index++)
			{
				if (this[index].GetMenuText() == menu_text) { return (this[index]); }
			}

			return (null);
		}

		/// <summary>
		/// A string that does not parse as an int returns null; otherwise the first entry with that
		/// base code is returned.
		/// </summary>
		public ConnectInfo SearchFromBaseCode(string s_base_code)
		{
			int base_code;
			if (int.TryParse(s_base_code, out base_code))
			{
				for (int index = 0; index < this.Count; index++)
				{
					if (this[index].BaseCode == base_code) { return (this[index]); }
				}
			}
			return (null);
		}

		/// <summary>
		/// Hides Collection.Add with new, so the dedup applies only when called through a
		/// ConnectInfoCollection reference. Contains and IndexOf use ConnectInfo.Equals. For a
		/// known entry, the stored object keeps its identity and BaseCode but takes the new counter
		/// and a fresh receive time, and the call returns false. A new entry is stamped and
		/// appended, and the call returns true.
		/// </summary>
		public new bool Add(ConnectInfo c)
		{
			if (this.Items.Contains(c))
			{
				int index = this.IndexOf(c);
				this[index].MessageCounter = c.MessageCounter;
				this[index].UpdateReceiveTime();
				return (false);
			}
			else
			{
				c.UpdateReceiveTime();
				base.Add(c);
				return (true);
			}
		}

		public void AddRange(ConnectInfoCollection c)
		{
			// Goes through the deduplicating Add, so repeated entries update the existing ones.
			for (int index = 0; index < c.Count; index++) { this.Add(c.Items[index]); }
		}
	}
}
