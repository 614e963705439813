using System;
using System.Collections.Generic;
using ASAP2Lib;
using System.Globalization;

namespace ASAP2Lib.Sections
{
    /**********************************************
     * /begin AXIS_PTS
     * Name
     * LongIdentifier  
     * Address           
     * InputQuantity
     * Deposit    
     * MaxDiff
     * Conversion
     * MaxAxisPoints
     * LowerLimit
     * UpperLimit
     * /end AXIS_PTS         
     */
    public class T_AXIS_PTS : SectionBase
    {
        /// <summary>
        /// The order must match the positional parameters of AXIS_PTS, because getters index Params
        /// by these values.
        /// </summary>
        public enum Fields
        {
            F_Name, F_LongIdentifier, F_Address, F_InputQuantity,
            F_Deposit, F_MaxDiff, F_Conversion, F_MaxAxisPoints,
            F_LowerLimit, F_UpperLimit
        };
        public T_AXIS_PTS(KeyWords.Value v, List<string> items)
            : base(v, items)
        {
            ProcessParams<Fields>();
        }
        #region TypedParams
        public string P_Name
        {
            get
            {
                return Params[(int)Fields.F_Name];
            }
        }
        public string P_LongIdentifier
        {
            get
            {
                return Params[(int)Fields.F_LongIdentifier];
            }
        }
        public UInt32 P_Address
        {
            get
            {
                // A "0x" prefix is dropped and the rest read as hex, e.g. "0x1A2B" gives 6699; any
                // other value is read as decimal.
                string s = Params[(int)Fields.F_Address];
                if (s.StartsWith(Common.HEX_PREFIX, StringComparison.OrdinalIgnoreCase))
                    return Convert.ToUInt32(s.Remove(0, 2), 16);
                return Convert.ToUInt32(s, 10);
            }
        }
        public string P_InputQuantity
        {
            get
            {
                return Params[(int)Fields.F_InputQuantity];
            }
        }
        public string P_Deposit
        {
            get
            {
                return Params[(int)Fields.F_Deposit];
            }
        }
        public double P_MaxDiff
        {
            get
            {
                return double.Parse(Params[(int)Fields.F_MaxDiff], NumberFormatInfo.InvariantInfo);
            }
        }
        public string P_Conversion
        {
            get
            {
                return Params[(int)Fields.F_Conversion];
            }
        }
        public UInt16 P_MaxAxisPoints
        {
            get
            {
                // Convert.ToUInt16 throws for values outside 0..65535.
                return Convert.ToUInt16(Params[(int)Fields.F_MaxAxisPoints]);
            }
        }
        public double P_LowerLimit
        {
            get
            {
                double min = double.Parse(Params[(int)Fields.F_LowerLimit], NumberFormatInfo.InvariantInfo);
                // Clamped to Calibration.v_min_axis, like the axis description limits.
                return min < Calibration.v_min_axis ? Calibration.v_min_axis : min;
            }
        }
        public double P_UpperLimit
        {
            get
            {
                double max = double.Parse(Params[(int)Fields.F_UpperLimit], NumberFormatInfo.InvariantInfo);
                // Clamped to Calibration.v_max_axis.
                return max > Calibration.v_max_axis ? Calibration.v_max_axis : max;
            }
        }
        
        #endregion  TypedParams

        #region SubBlocks:
        /// <summary>
        /// Get Param <PHYS_UNIT>
        /// </summary>
        /// <returns>object of type T_PHYS_UNIT or null</returns>
        public T_PHYS_UNIT GetParam_PHYS_UNIT()
        {
            return GetParam<T_PHYS_UNIT>();
        }

        /// <summary>
        /// Get Param <Format>
        /// </summary>
        /// <returns>object of type T_FORMAT or null</returns>
        public T_FORMAT GetParam_FORMAT()
        {
            return GetParam<T_FORMAT>();
        }

