/*
 * Computes integrity values over byte ranges: additive sums cut to 8 or 16 bits, and table-driven
 * CRCs of 16 and 32 bits. The sum classes are static and keep no state. Each CRC class keeps a
 * running register that Reset sets to its start value, Update folds one byte into and Value reads
 * back. Every CRC Compute overload resets before feeding bytes offset through offset+len-1, while
 * Update alone keeps accumulating until Reset. ComputeBytes and CheckBuffer split the result into
 * bytes, least significant first when lsb_first is true.
 */
using System;

namespace CommonLib.Checksum
{
    public static class Checksum_8
    {
        /// <summary>
        /// Adds the first len bytes into a 32-bit accumulator and keeps the low 8 bits, which
        /// wrapping of the accumulator cannot change. The outer loop breaks after one pass, so cs
        /// is zeroed once. len 0 returns 0, and a len past b.Length throws
        /// IndexOutOfRangeException.
        /// </summary>
        public static byte Compute(byte[] b, uint len)
        {
            uint cs;
            uint ix;
            for (cs = 0x00; true; cs = 0x00)
            {
                for (ix = 0x00; ix < len; ++ix)
                {
                    cs += b[ix];
                }
                break;
            }
            cs &= 0xff;
            return (byte)cs;
        }
    }

    public static class Checksum_16
    {
        /// <summary>
        /// Same summing, keeping 16 bits: bytes 0xFF, 0xFF, 0x02 give 0x0200.
        /// </summary>
        public static UInt16 Compute(byte[] b, uint len)
        {
            uint cs;
            uint ix;
            for (cs = 0x00; true; cs = 0x00)
            {
                for (ix = 0x00; ix < len; ++ix)
                {
                    cs += b[ix];
                }
                break;
            }
            cs &= 0xffff;
            return (UInt16)cs;
        }
        /// <summary>
        /// Reads b[offset] through b[offset+len-1], so offset+len must not exceed b.Length.
        /// </summary>
        public static UInt16 Compute(byte[] b, uint len, uint offset)
        {
            uint cs;
            uint ix;
            for (cs = 0x00; true; cs = 0x00)
            {
                for (ix = 0x00; ix < len; ++ix)
                {
                    cs += b[ix + offset];
                }
                break;
            }
            cs &= 0xffff;
            return (UInt16)cs;
        }
        /// <summary>
        /// The stored sum must sit right after the range, at b[offset+len] and b[offset+len+1], so
        /// b needs at least offset+len+2 bytes. For a sum of 0x1234, lsb_first true expects 0x34
        /// then 0x12, and false expects 0x12 then 0x34.
        /// </summary>
        public static Boolean CheckBuffer(byte[] b, uint len, uint offset, Boolean lsb_first)
        {
            UInt16 compsum = Compute(b, len, offset);
            byte[] compbb;
            if (lsb_first)
            {
                compbb = new byte[2] { (byte)(compsum & 0xff), (byte)((compsum & 0xff00) >> 8) };
            }
            else
            {
                compbb = new byte[2] { (byte)((compsum & 0xff00) >> 8), (byte)(compsum & 0xff) };
            } // endif

            if (b[offset + len + 0] != compbb[0])
            {
                return false;
            }
            if (b[offset + len + 1] != compbb[1])
            {
                return false;
            }
            return true;
        }
    } // end of Checksum_16

    /// <summary>
    /// CRC-16/CCITT
    /// </summary>
    public class CRC_16_CCITT
    {
        /// <summary>
        /// Zero from the field default and after Reset; Value returns it with no final XOR.
        /// </summary>
        private UInt16 crc16_ccitt_value;
        private UInt16[] CRC_16_CCITT_Table = new UInt16[0x100];

        /// <summary>
        /// Builds the table MSB-first: the divident sits in the high byte of c, and on each of 8
        /// steps poly is XORed into r when the top bits of r and c differ. For divident 1, c
        /// reaches 0x8000 on the eighth step while r is still zero, so the entry is 0x1021.
        /// </summary>
        private void crc16_ccitt_init(UInt16 poly)
        {
            UInt16 r;
            UInt16 c;
            for (uint divident = 0; divident < CRC_16_CCITT_Table.Length; ++divident)
            {
                c = (UInt16)(divident << 8);
                r = 0x0000;
                for (uint bit = 0; bit < 8; bit++)
                {
                    if (((r ^ c) & 0x8000) != 0)
                    {
                        r = (UInt16)((r << 1) ^ poly);
                    }
                    else
                    {
                        r = (UInt16)(r << 1);
                    }
                    c = (UInt16)(c << 1);
                } // endfor
                CRC_16_CCITT_Table[divident] = r;
            } // endfor
        } // end of crc16_ccitt_init

