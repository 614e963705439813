/*
 * Lets the user pick a dump file through WinForms dialogs and moves values between that dump and
 * the open forms. OpenDumpFile builds a DumpFile from a password-zipped .dmp, after the user
 * confirms its metadata, or from a Motorola S19 or Intel hex file. LoadDump reads each adjustable
 * and map vector the forms ask for from the dump's memory blocks. MergeDump writes the forms'
 * current values into those blocks and hands the result to Save. The chosen file name is passed by
 * ref so the save dialog can start from the merged file.
 */
using System;
using System.Windows.Forms;

using ASAP2Lib;
using ASAP2Lib.Sections;

using CommonLib;
using M48Lib;
using M48Lib.Communication;
using MyApp.BaseForm;

using M48Lib.Communication.Data;

using CustomLib;
using CommonLib.Memory;

namespace M48Lib.Dump
{
	public static class DumpHelper
	{
		/// <summary>
		/// Starts with an empty name, so the dialog opens with no file preselected.
		/// </summary>
		private static DumpFile OpenDumpFile(String title, String password)
		{
			String fileName = "";
			return (OpenDumpFile(title, password, ref fileName));
		}
		private static DumpFile OpenDumpFile(String title, String password, ref String fileName)
		{
			OpenFileDialog openFileDialog = new OpenFileDialog();
			openFileDialog.Title = title;
			openFileDialog.Filter = "Dump Files (*.dmp)|*.dmp|S19 Files (*.s19)|*.s19|Hex Files (*.hex)|*.hex|All Files (*.*)|*.*";
			// FilterIndex is one-based, so 4 selects "All Files".
			openFileDialog.FilterIndex = 4;
			openFileDialog.RestoreDirectory = false;

			if (fileName != "") { openFileDialog.FileName = fileName; }

			// Null covers a cancel, a .dmp that fails to open, a declined confirmation and an
			// unknown extension; callers treat all of these as "do nothing".
			if (openFileDialog.ShowDialog() != DialogResult.OK) { return (null); }

			DumpFile dump_file = null;
			fileName = openFileDialog.FileName.Trim();

			// The format is chosen from the extension alone, compared case-insensitively after
			// trimming.
			if (fileName.ToLower().EndsWith(".dmp"))
			{
				dump_file = DumpFile.Open(openFileDialog.FileName, password);

				if (dump_file == null) { return (null); }

				if (AppContext.ConfirmAction("Firmware Version: " + dump_file.FirmwareVersion + "\r\n" +
											"Dump Name: " + dump_file.Name + "\r\n" +
											"Time: " + dump_file.SaveTime.ToString("yyyy/MM/dd hh:mm:ss") + "\r\n" +
											"Open the dump ?") == false) { return (null); }
			}
			else if (fileName.ToLower().EndsWith(".s19"))
			{
				// S19 and hex imports keep the default metadata: empty name and firmware version,
				// and the current time.
				dump_file = new DumpFile();
				dump_file.Blocks = new FileFormatMotorolaS19(fileName).MemoryBlocks();
			}
			else if (fileName.ToLower().EndsWith(".hex"))
			{
				dump_file = new DumpFile();
				dump_file.Blocks = new FileFormatIntelHex(fileName).MemoryBlocks();
			}
			else
			{
				AppContext.ShowWarning("Unknown dump format.");
				return (null);
			}

			return (dump_file);
		}

		public static void LoadDump(BaseFormCollection base_forms, String dump_file_password)
		{
			String title = "Open Dump";
			DumpFile dump_file = OpenDumpFile(title, dump_file_password);
			if (dump_file == null) { return; }

			AdjustableToReadCollection adjustables = base_forms.CollectAdjustablesToRead();
			MapVectorToReadCollection map_vectors = base_forms.CollectAdjustableMapVectorsToRead();

			foreach (AdjustableToRead a in adjustables)
			{
				// Adjustables whose name has no characteristic in the global state are skipped
				// without notice.
				T_CHARACTERISTIC cs = AppContext.GlobalState.Get_AdjustableObject(a.Name);

				if (cs != null)
				{
					// Takes exactly the data type's size at the characteristic's address, so the
					// value comes from raw dump bytes and not from the device.
					int length = cs.Get_RECORD_LAYOUT__DataType_Size();
					int address = (int)cs.P_Address;
					Byte[] bytes = dump_file.Blocks.GetBytes((uint)address, (uint)length);

					AdjustableRead aa = new AdjustableRead(cs);
					aa.SetValues(bytes);

					base_forms.UpdateAdjustableReadValue(aa, true);
				}
			}

			foreach (MapVectorToRead mv in map_vectors)
			{
				int length = mv.GetNumberOfBytesToRead();
				int address = (int)mv.StartAddress;
				Byte[] bytes = dump_file.Blocks.GetBytes((uint)address, (uint)length);

				MapVectorRead mvr = new MapVectorRead(mv);
				mvr.SetValues(bytes, 0, 0, length);

				String[] exception = null;
				// The exception array is passed for the update call and is not examined here.
				base_forms.UpdateMapVectorReadValue(mvr, true, ref exception);
			}

		}