        /// <summary>
        /// Get Format String
        /// </summary>
        /// <returns>String: Format of variable</returns>
        public string Get_FORMAT__FormatString()
        {
            return GetParam_FORMAT() == null ? "" : GetParam_FORMAT().P_FormatString;
        }

        /// <summary>
        /// Get Param <COMPU_METHOD>
        /// </summary>
        /// <returns>String: Format Attrib of COMPU_METHOD</returns>
        public string Get_COMPU_METHOD__Format()
        {
            return O_Conversion == null ? "" : O_Conversion.P_Format;
        }

        /// <summary>
        /// Get Param <Deposit>
        /// </summary>
        /// <returns>object of type T_DEPOSIT or null</returns>
        public T_DEPOSIT GetParam_DEPOSIT()
        {
            return GetParam<T_DEPOSIT>();
        }


        /// <summary>
        /// Get Datatype of Characteristic from <RECORD_LAYOUT>
        /// uses Get_DataType from O_Deposit
        /// </summary>
        /// <returns>enum-Value of Datatype: UBYTE, SBYTE, UWORD, SWORD, ULONG, SLONG, FLOAT32_IEEE, FLOAT64_IEEE</returns>
        public E_DataType.Values Get_RECORD_LAYOUT__DataType()
        {
            // Without a resolved record layout the data type defaults to UBYTE, while the size
            // below reports 0.
            return O_Deposit == null ? E_DataType.Values.T_UBYTE : O_Deposit.Get_DataType();
        }

        /// <summary>
        /// Get Datatype Bytesize of Characteristic from <RECORD_LAYOUT>
        /// uses Get_DataType_Size from O_Deposit
        /// </summary>
        /// <returns>int: 1,2,4 or 8; 0 without record layout</returns>
        public byte Get_RECORD_LAYOUT__DataType_Size()
        {
            // Returns 0 before InitComponents has resolved the record layout.
            return O_Deposit == null ? (byte)0 : O_Deposit.Get_DataType_Size();
        }

        /// <summary>
        /// Get Param <READ_ONLY>
        /// /begin READ_ONLY /end READ_ONLY
        /// </summary>
        /// <returns>object of type T_READ_ONLY or null</returns>
        public T_READ_ONLY GetParam_READ_ONLY()
        {
            return GetParam<T_READ_ONLY>();
        }
        #endregion SubBlocks:


        #region helper Properties
        /// <summary>
        /// Resolves the record layout, measurement and conversion, and stores the byte order used
        /// by every byte conversion below. Call it before converting values.
        /// </summary>
        public void InitComponents(T_MODULE m, bool least_significant_byte_first)
        {
            fLeastSignificantByteFirst = least_significant_byte_first;

            T_DEPOSIT _Deposit = GetParam_DEPOSIT();
            if (_Deposit != null)
            {
                // Only ABSOLUTE deposit mode is handled; any other mode throws.
                if (_Deposit.P_Mode != E_DepositType.Values.T_ABSOLUTE)
                    throw new Exception("DEPOSIT Mode not supported!");
            }

            if (P_InputQuantity != T_MEASUREMENT.NO_INPUT_QUANTITY_STR)
                O_InputQuantity = m.DictMeasurement[P_InputQuantity];

            // The deposit name has no keyword escape here, so an unknown record layout always
            // throws.
            O_Deposit = m.DictRecordLayout[P_Deposit];

            if (P_Conversion != T_COMPU_METHOD.NO_COMPU_METHOD_STR)
                O_Conversion = m.DictCompuMethod[P_Conversion];

        }
        public T_MEASUREMENT O_InputQuantity;
        public T_RECORD_LAYOUT O_Deposit;
        public T_COMPU_METHOD O_Conversion;


