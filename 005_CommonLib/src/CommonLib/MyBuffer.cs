/*
 * Wraps a byte array and reads unsigned and signed 8, 16 and 32-bit integers at a byte position.
 * The byte order for multi-byte values comes from LeastSignificantByteFirst, which every
 * constructor sets to true. The signed getters read the unsigned value and subtract 2^n when it
 * exceeds the signed maximum. The GetVar overloads and GetVarType map a size of 1, 2 or 4 bytes
 * plus a sign flag to these getters. Reading past the array end throws IndexOutOfRangeException,
 * and a UInt16 position can't address bytes beyond 65535.
 */
using System;

namespace CommonLib
{
    public class MyBuffer
    {
        public enum VarType
        {
            U8,
            U16,
            U32,
            S8,
            S16,
            S32
        }
        private byte[] _data;
        private bool _least_significant_byte_first ;

        /// <summary>
        /// Applies to later GetUWord, GetULong, GetWord and GetLong calls on this instance.
        /// </summary>
        public bool LeastSignificantByteFirst
        {
          get { return _least_significant_byte_first; }
          set { _least_significant_byte_first = value; }
        }

        /// <summary>
        /// Returns the internal array itself, so callers writing to it change what later reads
        /// return.
        /// </summary>
        public byte[] Data
        {
            get { return _data; }
        }

        public string ToString(int addr_start, int addr_stop, int bytes_per_line = 16)
        {
            return CommonLib.FileFormat.BinaryText(ref _data, (uint)addr_start, (uint)addr_stop,bytes_per_line);
        }
        public MyBuffer()
        {
            _least_significant_byte_first = true;
            _data = new byte[64];
        }


        public MyBuffer(int size)
        {
            _least_significant_byte_first = true;
            _data = new byte[size];
        }

        /// <summary>
        /// Keeps the caller's array reference, so both sides see each other's writes.
        /// </summary>
        public MyBuffer(ref Byte[] b)
        {
            _least_significant_byte_first = true;
            _data = b;
        }

        

        public SByte GetByte(UInt16 pos)
        {
            int result = GetUByte(pos);
            // The limit is 127, so a byte of 200 becomes 200 - 256 = -56.
            if (result > (Math.Pow(2, (8 - 1)) - 1))
            {
                result -= (int)Math.Pow(2, 8);
            }
            return (sbyte)result;
        }
        public Int16 GetWord(UInt16 pos)
        {
            int result = GetUWord(pos);
            // The limit is 32767, so 0xFFFE (65534) becomes 65534 - 65536 = -2.
            if (result > (Math.Pow(2, (16 - 1)) - 1))
            {
                result -= (int)Math.Pow(2, 16);
            }
            return (Int16)result;
        }
        public Int32 GetLong(UInt16 pos)
        {
            // Uses long because a value up to 4294967295 overflows int before 2^32 is subtracted.
            long result = GetULong(pos);
            if (result > (Math.Pow(2, (32 - 1)) - 1))
            {
                result -= (long)Math.Pow(2, 32);
            }
            return (Int32)result;
        }
        public Byte GetUByte(UInt16 pos)
        {
            return _data[pos];
        }

        public UInt16 GetUWord(UInt16 pos)
        {
            return GetUWord(ref _data, pos, _least_significant_byte_first);
        }

        public UInt32 GetULong(UInt16 pos)
        {
            return GetULong(ref _data, pos, _least_significant_byte_first);
        }


        public string GetVar(UInt16 pos, VarType p_var_type)
        {
            switch( p_var_type)
            {
                case VarType.U8: return GetUByte(pos).ToString();
                case VarType.U16: return GetUWord(pos).ToString();
                case VarType.U32: return GetULong(pos).ToString();
                case VarType.S8: return GetByte(pos).ToString();
                case VarType.S16: return GetWord(pos).ToString();
                case VarType.S32: return GetLong(pos).ToString();
                default: return "0";
            }
        }

        public string GetVar(UInt16 pos,UInt16 p_var_size, bool p_var_signed)
        {

            if (p_var_signed)
            {
                // Only sizes 1, 2 and 4 match a case, so other sizes, including 0 and 3, fall
                // through to "0".
                switch (p_var_size - 1)
                {
                    case 0: return GetByte(pos).ToString();
                    case 1: return GetWord(pos).ToString();                    
                    case 3: return GetLong(pos).ToString();
                }
            }
            else
            {
                switch (p_var_size - 1)
                {
                    case 0: return GetUByte(pos).ToString();
                    case 1: return GetUWord(pos).ToString();
                    case 3: return GetULong(pos).ToString();
                }
            }
            return "0";
        }

        /// <summary>
        /// With bytes 0x12, 0x34 at pos, LSB-first order gives 0x12 + 0x34*256 = 0x3412, and the
        /// other order gives 0x34 + 0x12*256 = 0x1234.
        /// </summary>
        public static UInt16 GetUWord(ref byte[] b, UInt16 pos, bool least_significant_byte_first = true)
        {
            double result = 0;

            if (!least_significant_byte_first)
            {
                for (int shift = 0; shift < 2; shift++)
                {
                    // Shift 0 reads the last byte of the pair, so the first byte gets the highest
                    // weight.
                    result += b[pos + 2 - 1 - shift] * Math.Pow(256, shift);
                }
            }
            else
            {
                for (int shift = 0; shift < 2; shift ++)
                {
                    result += b[pos + shift] * Math.Pow(256, shift);
                }
            }

            return (ushort)result;
        }


        /// <summary>
        /// Uses the same scheme as GetUWord over four bytes. A double holds the largest sum,
        /// 4294967295, exactly, so the cast to uint loses nothing.
        /// </summary>
        public static UInt32 GetULong(ref byte[] b, UInt16 pos, bool least_significant_byte_first = true)
        {
            double result = 0;

            if (!least_significant_byte_first)
            {
                for (int shift = 0; shift < 4; shift ++)
                {
                    result += b[pos + 4 - 1 - shift] * Math.Pow(256, shift);
                }
            }
            else
            {
                for (int shift = 0; shift < 4; shift++)
                {
                    result += b[pos + shift] * Math.Pow(256, shift);
                }
            }

            return (uint)result;
        }

        public static MyBuffer.VarType GetVarType(int size,bool signed)
        {
          if(signed)
          {
              switch (size - 1)
              {
                  case 0: return MyBuffer.VarType.S8;
                  case 1: return MyBuffer.VarType.S16;                  
                  case 3: return MyBuffer.VarType.S32;
              }
          }
          else
          {
              switch (size - 1)
              {
                  case 0: return MyBuffer.VarType.U8;
                  case 1: return MyBuffer.VarType.U16;
                  case 3: return MyBuffer.VarType.U32;
              }
          }
          // Reached for any size other than 1, 2 or 4, unlike GetVar, which returns "0" in that
          // case.
          throw new Exception("GetVarType sizeOfVarDefault error");
          
        }

    }
}
