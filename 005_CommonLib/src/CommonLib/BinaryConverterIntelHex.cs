/*
 * Converts memory contents into Intel HEX text, either from a flat byte image filtered by address
 * ranges or from a collection of blocks that carry their own start address and data. Both paths
 * emit the same three kinds of record. An extended-address record carries the upper address bits
 * and is written whenever the low address bits reach the boundary value or the output has jumped.
 * Data records of bounded length carry the low 16 address bits. A closing end-of-file record ends
 * the text. Each record ends with a checksum derived from _check_sum, and the finished text is
 * left in _text_out.
 */
namespace CommonLib
{
  public class BinaryConverterIntelHex :
    BinaryConverter
  {
    private const int MaxRecordLength = 32;

    public BinaryConverterIntelHex(byte[] b, CommonLib.Memory.RangeCollection ranges)
      : base(b, ranges)
    {
    }

    public BinaryConverterIntelHex(CommonLib.Memory.BlockCollection blocks)
      : base(blocks)
    {
    }

    protected override void _process_bytes(byte[] b, CommonLib.Memory.RangeCollection ranges)
    {
      // address is the memory address being encoded and source the read position in b. Both start
      // at the same value and advance by the same amounts, so image indices map one-to-one onto
      // addresses.
      uint address = (uint)bz.asi(2);
      uint source = (uint)bz.asi(2);
      uint end = (uint)b.Length;
      byte[] record = new byte[bz.asi(5)];
      string dataLine;
      string extendedLine;
      System.Text.StringBuilder text = new System.Text.StringBuilder();
      bool needExtended = bz.asi(2) != 0;
      while (address < end)
      {
        if (!ranges.IsInRange(address))
        {
          address += (uint)bz.asi(1);
          source += (uint)bz.asi(1);
          // Skipping an address outside ranges sets needExtended, so the next data record is
          // preceded by a fresh extended-address record instead of relying on an earlier one.
          needExtended = bz.asi(1) != 0;
          continue;
        }

        if (((int)address & bz.asi(20)) == bz.asi(2) | needExtended)
        {
          needExtended = bz.asi(2) != 0;
          _check_sum = (byte)bz.asi(21);
          extendedLine = "";
          extendedLine += bv.ase(11853);
          // The upper address bits are obtained by shifting address right and written as a 16-bit
          // field.
          extendedLine += _2_hex_ascii((ushort)(address >> bz.asi(19)));
          // Writing the negated _check_sum masked to a byte gives the two's-complement checksum
          // that Intel HEX records end with.
          extendedLine += _1_hex_ascii((byte)(-_check_sum & bz.asi(18)));
          extendedLine += bv.ase(11863);
          text.Append(extendedLine);
        }

        byte count = (byte)bz.asi(2);
        // The record fills until it is full or b runs out. The copy does not recheck ranges, so a
        // record started in range also takes the bytes that follow it.
        while (source < end && count < bz.asi(5))
        {
          record[count] = b[source];
          count = (byte)(count + bz.asi(1));
          source += (uint)bz.asi(1);
        }

        _check_sum = (byte)bz.asi(2);
        dataLine = "";
        dataLine += bv.ase(11866);
        dataLine += _1_hex_ascii(count);
        dataLine += _2_hex_ascii((ushort)((int)address & bz.asi(20)));
        dataLine += bv.ase(11868);
        for (int i = bz.asi(2); i < count; i += bz.asi(1))
        {
          dataLine += _1_hex_ascii(record[i]);
        }

        dataLine += _1_hex_ascii((byte)(-_check_sum & bz.asi(18)));
        dataLine += bv.ase(11863);
        text.Append(dataLine);
        // Advancing address by the bytes actually written keeps it level with source, so a final
        // short record ends the loop.
        address += count;
      }

      // Both paths close the output with the same end-of-file record and line ending.
      text.Append(bv.ase(11871));
      text.Append(bv.ase(11863));
      _text_out = text.ToString();
    }

    /// <summary>
    /// Each block is encoded from its Range start up to its inclusive StopAddress, taking bytes
    /// from block.Data in order.
    /// </summary>
    protected override void _process_blocks(CommonLib.Memory.BlockCollection blocks)
    {
      System.Text.StringBuilder text = new System.Text.StringBuilder();
      byte[] record = new byte[bz.asi(5)];
      foreach (CommonLib.Memory.Block block in blocks)
      {
        uint address = block.Range.StartAddress;
        string dataLine;
        string extendedLine;
        // needExtended is re-initialised for every block, so blocks do not share extended-address
        // state.
        bool needExtended = bz.asi(1) != 0;
        int index = bz.asi(2);
        while (address <= block.Range.StopAddress)
        {
          if (((int)address & bz.asi(20)) == bz.asi(2) | needExtended)
          {
            needExtended = bz.asi(2) != 0;
            _check_sum = (byte)bz.asi(21);
            extendedLine = "";
            extendedLine += bv.ase(11853);
            extendedLine += _2_hex_ascii((ushort)(address >> bz.asi(19)));
            extendedLine += _1_hex_ascii((byte)(-_check_sum & bz.asi(18)));
            extendedLine += bv.ase(11863);
            text.Append(extendedLine);
          }

          byte count = (byte)bz.asi(2);
          // Record filling is bounded by the block's stop address rather than by Data, so a range
          // longer than Data is still written in full.
          for (uint next = address; next <= block.Range.StopAddress && count < bz.asi(5); next += (uint)bz.asi(1))
          {
            if (index < block.Data.Count)
            {
              record[count] = block.Data[index];
              index += bz.asi(1);
            }
            else
            {
              // Positions past the end of Data are emitted as a constant filler byte.
              record[count] = (byte)bz.asi(2);
            }

            count = (byte)(count + bz.asi(1));
          }

          _check_sum = (byte)bz.asi(2);
          dataLine = "";
          dataLine += bv.ase(11866);
          dataLine += _1_hex_ascii(count);
          dataLine += _2_hex_ascii((ushort)((int)address & bz.asi(20)));
          dataLine += bv.ase(11868);
          for (int i = bz.asi(2); i < count; i += bz.asi(1))
          {
            dataLine += _1_hex_ascii(record[i]);
          }

          dataLine += _1_hex_ascii((byte)(-_check_sum & bz.asi(18)));
          dataLine += bv.ase(11863);
          text.Append(dataLine);
          address += count;
        }
      }

      text.Append(bv.ase(11871));
      text.Append(bv.ase(11863));
      _text_out = text.ToString();
    }
  }
}