        /// <summary>
        /// Stays false (most significant byte first) until InitComponents sets it.
        /// </summary>
        private bool fLeastSignificantByteFirst;
        public string Get_FormatString()
        {
            // Wenn das Rescale-Format nicht gesetzt wurde, 
            // nutze die Voreinstellung des COMPU_METHOD-Objektes
            string _fs = Get_FORMAT__FormatString();
            // An explicit FORMAT block wins; otherwise the COMPU_METHOD format is used.
            return _fs == "" ? Get_COMPU_METHOD__Format() : _fs;
        }

        /// <summary>
        /// Convert value from bytearray to integer value
        /// </summary>
        /// <param name="b">Byte array</param>
        /// <param name="offset">offset within byte-array</param>
        /// <returns>integer value of value</returns>
        public Int64 Bytes_to_INT_Value(byte[] b, UInt16 offset)
        {
            // A converter is built on every call from the record-layout type and the stored byte
            // order.
            E_DataType dt = new E_DataType(Get_RECORD_LAYOUT__DataType(), fLeastSignificantByteFirst);
            // uint.MaxValue is passed as the mask argument.
            return dt.Convert_Bytes_To_INT_Value(ref b, offset, uint.MaxValue);
        }

        /// <summary>
        /// Convert value in byte-array
        /// </summary>
        /// <param name="v_int">integer value</param>
        /// <returns>byte array</returns>
        public byte[] INT_Value_to_Bytes(Int64 v_int)
        {
            E_DataType dt = new E_DataType(Get_RECORD_LAYOUT__DataType(), fLeastSignificantByteFirst);
            return dt.Convert_INT_Value_To_Bytes(ref v_int);
        }



        /// <summary>
        /// Convert Integer Value to Physical Value.
        /// Uses T_COMPU_METHOD.INT_Value_to_PHYS
        /// </summary>
        /// <param name="v_int">Integer Value</param>
        /// <returns>String: Phys Value as String</returns>
        public string INT_Value_to_PHYS(Int64 v_int)
        {
            // Without a conversion the raw integer is shown unchanged.
            return O_Conversion == null ? v_int.ToString() : O_Conversion.INT_Value_to_PHYS(v_int, Get_FormatString());
        }

        /// <summary>
        /// Convert Phys-Value to Integer-Value
        /// </summary>
        /// <param name="v_phys">String phys-Value</param>
        /// <returns>Integer value</returns>
        public Int64 PHYS_to_INT_Value(string v_phys)
        {
            // Without a conversion the text is parsed as a single and cast to Int64, which drops
            // the fractional part, e.g. "12.7" gives 12.
            return O_Conversion == null ? (Int64)Common.StringToSingle(v_phys) : O_Conversion.PHYS_to_INT_Value(v_phys);
        }

        /// <summary>
        /// Convert value from bytearray to phys value:
        /// uses Bytes_to_INT_Value and INT_Value_to_PHYS
        /// </summary>
        /// <param name="b">Byte array</param>
        /// <param name="offset">offset within byte-array</param>
        /// <returns>physical value</returns>
        public string Bytes_to_PHYS(byte[] b, UInt16 offset)
        {
            Int64 i = Bytes_to_INT_Value(b, offset);
            return INT_Value_to_PHYS(i);
        }

        /// <summary>
        /// Convert value in byte-array
        /// </summary>
        /// <param name="v_phys">physical value</param>
        /// <returns>byte array</returns>
        public byte[] PHYS_to_Bytes(string v_phys)
        {
            Int64 i = PHYS_to_INT_Value(v_phys);
            return INT_Value_to_Bytes(i);
        }

        /// <summary>
        /// Get Unit
        /// </summary>
        /// <returns>String: unit</returns>
        public string Get_Unit()
        {
            T_PHYS_UNIT _Phys = GetParam_PHYS_UNIT();
            if (_Phys != null)
                return _Phys.P_Unit;

            return O_Conversion == null ? "" : O_Conversion.P_Unit;
        }

        public bool Is_ReadOnly()
        {
            // Read-only is signalled by the presence of a READ_ONLY block, not by any value.
            return GetParam_READ_ONLY() != null;
        }

        #endregion properties
    }
}
