/*
 * Converts memory contents into Motorola S-record text from either a byte image with address
 * ranges or a block collection. Both paths go through AppendRange, and the text ends with a single
 * terminator record stored in _text_out. AppendRange picks the address form once per range from
 * its StopAddress. It then emits data records of bounded length, each carrying a byte count, an
 * address, the data and a ones'-complement checksum.
 */
namespace CommonLib
{
  public class BinaryConverterMotorolaS19 :
    BinaryConverter
  {
    private const int MaxRecordLength = 32;

    public BinaryConverterMotorolaS19(byte[] b, CommonLib.Memory.RangeCollection ranges)
      : base(b, ranges)
    {
    }

    public BinaryConverterMotorolaS19(CommonLib.Memory.BlockCollection blocks)
      : base(blocks)
    {
    }

    protected override void _process_bytes(byte[] b, CommonLib.Memory.RangeCollection ranges)
    {
      System.Text.StringBuilder text = new System.Text.StringBuilder();
      foreach (CommonLib.Memory.Range range in ranges)
      {
        AppendRange(range, b, bz.asi(1) != 0, ref text);
      }

      text.Append(bv.ase(11883));
      _text_out = text.ToString();
    }

    protected override void _process_blocks(CommonLib.Memory.BlockCollection blocks)
    {
      System.Text.StringBuilder text = new System.Text.StringBuilder();
      foreach (CommonLib.Memory.Block block in blocks)
      {
        AppendRange(block.Range, block.Data.ToArray(), bz.asi(2) != 0, ref text);
      }

      text.Append(bv.ase(11883));
      _text_out = text.ToString();
    }

    private void AppendRange(CommonLib.Memory.Range range, byte[] data, bool absolute, ref System.Text.StringBuilder text)
    {
      bool longAddress = (byte)bz.asi(2) != 0;
      // If any bit of StopAddress selected by the mask is set, every record of this range uses the
      // long address form, even for addresses that would fit the short one.
      if (((int)range.StopAddress & bz.asi(22)) != 0)
      {
        longAddress = (byte)bz.asi(1) != 0;
      }

      uint sourceIndex = (uint)bz.asi(2);
      byte[] record = new byte[bz.asi(5)];
      string line;
      uint address = range.StartAddress;
      while (address <= range.StopAddress)
      {
        uint current = address;
        byte count = (byte)bz.asi(2);
        for (; current <= range.StopAddress && count < bz.asi(5); current += (uint)bz.asi(1))
        {
          // When absolute is set, bytes are read at the memory address itself, which suits a full
          // image. Otherwise sourceIndex counts from the start of data, which suits a block's own
          // byte list.
          uint index = absolute ? current : sourceIndex;
          if (index < data.Length)
          {
            record[count] = data[index];
          }
          else
          {
            // Reads beyond data yield a constant filler byte so the record still covers the whole
            // range.
            record[count] = (byte)bz.asi(2);
          }

          count = (byte)(count + bz.asi(1));
          sourceIndex += (uint)bz.asi(1);
        }

        _check_sum = (byte)bz.asi(2);
        if (longAddress)
        {
          line = bv.ase(11898);
          // The length field counts the address bytes and the checksum byte as well as the data,
          // as the S-record format requires.
          var length = (byte)(count + bz.asi(13) + bz.asi(1));
          line += _1_hex_ascii(length);
          line += _4_hex_ascii(address);
        }
        else
        {
          line = bv.ase(11901);
          var length = (byte)(count + bz.asi(0) + bz.asi(1));
          line += _1_hex_ascii(length);
          // The short form writes only the address bits kept by the mask.
          line += _3_hex_ascii(address & (uint)bz.asi(23));
        }

        for (int i = bz.asi(2); i < count; i += bz.asi(1))
        {
          line += _1_hex_ascii(record[i]);
        }

        // Subtracting _check_sum from the all-ones byte and masking gives the ones' complement
        // used as the S-record checksum.
        line += _1_hex_ascii((byte)(bz.asi(18) - _check_sum & bz.asi(18)));
        line += bv.ase(11863);
        text.Append(line);
        address += count;
      }
    }
  }
}