        public CRC_16_CCITT()
        {
            crc16_ccitt_init(0x1021);
        }
        public UInt16 Value
        {
            get { return crc16_ccitt_value; }
        }
        public void Reset()
        {
            crc16_ccitt_value = 0x0000;
        }
        public void Update(byte b)
        {
            // Shift binds tighter than ^, and & tighter than ^, so the index is (register >> 8) ^
            // b, always 0..255. The new register is (register << 8) ^ entry, and the UInt16 cast
            // drops the bits shifted past 16.
            crc16_ccitt_value = (UInt16)(crc16_ccitt_value << 8 ^ CRC_16_CCITT_Table[crc16_ccitt_value >> 8 ^ 0xff & b]);
        }
        public UInt16 Compute(byte[] b, uint len)
        {
            return Compute(b, len, (uint)0x00);
        }
        public UInt16 Compute(byte[] b, uint len, uint offset)
        {
            Reset();
            uint ix;
            for (ix = 0x00; ix < len; ++ix)
            {
                Update(b[ix + offset]);
            }
            return Value;
        }
        public byte[] ComputeBytes(byte[] b, uint len, Boolean lsb_first)
        {
            return ComputeBytes(b, len, (uint)0x00, lsb_first);
        }
        public byte[] ComputeBytes(byte[] b, uint len, uint offset, Boolean lsb_first)
        {
            UInt16 cs = Compute(b, len, offset);
            if (lsb_first)
            {
                return new byte[2] { (byte)(cs & 0xff), (byte)((cs & 0xff00) >> 8) };
            }
            else
            {
                return new byte[2] { (byte)((cs & 0xff00) >> 8), (byte)(cs & 0xff) };
            } // endif
        }
        /// <summary>
        /// Same layout rule as Checksum_16.CheckBuffer, but compares the CRC of the range; the two
        /// check bytes are not fed into the CRC.
        /// </summary>
        public Boolean CheckBuffer(byte[] b, uint len, uint offset, Boolean lsb_first)
        {
            UInt16 compsum = Compute(b, len, offset);
            byte[] compbb;
            if (lsb_first)
            {
                compbb = new byte[2] { (byte)(compsum & 0xff), (byte)((compsum & 0xff00) >> 8) };
            }
            else
            {
                compbb = new byte[2] { (byte)((compsum & 0xff00) >> 8), (byte)(compsum & 0xff) };
            } // endif

            if (b[offset + len + 0] != compbb[0])
            {
                return false;
            }
            if (b[offset + len + 1] != compbb[1])
            {
                return false;
            }
            return true;
        }
    } // end of crc16_ccitt

    /// <summary>
    /// 
    ///CRC-16/IBM
    /// 
    /// alias: CRC-16
    /// alias: CRC-16/ARC
    /// alias: CRC-16/LHA
    /// </summary>
    public class CRC_16_IBM
    {
        /// <summary>
        /// Zero at start and after Reset, and returned with no final XOR.
        /// </summary>
        private UInt16 CRC_16_IBM_Value;
        /// <summary>
        /// A 16-entry table indexed by 4 bits, so each byte is handled as two nibble steps instead
        /// of one 256-entry lookup.
        /// </summary>
        private UInt16[] CRC_16_IBM_Table = new UInt16[16]
	    {
		    0x0000, 0xCC01, 0xD801, 0x1400, 0xF001, 0x3C00, 0x2800, 0xE401,
		    0xA001, 0x6C00, 0x7800, 0xB401, 0x5000, 0x9C01, 0x8801, 0x4400
	    };