		public static void MergeDump(BaseFormCollection base_forms, String dump_file_password)
		{
			String title = "Open Dump to Merge";
			String fileName = "";
			DumpFile dump_file = OpenDumpFile(title, dump_file_password, ref fileName);
			if (dump_file == null) { return; }

			// Values come from the forms as they are now, not from the device.
			AdjustableToWriteCollection adjustables = base_forms.ConvertValuesToAdjustablesToWrite();
			MapVectorToWriteCollection map_vectors = base_forms.ConvertValuesToMapVectorsToWrite();

			foreach (AdjustableToWrite a in adjustables)
			{
				T_CHARACTERISTIC cs = AppContext.GlobalState.Get_AdjustableObject(a.Name);
				if (cs == null) { continue; }

				try
				{
					Int32 length = cs.Get_RECORD_LAYOUT__DataType_Size();
					UInt32 address = cs.P_Address;

					// For bit-masked characteristics only the masked bits change. The old value is
					// read and its masked bits cleared, then the new integer is shifted into place
					// and ORed in. Example: mask 0x00F0, a shift of 4 from MaskToRightShift, old
					// value 0x1234 and new value 0xA. Clearing gives 0x1204, shifting gives 0xA0,
					// and the result is 0x12A4.
					if (cs.Has_BitMask())
					{
						Byte[] old_bytes = dump_file.Blocks.GetBytes(address, (UInt32)length);
						UInt32 reset_mask = ~cs.Get_BitMask();

						E_DataType data_type = new E_DataType(cs.Get_DataType(), cs.LeastSignificantByteFirst);
						Int64 old_int_value = (Int64)(data_type.Convert_Bytes_To_INT_Value(ref old_bytes, 0, uint.MaxValue) & reset_mask);

						int shift = E_DataType.MaskToRightShift(cs.Get_BitMask());
						Int64 new_int_value = cs.PHYS_to_INT_Value(a.PhysValue);
						new_int_value = (new_int_value << (shift & 63)) & (Int64)cs.Get_BitMask();
						new_int_value = old_int_value | new_int_value;
						dump_file.Blocks.SetBytes(cs.P_Address, (UInt32)length, cs.INT_Value_to_Bytes(new_int_value));
					}
					else
					{
						dump_file.Blocks.SetBytes(cs.P_Address, (UInt32)length, cs.PHYS_to_Bytes(a.PhysValue));
					}
				}
				catch (Exception ex)
				{
					// Declining aborts the whole merge and no save dialog appears; accepting skips
					// only this adjustable.
					if (AppContext.ConfirmAction("Cannot merge " + a.Name + ": " + ex.Message + "\r\n" +
												"Continue the merge without it ?") == false) { return; }
				}
			}

			// Map vectors are written after adjustables, so any overlapping bytes end up with the
			// map vector's data.
			foreach (MapVectorToWrite mv in map_vectors)
			{
				Int32 length = mv.ByteArray.Length;
				UInt32 address = (UInt32)mv.GetWriteAddress();

				dump_file.Blocks.SetBytes(address, (UInt32)length, mv.ByteArray);
			}

			// Offers the source file name, so the merged dump can replace it or be saved
			// elsewhere.
			Save("Save The Merged Dump", dump_file_password, fileName, dump_file);
		}

		private static void Save(string title, String password, String fileName, DumpFile dump_file)
		{
			fileName = fileName.Trim();

			SaveFileDialog saveFileDialog = new SaveFileDialog();
			saveFileDialog.Title = title;
			saveFileDialog.Filter = "Dump Files (*.dmp)|*.dmp|S19 Files (*.s19)|*.s19|Hex Files (*.hex)|*.hex|All Files (*.*)|*.*";

			// Preselects the filter that matches the source file's extension.
			if (fileName.ToLower().EndsWith(".dmp")) { saveFileDialog.FilterIndex = 1; }
			else if (fileName.ToLower().EndsWith(".s19")) { saveFileDialog.FilterIndex = 2; }
			else if (fileName.ToLower().EndsWith(".hex")) { saveFileDialog.FilterIndex = 3; }
			else { saveFileDialog.FilterIndex = 4; }

			saveFileDialog.RestoreDirectory = false;

			if (fileName != "") { saveFileDialog.FileName = fileName; }

			if (saveFileDialog.ShowDialog() != DialogResult.OK) { return; }

			fileName = saveFileDialog.FileName;

			// Only .dmp keeps the metadata and the password zip; .s19 and .hex write the blocks
			// alone. Any other extension writes nothing and shows a warning.
			if (fileName.ToLower().EndsWith(".dmp")) { DumpFile.Save(saveFileDialog.FileName, password, dump_file); return; }
			if (fileName.ToLower().ToLower().EndsWith(".s19")) { new BinaryConverterMotorolaS19(dump_file.Blocks).Save(fileName); return; }
			if (fileName.ToLower().ToLower().EndsWith(".hex")) { new BinaryConverterIntelHex(dump_file.Blocks).Save(fileName); return; }
			AppContext.ShowWarning("Unknow file format.");
		}
	}
}
