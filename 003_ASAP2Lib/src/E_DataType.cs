/*
 * Describes one ASAP2 numeric data type together with its byte order, and converts values between
 * integers, floats and byte arrays through Common helpers. Convert_Bytes_To_INT_Value decodes the
 * value by type and then applies an optional bit mask through Apply_Mask, which shifts the masked
 * field down to bit zero. INT_MAX, INT_MIN and the mask helpers give the range a value can take,
 * either from the type or from the number of set mask bits. Sizes is indexed by the enum's numeric
 * value, so the two must stay in the same order.
 */
using System;

namespace ASAP2Lib
{
    public class E_DataType
    {
        
        /// <summary>
        /// The byte underlying type and the member order both matter: To_Size uses the numeric
        /// value as an index into Sizes, so a new member must be added at the same position in
        /// both.
        /// </summary>
        public enum Values : byte
        {
            T_UBYTE, T_SBYTE, T_UWORD, T_SWORD, T_ULONG, T_SLONG, 
            T_A_UINT64, T_A_INT64, T_FLOAT32_IEEE, T_FLOAT64_IEEE
        }
        private const string _prefix = "T_";

        public const string HexCharPrefix = "0x";
        public const string HexCharFormatString = "X";

        /// <summary>
        /// Byte widths in enum order, e.g. T_SWORD has value 3 and maps to Sizes[3] = 2; the 64-bit
        /// integer and 64-bit float types map to 8.
        /// </summary>
        private static byte[] Sizes = new byte[]{1, 1, 2, 2, 4, 4, 8, 8, 4, 8};

        public static string ToString(Values k)
        {
            return Common.EnumValueToString<Values> (k, _prefix);
        }

        public static Values ToValue(string s)
        {
            return Common.StringToEnumValue<Values> (s, _prefix);
        }

        private Values _value;
        private bool _least_significant_byte_first;

        private E_DataType ()
        {
        }

        public E_DataType (Values value, bool least_significant_byte_first) 
        {
            this._value = value;
            this._least_significant_byte_first = least_significant_byte_first;
        }

        /// <summary>
        /// Defaults to least-significant-byte-first ordering.
        /// </summary>
        public E_DataType(Values value) : this(value, true)
        {
        }

        public E_DataType(string s, bool least_significant_byte_first)
        {
            this._value = ToValue(s);
            this._least_significant_byte_first = least_significant_byte_first;
        }

        /// <summary>
        /// Encodes v_int at the width of its integer type; 64-bit and float types fall to the
        /// default and yield a single zero byte rather than an encoding.
        /// </summary>
        public byte[] Convert_INT_Value_To_Bytes(ref long v_int)
        {
            switch (_value)
            {
            case E_DataType.Values.T_UBYTE: return Common.IntValueToByteArray(v_int, 1, _least_significant_byte_first);
            case E_DataType.Values.T_SBYTE: return Common.IntValueToByteArray(v_int, 1, _least_significant_byte_first);
            case E_DataType.Values.T_UWORD: return Common.IntValueToByteArray(v_int, 2, _least_significant_byte_first);
            case E_DataType.Values.T_SWORD: return Common.IntValueToByteArray(v_int, 2, _least_significant_byte_first);
            case E_DataType.Values.T_ULONG: return Common.IntValueToByteArray(v_int, 4, _least_significant_byte_first);
            case E_DataType.Values.T_SLONG: return Common.IntValueToByteArray(v_int, 4, _least_significant_byte_first);
            default: return new byte[1];
            }

        }
        /// <summary>
        /// Only T_FLOAT32_IEEE is encoded, as 4 bytes; every other type returns a single zero byte.
        /// </summary>
        public byte[] Convert_FLOAT_Value_To_Bytes(ref Double v_float)
        {
            switch (_value)
            {
            case E_DataType.Values.T_FLOAT32_IEEE: return Common.FloatValueToByteArray(v_float, 4, _least_significant_byte_first);
            default: return new byte[1];
            }
        }

