/*
 * Reads Motorola S-record text, from a byte array or a file, into a BlockCollection of contiguous
 * memory blocks. Parse splits the input into lines at a delimiter byte and hands each line that
 * starts with the record marker to ParseRecord. Each data record either extends the current block,
 * when it continues that block's address range, or starts a new one. Any parse failure or
 * exception, including a file read error, reaches the caller as the same ArgumentException.
 */
namespace CommonLib
{
  public class FileFormatMotorolaS19Blocks
  {
    public CommonLib.Memory.BlockCollection Blocks { get { return _blocks; } }
    protected CommonLib.Memory.BlockCollection _blocks = new CommonLib.Memory.BlockCollection();

    public FileFormatMotorolaS19Blocks(byte[] b)
    {
      try
      {
        if (Parse(b) < 0)
        {
          throw new System.ArgumentException(bv.ase(12251));
        }
      }
      catch
      {
        // The catch-all also replaces the exception thrown just above, so callers see one message
        // whatever went wrong.
        throw new System.ArgumentException(bv.ase(12251));
      }
    }

    public FileFormatMotorolaS19Blocks(string file_name)
    {
      try
      {
        byte[] data = System.IO.File.ReadAllBytes(file_name);
        if (Parse(data) < 0)
        {
          throw new System.ArgumentException(bv.ase(12251));
        }
      }
      catch
      {
        throw new System.ArgumentException(bv.ase(12251));
      }
    }

    private int Parse(byte[] data)
    {
      _blocks.Clear();
      CommonLib.Memory.Block block = null;
      System.Collections.Generic.List<byte> line = new System.Collections.Generic.List<byte>();
      int position = bz.asi(2);
      // A line is only parsed when its delimiter is reached, so text after the last delimiter is
      // ignored.
      while (position < data.Length)
      {
        if (data[position] != bz.asi(16))
        {
          line.Add(data[position]);
        }
        else
        {
          // Empty lines and lines not starting with the record marker are skipped.
          if (line.Count > 0 && line[bz.asi(2)] == bz.asi(24))
          {
            byte[] recordData;
            uint address;
            int result = ParseRecord(line.ToArray(), out recordData, out address);
            // Failure codes from ParseRecord end parsing at once, and the block being built is not
            // added.
            if (result < bz.asi(2))
            {
              return result;
            }

            if (result == 0)
            {
              uint stop = (uint)((long)(ulong)address + recordData.Length - bz.asi(1));
              if (block == null)
              {
                block = new CommonLib.Memory.Block(address, stop);
                block.Data.AddRange(recordData);
              }
              else if ((int)block.Range.StopAddress == (int)address - bz.asi(1))
              {
                block.Range.StopAddress = stop;
                block.Data.AddRange(recordData);
              }
              else
              {
                // A gap closes the current block. Blocks keep file order and are not sorted or
                // merged afterwards.
                _blocks.Add(block);
                block = new CommonLib.Memory.Block(address, stop);
                block.Data.AddRange(recordData);
              }
            }
          }

          line.Clear();
        }

        position += bz.asi(1);
      }

      // The last open block is only added here, after the input ends.
      if (block != null)
      {
        _blocks.Add(block);
      }

      return bz.asi(2);
    }

    /// <summary>
    /// Returns -1 for a line without the marker or with a bad checksum, a separate code for record
    /// types it does not decode, and another for decoded data records. For data records, the bytes
    /// and start address are placed in the out parameters.
    /// </summary>
    private static int ParseRecord(byte[] line, out byte[] data, out uint address)
    {
      data = new byte[bz.asi(2)];
      address = (uint)bz.asi(2);
      if (line[bz.asi(2)] != bz.asi(24))
      {
        return -1;
      }

      byte count = FileFormatUtils.GetByteFrom2HexASCII(line, (ushort)bz.asi(9));
      // The checksum is validated against the line's byte count before any field is decoded.
      if (!FileFormatUtils.MotorolaS19Checksum(line, count))
      {
        return -1;
      }

      int length;
      int type = line[bz.asi(1)] - bz.asi(25);
      // The three handled cases read 4, 6 or 8 hex digits of address. The data length is the byte
      // count less the address bytes and the checksum byte, and the data starts right after the
      // address field.
      switch (type - bz.asi(1))
      {
        case 0:
          address = FileFormatUtils.GetUInt16From4HexASCII(line, (ushort)bz.asi(13));
          length = count - bz.asi(0);
          data = new byte[length];
          for (int i = bz.asi(2); i < length; i += bz.asi(1))
          {
            data[i] = FileFormatUtils.GetByteFrom2HexASCII(line, (ushort)(bz.asi(8) + i * bz.asi(9)));
          }
          break;
        case 1:
          address = FileFormatUtils.GetUInt32From6HexASCII(line, (ushort)bz.asi(13));
          length = count - bz.asi(13);
          data = new byte[length];
          for (int i = bz.asi(2); i < length; i += bz.asi(1))
          {
            data[i] = FileFormatUtils.GetByteFrom2HexASCII(line, (ushort)(bz.asi(16) + i * bz.asi(9)));
          }
          break;
        case 2:
          address = FileFormatUtils.GetUInt32From8HexASCII(line, (ushort)bz.asi(13));
          length = count - bz.asi(10);
          data = new byte[length];
          for (int i = bz.asi(2); i < length; i += bz.asi(1))
          {
            data[i] = FileFormatUtils.GetByteFrom2HexASCII(line, (ushort)(bz.asi(26) + i * bz.asi(9)));
          }
          break;
        default:
          // Other record types yield no data and leave the out parameters at their defaults.
          return bz.asi(1);
      }

      return bz.asi(2);
    }
  }
}
