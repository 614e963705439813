/*
 * Keeps a fixed table of user and time entries that mirrors a block of device memory. The block is
 * found through a named characteristic in the adjustable-object map, read and written through
 * CcpLcanDirectWorker, and cut into equal-size slices. Each TripHistoryLog decodes its slice into
 * a hex user code and a local time, and replaces blank slices with a placeholder. StampLatestUser
 * works on whatever Items currently hold, so calling ReadFromDevice first makes it act on device
 * data before WriteToDevice sends the table back. SaveToTempFile writes the table out as JSON.
 */
using ASAP2Lib.Sections;
using M48Lib.Communication.Data;
using M48Lib.Communication.Workers;
using MyApp.Calibration2;
using Newtonsoft.Json;
using System;
using System.IO;

namespace M48Lib.Utils
{
	public class TripHistoryLogs
	{
		public const int NUM = 3;
		private const string LogName = "TripHistoryLogs";
		private string swVersionRead = "";
		private string workspaceName = "";
		private string serialNumber = "";
		public Document CalibrationDocument = new Document();
		/// <summary>
		/// The slot count is NumberLookup.bxr(5); LoadFromBytes, ToByteArray and StampLatestUser
		/// all loop to that same value, so the array must keep that length.
		/// </summary>
		private TripHistoryLogs.TripHistoryLog[] items = new TripHistoryLogs.TripHistoryLog[NumberLookup.bxr(5)];
		public string SwVersionRead
		{
			get
			{
				return swVersionRead;
			}
			set
			{
				swVersionRead = value;
			}
		}
		public string WorkspaceName
		{
			get
			{
				return workspaceName;
			}
			set
			{
				workspaceName = value;
			}
		}
		public string SerialNumber
		{
			get
			{
				return serialNumber;
			}
			set
			{
				serialNumber = value;
			}
		}
		public TripHistoryLogs.TripHistoryLog[] Items
		{
			get
			{
				return items;
			}
			set
			{
				items = value;
			}
		}
		/// <summary>
		/// Loading an all-zero block sends every slot through the blank branch of Parse, so a new
		/// instance starts with placeholder entries rather than null slots.
		/// </summary>
		public TripHistoryLogs()
		{
			byte[] array = new byte[NumberLookup.bxr(68)];
			this.LoadFromBytes(array);
		}
		/// <summary>
		/// Slot i takes the NumberLookup.bxr(24) bytes starting at i * NumberLookup.bxr(24); data
		/// shorter than NumberLookup.bxr(5) such slices makes Array.Copy throw.
		/// </summary>
		private void LoadFromBytes(byte[] data)
		{
			for (int i = 0; i < NumberLookup.bxr(5); i++)
			{
				byte[] array = new byte[NumberLookup.bxr(24)];
				Array.Copy(data, i * NumberLookup.bxr(24), array, 0, NumberLookup.bxr(24));
				this.Items[i] = new TripHistoryLogs.TripHistoryLog(array);
			}
		}
		/// <summary>
		/// Inverse of LoadFromBytes: each slot's bytes go back at the same offset into a block of
		/// NumberLookup.bxr(68) bytes, the same length the device read and write use.
		/// </summary>
		public byte[] ToByteArray()
		{
			byte[] array = new byte[NumberLookup.bxr(68)];
			for (int i = 0; i < NumberLookup.bxr(5); i++)
			{
				byte[] array2 = this.Items[i].ToByteArray();
				Array.Copy(array2, 0, array, i * NumberLookup.bxr(24), NumberLookup.bxr(24));
			}
			return array;
		}
		/// <summary>
		/// Serializes the whole object, including CalibrationDocument, as indented JSON;
		/// SaveToTempFile writes this text.
		/// </summary>
		public string ToString()
		{
			return JsonConvert.SerializeObject(this, Formatting.Indented);
		}
		/// <summary>
		/// When the characteristic named by the lookup string is absent, nothing is read and Items
		/// keep their previous values; otherwise the block at its P_Address replaces every slot.
		/// </summary>
		internal void ReadFromDevice()
		{
			T_CHARACTERISTIC t_CHARACTERISTIC;
			bool flag = AppContext.GlobalState.AdjustableObjects.TryGetValue(StringLookup.bxn(22516), out t_CHARACTERISTIC);
			if (flag)
			{
				MapVectorRead mapVectorRead = CcpLcanDirectWorker.DirectReadMap(new MapVectorToRead(StringLookup.bxn(22516), NumberLookup.bxr(68), 1, (long)t_CHARACTERISTIC.P_Address));
				this.LoadFromBytes(mapVectorRead.Values);
			}
		}
		/// <summary>
		/// First refreshes LastConnect on every slot whose UserCode equals the value from
		/// Environment2.gf(); more than one slot can match.
		/// </summary>
		internal void StampLatestUser()
		{
			bool flag = false;
			for (int i = 0; i < NumberLookup.bxr(5); i++)
			{
				if (this.Items[i].UserCode == AppContext.Environment2.gf())
				{
					this.Items[i].LastConnect = DateTime.Now;
					flag = true;
				}
			}
			if (!flag)
			{
				// With no match, the slot with the earliest LastConnect not later than now is
				// reused. Because the test is <=, ties go to the later index: times 10:00, 09:00,
				// 09:00 pick index 2. If every time is later than now, slot 0 is used.
				DateTime t = Common.CurrentEpochTimeLocal();
				int num = 0;
				for (int j = 0; j < NumberLookup.bxr(5); j++)
				{
					if (this.Items[j].LastConnect <= t)
					{
						num = j;
						t = this.Items[j].LastConnect;
					}
				}
				this.Items[num].LastConnect = DateTime.Now;
				this.Items[num].UserCode = AppContext.Environment2.gf();
			}
		}
		/// <summary>
		/// Writes the whole table back at the characteristic's address; the write is skipped
		/// without notice when the characteristic is missing.
		/// </summary>
		internal void WriteToDevice()
		{
			T_CHARACTERISTIC t_CHARACTERISTIC;
			bool flag = AppContext.GlobalState.AdjustableObjects.TryGetValue(StringLookup.bxn(22516), out t_CHARACTERISTIC);
			if (flag)
			{
				CcpLcanDirectWorker.DirectWriteMap(new MapVectorToWrite(StringLookup.bxn(22516), NumberLookup.bxr(68), 1, (long)t_CHARACTERISTIC.P_Address, this.ToByteArray()));
			}
		}
		/// <summary>
		/// Builds the file name from the temp path, a lookup string, the UTC time formatted with a
		/// lookup pattern and another lookup string, so each call writes a new file unless two
		/// formatted times coincide.
		/// </summary>
		internal void SaveToTempFile()
		{
			string contents = this.ToString();
			File.WriteAllText(AppContext.Environment2.fd.TempPath + StringLookup.bxn(22404) + DateTime.UtcNow.ToString(StringLookup.bxn(22420)) + StringLookup.bxn(16571), contents);
		}
		public class TripHistoryLog
		{
			public const int SIZE = 36;
			public string UserCode
			{
				get;
				set;
			}
			public DateTime LastConnect
			{
				get;
				set;
			}
			/// <summary>
			/// The placeholder is the lookup string repeated once for each character of the
			/// Environment2.gf() value.
			/// </summary>
			private static string BuildEmptyUserCode()
			{
				string text = "";
				for (int i = 0; i < AppContext.Environment2.gf().Length; i++)
				{
					text += StringLookup.bxn(22459);
				}
				return text;
			}
			public TripHistoryLog()
			{
				this.UserCode = TripHistoryLogs.TripHistoryLog.BuildEmptyUserCode();
				this.LastConnect = Common.CurrentEpochTimeLocal();
			}
			/// <summary>
			/// The first NumberLookup.bxr(40) bytes of the slice are the user code and the next
			/// NumberLookup.bxr(6) bytes are the timestamp.
			/// </summary>
			public TripHistoryLog(byte[] byteArray)
			{
				byte[] array = new byte[NumberLookup.bxr(40)];
				byte[] array2 = new byte[NumberLookup.bxr(6)];
				Array.Copy(byteArray, 0, array, 0, NumberLookup.bxr(40));
				Array.Copy(byteArray, NumberLookup.bxr(40), array2, 0, NumberLookup.bxr(6));
				this.Parse(array, array2);
			}
			public TripHistoryLog(byte[] user_code, byte[] last_connect)
			{
				this.Parse(user_code, last_connect);
			}
			/// <summary>
			/// If either part is all zero, the whole entry gets the placeholder code and the time
			/// from Common.CurrentEpochTimeLocal(), so a partly written slice never yields a
			/// half-valid entry.
			/// </summary>
			private void Parse(byte[] userCodeBytes, byte[] lastConnectBytes)
			{
				bool flag = this.IsAllZero(userCodeBytes);
				if (flag)
				{
					this.UserCode = TripHistoryLogs.TripHistoryLog.BuildEmptyUserCode();
					this.LastConnect = Common.CurrentEpochTimeLocal();
				}
				else
				{
					bool flag2 = this.IsAllZero(lastConnectBytes);
					if (flag2)
					{
						this.UserCode = TripHistoryLogs.TripHistoryLog.BuildEmptyUserCode();
						this.LastConnect = Common.CurrentEpochTimeLocal();
					}
					else
					{
						this.UserCode = Common.ByteArrayToHexString(userCodeBytes);
						this.LastConnect = Common.ByteArrayToEpochTimeLocal(lastConnectBytes);
					}
				}
			}
			/// <summary>
			/// Hex-decodes UserCode and encodes LastConnect at the same offsets Parse reads; the
			/// decoded code must supply at least NumberLookup.bxr(40) bytes, or Array.Copy throws.
			/// </summary>
			public byte[] ToByteArray()
			{
				byte[] array = new byte[NumberLookup.bxr(24)];
				byte[] array2 = Common.HexStringToByteArray(this.UserCode);
				byte[] array3 = Common.EpochTimeLocalToByteArray(this.LastConnect);
				Array.Copy(array2, array, NumberLookup.bxr(40));
				Array.Copy(array3, 0, array, NumberLookup.bxr(40), NumberLookup.bxr(6));
				return array;
			}
			/// <summary>
			/// An empty array counts as all zero.
			/// </summary>
			private bool IsAllZero(byte[] byteArray)
			{
				for (int i = 0; i < byteArray.Length; i++)
				{
					byte b = byteArray[i];
					if (b != 0)
					{
						return false;
					}
				}
				return true;
			}
		}
	}
}
