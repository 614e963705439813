namespace CommonLib
{
    /// <summary>
    /// Reads the hex-ASCII fields of Intel HEX and Motorola S-record lines.
    /// </summary>
    public static class FileFormatUtils
    {
        public static byte GetByteFrom2HexASCII(byte[] line, int idx)
        {
            return (byte)((_nibble(line[idx]) << 4) | _nibble(line[idx + 1]));
        }

        public static ushort GetUInt16From4HexASCII(byte[] line, int idx)
        {
            return (ushort)((GetByteFrom2HexASCII(line, idx) << 8) | GetByteFrom2HexASCII(line, idx + 2));
        }

        public static uint GetUInt32From6HexASCII(byte[] line, int idx)
        {
            return ((uint)GetByteFrom2HexASCII(line, idx) << 16) | GetUInt16From4HexASCII(line, idx + 2);
        }

        public static uint GetUInt32From8HexASCII(byte[] line, int idx)
        {
            return ((uint)GetUInt16From4HexASCII(line, idx) << 16) | GetUInt16From4HexASCII(line, idx + 4);
        }

        /// <summary>
        /// ":LLAAAATT[DD...]CC": the count, address, type, data and checksum bytes sum to 0.
        /// </summary>
        public static bool IntelHexChecksum(byte[] line, byte count)
        {
            byte sum = 0;
            for (int i = 0; i < count + 5; i++)
                sum += GetByteFrom2HexASCII(line, 1 + i * 2);
            return sum == 0;
        }

        /// <summary>
        /// "StLL...CC": the count and the count-1 bytes after it sum to the ones' complement of CC.
        /// </summary>
        public static bool MotorolaS19Checksum(byte[] line, byte count)
        {
            byte sum = 0;
            for (int i = 0; i <= count; i++)
                sum += GetByteFrom2HexASCII(line, 2 + i * 2);
            return sum == 0xFF;
        }

        private static int _nibble(byte c)
        {
            if (c >= '0' && c <= '9') return c - '0';
            if (c >= 'A' && c <= 'F') return c - 'A' + 10;
            if (c >= 'a' && c <= 'f') return c - 'a' + 10;
            throw new System.FormatException("Not a hex digit: " + (char)c);
        }
    }

    public static class FileFormatIntelHEX_Constants
    {
        public enum INTEL_HEX_RECORD
        {
            ByteCountIdx = 1,
            AddressIdx = 3,
            TypeIdx = 7,
            DataIdx = 9,

            TYPE_DATA = 0,
            TYPE_EOF = 1,
            TYPE_EXT_SEG_ADDR = 2,
            TYPE_START_SEG_ADDR = 3,
            TYPE_EXT_LIN_ADDR = 4,
            TYPE_START_LIN_ADDR = 5,

            EXT_SEG_ADDR_BYTE_COUNT = 2,
            START_SEG_ORG_BYTE_COUNT = 4,
            EXT_LIN_ADDR_BYTE_COUNT = 2,
            START_LIN_ADDR_BYTE_COUNT = 4,
        }
    }

    public partial class FileFormat
    {
        protected static void _set_bytes(ref byte[] b, int len, byte fill)
        {
            for (int i = 0; i < len; i++)
                b[i] = fill;
        }
    }
}