        public CRC_16_IBM()
        {
        }
        public UInt16 Value
        {
            get { return CRC_16_IBM_Value; }
        }
        public void Reset()
        {
            CRC_16_IBM_Value = 0x0000;
        }
        public void Update(byte b)
        {
            // Low nibble first: the register's low 4 bits pick one entry, the register moves right
            // by 4, and that entry and the entry for the byte's low nibble are XORed in. The
            // 0x0fff mask changes nothing after an unsigned shift by 4.
            UInt16 tmp = CRC_16_IBM_Table[CRC_16_IBM_Value & 0x0f];
            CRC_16_IBM_Value = (UInt16)((CRC_16_IBM_Value >> 4) & 0x0fff);
            CRC_16_IBM_Value = (UInt16)(CRC_16_IBM_Value ^ tmp ^ CRC_16_IBM_Table[b & 0x0f]);
            // Repeats the step for the high nibble; >> binds tighter than &, so the index is (b >>
            // 4) & 0x0f.
            tmp = CRC_16_IBM_Table[CRC_16_IBM_Value & 0x0f];
            CRC_16_IBM_Value = (UInt16)((CRC_16_IBM_Value >> 4) & 0x0fff);
            CRC_16_IBM_Value = (UInt16)(CRC_16_IBM_Value ^ tmp ^ CRC_16_IBM_Table[b >> 4 & 0x0f]);
        }
        public UInt16 Compute(byte[] b, uint len)
        {
            return Compute(b, len, (uint)0x00);
        }
        public UInt16 Compute(byte[] b, uint len, uint offset)
        {
            Reset();
            uint ix;
            for (ix = 0x00; ix < len; ++ix)
            {
                Update(b[ix + offset]);
            }
            return Value;
        }
        public byte[] ComputeBytes(byte[] b, uint len, Boolean lsb_first)
        {
            return ComputeBytes(b, len, (uint)0x00, lsb_first);
        }
        public byte[] ComputeBytes(byte[] b, uint len, uint offset, Boolean lsb_first)
        {
            UInt16 cs = Compute(b, len, offset);
            if (lsb_first)
            {
                return new byte[2] { (byte)(cs & 0xff), (byte)(cs >> 8) };
            }
            else
            {
                return new byte[2] { (byte)(cs >> 8), (byte)(cs & 0xff) };
            } // endif
        }
    }

    /// <summary>
    /// 
    ///CRC-32
    /// </summary>
    public class CRC_32
    {
        /// <summary>
        /// Builds a reflected table: each divident is shifted right 8 times, with poly XORed in
        /// when the bit shifted out is 1. A poly passed to the constructor must therefore be in
        /// bit-reversed form. Entry 0 is always 0.
        /// </summary>
        private void crc32_init(UInt32 poly)
        {
            UInt32 c;
            for (uint divident = 0; divident < CRC32_Table.Length; ++divident)
            {
                c = divident;
                for (int bit = 0; bit < 8; ++bit)
                {
                    if ((c & 1) != 0)
                    {
                        c = (UInt32)((c >> 1) ^ poly);
                    }
                    else
                    {
                        c = (UInt32)(c >> 1);
                    }
                } // endfor
                CRC32_Table[divident] = c;
            } // endfor
        }

        /// <summary>
        /// Field initializers run before any constructor body, so this array already exists when
        /// crc32_init reads its Length.
        /// </summary>
        private UInt32[] CRC32_Table = new UInt32[256];
        /// <summary>
        /// Starts all ones, here and in Reset, and Value returns it unchanged, so an empty range
        /// gives 0xffffffff.
        /// </summary>
        private UInt32 CRC32_Value = 0xffffffff;

        public CRC_32()
        {
            crc32_init(0xedb88320);
        }
        public CRC_32(uint poly)
        {
            crc32_init(poly);
        }
        public UInt32 Value
        {
            get { return CRC32_Value; }
        }
        public void Reset()
        {
            CRC32_Value = 0xffffffff;
        }
        public void Update(byte b)
        {
            // & binds tighter than ^, so the index is b XOR the register's low byte. The register
            // then moves right one byte and takes that entry XORed in; the 0x00ffffff mask changes
            // nothing after an unsigned shift by 8.
            byte idx = (byte)(b ^ CRC32_Value & 0xff);
            CRC32_Value = (UInt32)((CRC32_Value >> 8) & 0x00ffffff ^ CRC32_Table[idx]);
        }
        public UInt32 Compute(byte[] b, uint len)
        {
            return Compute(b, len, (uint)0x00);
        }
        public UInt32 Compute(byte[] b, uint len, uint offset)
        {
            Reset();
            uint ix;
            for (ix = 0x00; ix < len; ++ix)
            {
                Update(b[ix + offset]);
            }
            return Value;
        }
        public byte[] ComputeBytes(byte[] b, uint len, Boolean lsb_first)
        {
            return ComputeBytes(b, len, 0x00, lsb_first);
        }
        /// <summary>
        /// 0x11223344 becomes 44 33 22 11 with lsb_first true, and 11 22 33 44 otherwise.
        /// </summary>
        public byte[] ComputeBytes(byte[] b, uint len, uint offset, Boolean lsb_first)
        {
            UInt32 cs = Compute(b, len, offset);
            if (lsb_first)
            {
                return new byte[4] { (byte)(cs & 0xff), (byte)((cs & 0xff00) >> 8), (byte)((cs & 0xff0000) >> 16), (byte)((cs & 0xff000000) >> 24) };
            }
            else
            {
                return new byte[4] { (byte)((cs & 0xff000000) >> 24), (byte)((cs & 0xff0000) >> 16), (byte)((cs & 0xff00) >> 8), (byte)(cs & 0xff) };
            } // endif
        }
    }
};