        public long Convert_Bytes_To_INT_Value(ref byte[] b, ushort offset, uint mask = 0xFFFFFFFF)
        {
            long result = 0;

            switch (_value)
            {
                case Values.T_UBYTE: result = Common.BYTES_TO_UBYTE(ref b, offset); break;
                case Values.T_SBYTE: result = Common.BYTES_TO_SBYTE(ref b, offset); break;
                case Values.T_UWORD: result = Common.BYTES_TO_UWORD(ref b, offset, _least_significant_byte_first); break;
                case Values.T_SWORD: result = Common.BYTES_TO_SWORD(ref b, offset, _least_significant_byte_first); break;
                case Values.T_ULONG: result = Common.BYTES_TO_ULONG(ref b, offset, _least_significant_byte_first); break;
                case Values.T_SLONG: result = Common.BYTES_TO_SLONG(ref b, offset, _least_significant_byte_first); break;
                // A 32-bit float is read as its raw unsigned 32-bit pattern, which the mask then
                // works on; Convert_Bytes_To_FLOAT_Value gives the numeric value.
                case Values.T_FLOAT32_IEEE: result = Common.BYTES_TO_ULONG(ref b, offset, _least_significant_byte_first); break;
                // 64-bit integer and FLOAT64 types return 0 before masking, so Apply_Mask's
                // exception is not reached from here.
                default: return 0;
            }

            result = Apply_Mask(result, mask);
            
            return (result);
        }
        public Single Convert_Bytes_To_FLOAT_Value(ref byte[] b, ushort offset)
        {
            switch (_value)
            {
            case Values.T_FLOAT32_IEEE: return Common.BYTES_TO_FLOAT(ref b, offset, _least_significant_byte_first);
            default: return 0.0f;
            }
        }

        public byte Get_Size()
        {
            return To_Size(_value);
        }
        public static byte To_Size(Values k)
        {
            return Sizes[(int)(byte)k];
        }
        public static byte To_Size(string s)
        {
            return Sizes[(int)(byte)ToValue(s)];
        }

        /// <summary>
        /// With a partial mask the maximum is 2^n - 1 for n set bits, e.g. mask 0x0F00 has 4 ones
        /// and gives 15; the full mask uses the type's own range, and types outside the six integer
        /// ones give 0.
        /// </summary>
        public long INT_MAX(uint mask)
        {
            if (mask != 0xFFFFFFFF)
            {
                int msb = MaskNumberOfOne(mask);

                return (long)Math.Pow(2.0f, (double)msb) - 1;
            }
            else
            {
                switch (_value)
                {
                case Values.T_UBYTE: return 0xFF;
                case Values.T_SBYTE: return 0x7F;
                case Values.T_UWORD: return 0xFFFF;
                case Values.T_SWORD: return 0x7FFF;
                case Values.T_ULONG: return 0xFFFFFFFF;
                case Values.T_SLONG: return 0x7FFFFFFF;
                default: return 0;
                }
            }
        }
        public long INT_MAX()
        {
            return INT_MAX(0xFFFFFFFF);
        }
        public long INT_MIN()
        {
            switch (_value)
            {
                case Values.T_UBYTE: return 0;
                case Values.T_SBYTE: return -128;
                case Values.T_UWORD: return 0;
                case Values.T_SWORD: return -32768;
                case Values.T_ULONG: return 0;
                case Values.T_SLONG: return -2147483648;
                default: return 0;
            }
        }

        /// <summary>
        /// Counts trailing zero bits, which is how far a masked field must be shifted down: 0x0F00
        /// gives 8, and a zero mask gives 0.
        /// </summary>
        public static int MaskToRightShift(uint mask)
        {
            int RightShift = 0;

            for (; mask != 0 && (mask & 0x1) == 0; mask >>= 1)
                RightShift++;

            return RightShift;
        }
        public static int MaskNumberOfOne(uint mask)
        {
            int NumOf_ = 0;

            for (Byte i = 0; i <= 31; i++)
                if ((mask & (1 << i)) != 0)
                    NumOf_++;

            return NumOf_;
        }

	    public long Apply_Mask(long v_int, uint mask)
        {
 		    return Apply_Mask(v_int, mask, this._value);
	    }
        public static long Apply_Mask(long v_int, uint mask, Values value_type)
        {
            switch (value_type)
            {
            case Values.T_UBYTE:
            case Values.T_SBYTE:
            case Values.T_UWORD:
            case Values.T_SWORD:
            case Values.T_ULONG:
            case Values.T_SLONG:
            case Values.T_FLOAT32_IEEE:
                    if (mask == 0xFFFFFFFF)
                        return v_int;

                    // Example: v_int 0x1234 with mask 0x0F00 becomes 0x0200, then shifts right by
                    // 8 to 2.
                    v_int &= mask;
                    int RightShift = MaskToRightShift(mask);

                    v_int >>= RightShift;
                    return v_int;

            // 64-bit integer and FLOAT64 types throw, even with the full mask.
            default:
                    throw new Exception("DataType::ApplyMask: No mask usable!");
            }
        }
    }

}
