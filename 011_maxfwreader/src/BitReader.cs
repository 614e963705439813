namespace max_fw_reader
{
    /// <summary>
    /// Reads the ASCII hexadecimal fields of an Intel Hex line.
    /// </summary>
    public class BitReader
    {
        private static byte _Nibble(byte c)
        {
            if (c >= '0' && c <= '9') return (byte)(c - '0');
            if (c >= 'A' && c <= 'F') return (byte)(c - 'A' + 10);
            if (c >= 'a' && c <= 'f') return (byte)(c - 'a' + 10);
            return 0;
        }

        /// <summary>
        /// Reads the byte written by the two hex characters at pos.
        /// </summary>
        public byte ReadHexByte(ref byte[] line, ushort pos)
        {
            return (byte)((_Nibble(line[pos]) << 4) | _Nibble(line[pos + 1]));
        }

        /// <summary>
        /// Reads the 16-bit word written by the four hex characters at pos, high byte first.
        /// </summary>
        public ushort ReadHexWord(ref byte[] line, ushort pos)
        {
            return (ushort)((ReadHexByte(ref line, pos) << 8) | ReadHexByte(ref line, (ushort)(pos + 2)));
        }

        /// <summary>
        /// Reads the 32-bit word written by the eight hex characters at pos, high word first.
        /// </summary>
        public uint ReadHexDWord(ref byte[] line, ushort pos)
        {
            return ((uint)ReadHexWord(ref line, pos) << 16) | ReadHexWord(ref line, (ushort)(pos + 4));
        }

        /// <summary>
        /// Checks that the bytes of a record (count, address, type, data and checksum) sum to zero.
        /// </summary>
        /// <param name="line">The record line, starting with ':'.</param>
        /// <param name="length">The number of data bytes of the record.</param>
        public bool IsChecksumValid(ref byte[] line, byte length)
        {
            byte sum = 0;
            for (int i = 0; i < length + 5; i++)
                sum += ReadHexByte(ref line, (ushort)(1 + i * 2));
            return sum == 0;
        }
    }
}
