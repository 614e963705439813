/*
 * Packs a byte buffer into a framed, XOR-masked output held in Data. The output is a header
 * holding the payload length and a CRC-32, followed by the input and zero padding. Two ASCII keys,
 * fixed in length by InitKeys, are applied together: each byte is XORed with both keys at the
 * position given by its output index, so applying the same masking again undoes it.
 */
namespace CommonLib
{
  public class BinaryEncrypter
  {
    private const uint HeaderLength = 8u;
    private const uint BlockLength = 8u;
    private byte[] _key1Bytes;
    private byte[] _key2Bytes;
    public byte[] Data { get { return _data; } }
    private string _key1 = bv.ase(11776);
    private string _key2 = bv.ase(11809);
    private byte[] _data = new byte[bz.asi(2)];

    public BinaryEncrypter()
    {
      InitKeys();
    }

    public BinaryEncrypter(string cr_str1)
    {
      _key1 = cr_str1;
      InitKeys();
    }

    public BinaryEncrypter(string cr_str1, string cr_str2)
    {
      _key1 = cr_str1;
      _key2 = cr_str2;
      InitKeys();
    }

    private void InitKeys()
    {
      _key1Bytes = System.Text.Encoding.ASCII.GetBytes(_key1);
      _key2Bytes = System.Text.Encoding.ASCII.GetBytes(_key2);
      // Both keys must encode to the same fixed byte count; otherwise construction fails with
      // ArgumentOutOfRangeException.
      if (_key1Bytes.Length != bz.asi(5) || _key2Bytes.Length != bz.asi(5))
      {
        throw new System.ArgumentOutOfRangeException(bv.ase(12226));
      }
    }

    public void ProcessBytes(byte[] b)
    {
      Encrypt(b, ref _data);
    }

    private void XorCopy(byte[] source, uint sourceOffset, ref byte[] target, uint targetOffset, uint count)
    {
      uint i = (uint)bz.asi(2);
      while (i < count)
      {
        uint targetIndex = i + targetOffset;
        uint sourceIndex = i + sourceOffset;
        // The key position depends on the target index, not the source, so a byte's mask is fixed
        // by where it lands in output.
        int keyIndex = (int)targetIndex & bz.asi(12);
        target[targetIndex] = (byte)(source[sourceIndex] ^ _key1Bytes[keyIndex]);
        target[targetIndex] = (byte)(target[targetIndex] ^ _key2Bytes[keyIndex]);
        i += (uint)bz.asi(1);
      }
    }

    private void Encrypt(byte[] input, ref byte[] output)
    {
      // Padding tops the input up to a multiple of the divisor. An input that is already an exact
      // multiple takes the padding length set in the first branch.
      uint remainder = (uint)((long)input.Length % (long)bz.asi(8));
      int paddingLength;
      if (remainder == 0u)
      {
        paddingLength = bz.asi(2);
      }
      else
      {
        paddingLength = bz.asi(8) - (int)remainder;
      }

      byte[] padding = new byte[paddingLength];
      System.Array.Clear(padding, bz.asi(2), padding.Length);
      uint length = (uint)(input.Length + padding.Length);
      uint total = (uint)bz.asi(8) + length;
      output = new byte[total];
      XorCopy(input, (uint)bz.asi(2), ref output, (uint)bz.asi(8), (uint)input.Length);
      XorCopy(padding, (uint)bz.asi(2), ref output, (uint)(bz.asi(8) + input.Length), (uint)padding.Length);
      byte[] lengthBytes = BitEndianConverter.GetBytes(length, bz.asi(1) != 0);
      // The CRC is taken over the payload after it has been masked, so it covers the bytes as they
      // appear in output.
      byte[] crcBytes = new CommonLib.Checksum.CRC_32().ComputeBytes(output, length, (uint)bz.asi(8), bz.asi(1) != 0);
      // Length and CRC are masked into the header last, overwriting the header bytes left by the
      // array allocation.
      XorCopy(lengthBytes, (uint)bz.asi(2), ref output, (uint)bz.asi(2), (uint)lengthBytes.Length);
      XorCopy(crcBytes, (uint)bz.asi(2), ref output, (uint)bz.asi(13), (uint)crcBytes.Length);
    }
  }
}
